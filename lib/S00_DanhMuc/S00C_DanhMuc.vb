Namespace S00_DanhMuc
    ''' <summary>
    ''' Danh mục: tham số hệ thống và các danh sách Code/Name cho combo (thủ tục S00S_* trong db/common.sql).
    ''' </summary>
    Public Class S00C_DanhMuc
        ''' <summary>
        ''' Shared with the creator of the object. Each call below starts a new pending command on
        ''' it, so a command being assembled elsewhere on the same object must be finished before
        ''' any lookup runs.
        ''' </summary>
        Private oCon As sys_ConData.sys_ConData
        Private strLg As String

        Public Sub New(ByVal o As sys_ConData.sys_ConData, ByVal lg As String)
            oCon = o
            strLg = lg
        End Sub

        ''' <summary>Giá trị của tham số (FormatDate, FormatNumExcel, FormatNumReport...); "" khi không có.</summary>
        Public Function GetThamSoHeThong(ByVal strName As String) As String
            Try
                ' This uses the default cmdType, so it runs as CALL
                ' S00S_GetThamSoHeThong(@TenThamSo).
                oCon.Add_NewCommand("S00S_GetThamSoHeThong")
                oCon.Add_MyParametersCommand("@TenThamSo", SqlDbType.NVarChar, strName)
                Dim tb As DataTable = oCon.ExecCommand_ReturnTable(oCon.Get_NewCommand())
                ' Only the first cell of the first row is read. An empty result and a NULL cell
                ' both give "", so a caller cannot tell a missing parameter from an empty one.
                If tb.Rows.Count = 0 OrElse IsDBNull(tb.Rows(0)(0)) Then Return ""
                Return CStr(tb.Rows(0)(0))
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ' Danh sách Code, Name của thủ tục S00S_GetCodeName_<strDanhMuc>(lang).
        Private Function LayDanhSach(ByVal strDanhMuc As String) As DataTable
            Try
                ' The procedure name is built from the list name. For example, "HangHoa_NVL" runs
                ' CALL S00S_GetCodeName_HangHoa_NVL(@lang). sg_ComboTwoCol reads the Code and Name
                ' columns of the result by name.
                oCon.Add_NewCommand("S00S_GetCodeName_" & strDanhMuc)
                oCon.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, strLg)
                Return oCon.ExecCommand_ReturnTable(oCon.Get_NewCommand())
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function GetCodeName_KhachHang() As DataTable
            Return LayDanhSach("KhachHang")
        End Function

        Public Function GetCodeName_NhaCungCap() As DataTable
            Return LayDanhSach("NhaCungCap")
        End Function

        Public Function GetCodeName_KhoHang() As DataTable
            Return LayDanhSach("KhoHang")
        End Function

        Public Function GetCodeName_HangHoa() As DataTable
            Return LayDanhSach("HangHoa")
        End Function

        Public Function GetCodeName_HangHoa_NVL() As DataTable
            Return LayDanhSach("HangHoa_NVL")
        End Function

        Public Function GetCodeName_HangHoa_ThanhPham() As DataTable
            Return LayDanhSach("HangHoa_ThanhPham")
        End Function

        Public Function GetCodeName_NhanVien() As DataTable
            Return LayDanhSach("NhanVien")
        End Function

        Public Function GetCodeName_NhomKH() As DataTable
            Return LayDanhSach("NhomKH")
        End Function

        Public Function GetCodeName_ChiPhi() As DataTable
            Return LayDanhSach("ChiPhi")
        End Function

        Public Function GetCodeName_BoPhan() As DataTable
            Return LayDanhSach("BoPhan")
        End Function

        ''' <summary>Tiền mặt; có mã TM (đứng đầu).</summary>
        Public Function GetCodeName_HinhThucTT_TM() As DataTable
            ' TM is the HinhThuc value that the cash and bank voucher windows treat as cash.
            Return LayDanhSach("HinhThucTT_TM")
        End Function

        ''' <summary>Tài khoản ngân hàng.</summary>
        Public Function GetCodeName_HinhThucTT_NH() As DataTable
            ' Same call pattern as the cash list, with the HinhThucTT_NH suffix.
            Return LayDanhSach("HinhThucTT_NH")
        End Function
    End Class
End Namespace
