' Holds state shared by the report forms: the connection object, language code, number and date
' formats, and Excel handles. CheckFormIsLoad shows a form unless one with the same Name is
' already open, in which case it activates that one. KichHoatTieuChiDangMo keeps a single criteria
' dialog per report. The lookup functions run stored procedures through the shared connection,
' passing the caller's code and lg as quoted string parameters.
Imports sys_ExportExcel
Imports S00_DanhMuc
Module mdlBaoCao
    ''' <summary>
    ''' Shared connection. GetCompanyInfo creates it if it is Nothing, but the other lookups use it
    ''' as already set.
    ''' </summary>
    Public o As sys_ConData.sys_ConData
#Region "Constans"
    Public lg As String = "v", strUser As String = ""
    Dim TotalForm As Integer = 1
    Private arr_f As FormCollection
    ''' <summary>
    ''' Slots 0 to 50 remember forms shown by CheckFormIsLoad.
    ''' </summary>
    Private myForm(50) As Form

    Public strFile As String = ""
    Public strTemplate As String = ""

    'Định dạng ngày tháng
    Public FormatDate As String = "dd/MM/yyyy"

    'Định dạng số trong file excel
    Public FormatNumExcel As String = "#,##0.##"

    'Định dạng số trong file report
    Public formatNumReport As String = "#,##0.##"
#End Region

#Region "Excel declare"
    Public tmp As sys_ExportExcel.sys_ExportExcel
    Public oExcel As Excel.Application
    Public wBook As Excel.Workbook
    Public wSheets As Excel.Sheets

    Public dtExcel As DataTable
    Public dtCompany As DataTable
#End Region

#Region "Common"
    Public Function CheckFormIsLoad(ByVal frm As Form) As Boolean
        CheckFormIsLoad = False
        Dim i As Integer, j As Integer
        Dim blFoundForm As Boolean = False
        arr_f = Application.OpenForms
        For i = 0 To arr_f.Count - 1
            ' Matching is by Name, not by instance, so a new instance whose Name matches an open
            ' form is never shown.
            If frm.Name = arr_f(i).Name Then
                blFoundForm = True
                ' The inner test repeats the outer one, so the first pass activates the open form
                ' and leaves. The result is still False, since it was never reassigned.
                For j = 1 To TotalForm
                    If frm.Name = arr_f(i).Name Then
                        arr_f(i).Activate()
                        Exit Function
                    End If
                Next
                Exit Function
            End If
        Next
        ' For example, with 3 forms open the new form goes into myForm(3) and TotalForm becomes 4.
        TotalForm = arr_f.Count
        frm.Show()
        myForm(TotalForm) = frm
        TotalForm += 1
        CheckFormIsLoad = blFoundForm
    End Function

    ''' <summary>
    ''' F6 of a report: a criteria dialog still open is brought to the front (True), so that no second
    ''' dialog takes its search event from it; one already closed is released (False).
    ''' </summary>
    Public Function KichHoatTieuChiDangMo(ByVal dlg As Form) As Boolean
        ' Nothing means no dialog exists yet, so the caller should create one.
        If dlg Is Nothing Then Return False
        If Not dlg.IsDisposed AndAlso dlg.Visible Then
            dlg.Activate()
            Return True
        End If
        ' A dialog that is closed or hidden is disposed, and False tells the caller to create a
        ' new one.
        dlg.Dispose()
        Return False
    End Function

    Public dm2 As S00_DanhMuc.S00C_DanhMuc
    Public Function GetCompanyInfo() As DataTable
        Try
            If o Is Nothing Then o = New sys_ConData.sys_ConData
            Dim tb As DataTable = o.ExecQuery_ReturnTable("exec dbo.Company_Info")
            Return tb
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function GetInfoHangHoa(ByVal maHang As String) As DataTable
        Try
            ' Single quotes are doubled so each value fits inside a T-SQL string literal; for
            ' example ab'c is sent as 'ab''c'.
            Dim tb As DataTable = o.ExecQuery_ReturnTable("exec S00S_LayThongTinHangHoa '" & Replace(maHang, "'", "''") & "','" & Replace(lg, "'", "''") & "'")
            Return tb
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function GetInfoKhoHang(ByVal maKho As String) As DataTable
        Try
            Dim tb As DataTable = o.ExecQuery_ReturnTable("exec S00S_LayThongKhoHang '" & Replace(maKho, "'", "''") & "','" & Replace(lg, "'", "''") & "'")
            Return tb
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function GetInfoKhachHang(ByVal MaKhach As String) As DataTable
        Try
            Dim tb As DataTable = o.ExecQuery_ReturnTable("exec S00S_LayThongTin_KhachHang '" & Replace(MaKhach, "'", "''") & "','" & Replace(lg, "'", "''") & "'")
            Return tb
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
End Module
