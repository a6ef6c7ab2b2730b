Imports C1.Win.C1FlexGrid
Imports System.Runtime.CompilerServices

Namespace sys_Utility
    ''' <summary>Tiện ích chung: ngày cho SQL, cộng cột, định dạng lưới lưu trong S00T_DinhDangLuoi.</summary>
    Public Module sys_Utility
        Public Enum Button_Click
            Tiep_Tuc_Tim_Kiem = 0
            Huy_Bo = 1
        End Enum

        Public Enum FindOrViewMode
            Finding = 2
        End Enum

        ' Ngôn ngữ SetFormatGrid dùng gần nhất cho từng lưới (SaveFormatGrid lưu theo ngôn ngữ đó).
        Private dsNgonNgu As New ConditionalWeakTable(Of C1FlexGrid, String)

        ''' <summary>
        ''' Year, month and day as eight digits with no separators, a form SQL Server reads the same
        ''' way whatever its date-format setting.
        ''' </summary>
        Public Function DateForSQL(ByVal d As Date) As String
            Return d.ToString("yyyyMMdd")
        End Function

        ''' <summary>Tổng một cột số (DBNull tính 0); bảng rỗng trả 0.</summary>
        Public Function Sum_Col(ByVal dt As DataTable, ByVal colName As String) As Object
            ' An unknown name gives index -1, which fails on the first row read; on a table with
            ' no rows nothing is indexed, so the result is 0 even then.
            Return Sum_Col(dt, dt.Columns.IndexOf(colName))
        End Function

        Public Function Sum_Col(ByVal dt As DataTable, ByVal colIndex As Integer) As Object
            Try
                Dim tong As Decimal = 0
                For Each r As DataRow In dt.Rows
                    ' Text that is not a number makes Convert.ToDecimal throw, and the exception
                    ' is passed on to the caller.
                    If Not IsDBNull(r(colIndex)) Then tong += Convert.ToDecimal(r(colIndex))
                Next
                ' The total is a Decimal returned boxed as Object.
                Return tong
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Sub SetFormatGrid(ByVal grid As C1FlexGrid, ByVal strName As String, ByVal lg As String)
            ' Each call of this overload makes its own new sys_ConData object for the one query.
            SetFormatGrid(grid, strName, New sys_ConData.sys_ConData, lg)
        End Sub

        ''' <summary>Áp tiêu đề (dòng 0), độ rộng và hiện/ẩn đã lưu cho (strName, lg); cột không có dòng giữ mặc định.</summary>
        Public Sub SetFormatGrid(ByVal grid As C1FlexGrid, ByVal strName As String, ByVal o As sys_ConData.sys_ConData, ByVal lg As String)
            Try
                ' ConditionalWeakTable.Add throws when the key is already there, so the old entry
                ' is removed first. The language recorded here is the one SaveFormatGrid later
                ' saves under. The weak table does not keep a disposed grid alive.
                dsNgonNgu.Remove(grid)
                dsNgonNgu.Add(grid, lg)
                o.Add_NewCommand("S00S_LayDinhDangLuoi")
                o.Add_MyParametersCommand("@TenLuoi", SqlDbType.NVarChar, strName)
                o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
                Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand())
                ' Column names are matched ignoring case. If two rows share a TenCot, the later
                ' row wins.
                Dim ds As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
                For Each r As DataRow In dt.Rows
                    ds(Convert.ToString(r("TenCot"))) = r
                Next
                ' This loop starts at column 0, so a named fixed column is formatted too, while
                ' SaveFormatGrid starts at Cols.Fixed.
                For i As Integer = 0 To grid.Cols.Count - 1
                    Dim ten As String = grid.Cols(i).Name
                    If String.IsNullOrEmpty(ten) OrElse Not ds.ContainsKey(ten) Then Continue For
                    Dim r As DataRow = ds(ten)
                    ' Writing through grid(0, ten) puts the saved caption into header row 0 of
                    ' that column.
                    If Not IsDBNull(r("TieuDe")) Then grid(0, ten) = r("TieuDe")
                    If Not IsDBNull(r("DoRong")) Then grid.Cols(i).Width = Convert.ToInt32(r("DoRong"))
                    ' HienThi has no DBNull check, unlike the other two fields: a NULL there makes
                    ' Convert.ToInt32 throw, and the whole call fails.
                    grid.Cols(i).Visible = Convert.ToInt32(r("HienThi")) <> 0
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>Lưu mỗi cột có tên: tiêu đề dòng 0, độ rộng, hiện/ẩn.</summary>
        Public Sub SaveFormatGrid(ByVal grid As C1FlexGrid, ByVal strName As String, Optional ByVal o As sys_ConData.sys_ConData = Nothing)
            Try
                If o Is Nothing Then o = New sys_ConData.sys_ConData
                Dim lg As String = Nothing
                ' A grid that never went through SetFormatGrid is saved under language "v".
                If Not dsNgonNgu.TryGetValue(grid, lg) Then lg = "v"
                For i As Integer = grid.Cols.Fixed To grid.Cols.Count - 1
                    Dim ten As String = grid.Cols(i).Name
                    If String.IsNullOrEmpty(ten) Then Continue For
                    ' One stored-procedure call is made per named column, so n named columns give
                    ' n round trips.
                    o.Add_NewCommand("S00S_LuuDinhDangLuoi")
                    o.Add_MyParametersCommand("@TenLuoi", SqlDbType.NVarChar, strName)
                    o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
                    o.Add_MyParametersCommand("@TenCot", SqlDbType.NVarChar, ten)
                    ' The row-0 cell is passed as it is: Nothing when the header cell is empty,
                    ' otherwise whatever object it holds.
                    o.Add_MyParametersCommand("@TieuDe", SqlDbType.NVarChar, grid(0, ten))
                    o.Add_MyParametersCommand("@DoRong", SqlDbType.Int, grid.Cols(i).Width)
                    o.Add_MyParametersCommand("@HienThi", SqlDbType.Int, If(grid.Cols(i).Visible, 1, 0))
                    o.ExecCommand_ReturnTable(o.Get_NewCommand())
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Module
End Namespace
