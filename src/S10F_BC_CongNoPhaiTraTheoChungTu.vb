' Shows a report of payables by voucher. A criteria dialog raises an event carrying a date range,
' customer, voucher number, invoice number, a settled-invoice flag and a find/cancel code. The
' handler stores these values in fields, queries the stored procedure through GetList(0), and
' binds a copy of the result to the grid. F6 reopens the criteria dialog, F8 writes the loaded
' table into an Excel template, and F9 queries GetList(1) and passes it to a report viewer. Both
' constructors show the dialog modally, so a cancel or failed search sets fClose, which Load acts
' on.
Imports System.Data.SqlClient
Imports sys_Utility.sys_Utility
Public Class S10F_BC_CongNoPhaiTraTheoChungTu
    ''' <summary>
    ''' Declared WithEvents so the criteria event reaches the handler below. F6 replaces this
    ''' instance and the handler keeps working for the new dialog.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_CongNoPhaiTraTheoChungTu
    Dim sec As sg_Sercurity.sg_Sercurity
    ''' <summary>
    ''' The criteria fields are set only by the event handler. GetList reads them for both the grid
    ''' query and the print query, so printing reuses the last search.
    ''' </summary>
    Dim dTuNgay, dDenNgay As Date
    Dim strMaKH, strSoPhieu, strSoHoaDon As String
    Dim iHienthiHDdaTT As Integer
    ''' <summary>
    ''' The grid binds to this copy, while F8 exports dtDuLieu. Edits made in the grid therefore
    ''' never reach the Excel file.
    ''' </summary>
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set when the dialog is cancelled or the search fails, and checked by Load to close the form
    ''' before the user works with it.
    ''' </summary>
    Dim fClose As Boolean = False
    Dim dtDuLieu As DataTable
#Region " Windows Form Designer generated code "


    ''' <summary>
    ''' Uses a new connection and a fixed language code, then runs the criteria dialog modally
    ''' before the form itself is shown.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        sec = New sg_Sercurity.sg_Sercurity()
        lg = "v"
        o = New sys_ConData.sys_ConData()
        aaEventFinding = New S10F_BELTEVIK_CongNoPhaiTraTheoChungTu(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    ''' <summary>
    ''' Takes the host's connection, security object and language. The user is stored so Load can
    ''' build a user-specific security object.
    ''' </summary>
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        aaEventFinding = New S10F_BELTEVIK_CongNoPhaiTraTheoChungTu(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

#End Region

    ''' <summary>
    ''' Each function key runs its button's handler only while that button is enabled and visible,
    ''' so hidden or disabled actions can't be reached by key.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F6 AndAlso btnF6.Enabled And btnF6.Visible = True Then btnF6_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F8 AndAlso btnF8.Enabled And btnF8.Visible = True Then btnF8_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F9 AndAlso btnF9.Enabled And btnF9.Visible = True Then btnF9_Click(Nothing, Nothing)
    End Sub
    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' Exports a snapshot of the last query result, not what the grid shows.
            dtExcel = CType(dtDuLieu.Copy, DataTable)
            dtCompany = GetCompanyInfo()
            ' An empty result exports nothing and leaves the cursor unchanged.
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_CongNoPhaiTraTheoChungTu.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_CongNoPhaiTraTheoChungTu.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)
            Dim irowSearch As Integer = 0
            ' Data rows are written starting at sheet row position 7.
            irowSearch = 7
            ' Rows are inserted only beyond the first two. For example, 5 data rows insert 3 rows
            ' starting at position 8, while 1 or 2 rows insert none.
            If dtExcel.Rows.Count > 2 Then tmp.InsertRow(oExcel, wBook, wSheets, irowSearch + 1, dtExcel.Rows.Count - 2, 1)

            Dim i As Integer
            For i = 0 To dtExcel.Rows.Count - 1
                Dim dr As DataRow = dtExcel.Rows(i)
                ' Column 0 gets a 1-based sequence number. The row's own values are written from
                ' column 1.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (i + 1).ToString, irowSearch, 0, -1, -1, False, False, 10, 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), irowSearch, 1, , , , , , 1)
                irowSearch = irowSearch + 1
            Next
            ' The period header goes at row position 4, with both dates formatted as
            ' day/month/year.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, -1, -1, False, False, 10)
            If dtCompany.Rows.Count > 0 Then
                ' Company name, address and phone fill rows 0 to 2, only when company info exists.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyName"), 0, 0, 0, 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyAddress"), 1, 0, 1, 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("Tel"), 2, 0, 2, 1)
            End If
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try
                ' A failure to clear the Data folder is ignored, so the export still counts as
                ' done.
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Releases the Excel objects if the export fails partway, after tmp has been created.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal SoPhieu As String,
                                              ByVal SoHoaDon As String, ByVal HienthiHDdaTT As Integer, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        ' A code of 1 means cancel and marks the form for closing. A code of 0 runs the search.
        ' Any other value changes nothing.
        If bFind = 1 Then fClose = True
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaKH = KhachHang
                strSoPhieu = SoPhieu
                strSoHoaDon = SoHoaDon
                iHienthiHDdaTT = HienthiHDdaTT

                ' Type 0 is the grid query and type 1 the print query. Both use the criteria just
                ' stored.
                dtDuLieu = GetList(0)
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()
            Catch ex As Exception
                ' GetList has already shown its message, so any failure here closes the form, or
                ' marks it for Load to close when it is not yet shown.
                fClose = True
                ' When the form is not yet visible, the handler is running inside the
                ' constructor's modal dialog, so closing is left to Load through fClose.
                If Me.Visible Then Me.Close()
            End Try
        End If
    End Sub
    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' If an open criteria form is reported, no second one is created.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' The new dialog is modeless, so the report stays usable while criteria are edited.
        aaEventFinding = New S10F_BELTEVIK_CongNoPhaiTraTheoChungTu(CInt(2), o, sec, lg)
        aaEventFinding.Show()
    End Sub

#Region "Thu tuc rieng"
    ''' <summary>
    ''' Dates go to the procedure as NVarChar through DateForSQL. After showing its message, the
    ''' function rethrows so callers can abort.
    ''' </summary>
    Private Function GetList(ByVal TypeBC As Integer) As DataTable
        Try
            o.Add_NewCommand("S10S_BC_CongNoPhaiTra_TheoChungTu", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@SoPhieuNhap", SqlDbType.NVarChar, strSoPhieu)
            o.Add_MyParametersCommand("@SoHoaDon", SqlDbType.NVarChar, strSoHoaDon)
            o.Add_MyParametersCommand("@HienthiHDdaTT", SqlDbType.Int, iHienthiHDdaTT)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            o.Add_MyParametersCommand("@TypeBC", SqlDbType.Int, TypeBC)
            Dim dtData As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return dtData
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Throw ex
        End Try
    End Function
    Private Sub FormatGrid()
        Try
            SetFormatGrid(g, "S10F_BC_CongNoPhaiTraTheoChungTu.g", o, lg)
            Dim i As Integer
            ' Hides every column after the first whose width is 0 to 2. For example, width 2 is
            ' hidden, while width -1 stays visible.
            For i = 1 To g.Cols.Count - 1
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then
                    g.Cols(i).Visible = False
                End If
            Next
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, , "Thong Bao")
        End Try
    End Sub
    Private Sub DoDLVaoLuoi()
        Try
            ' Redraw is suspended while binding and formatting, and restored in the Catch too so a
            ' failure never leaves the grid frozen.
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            If dtFind.Rows.Count > 0 Then
                ' Editing starts at cell 1,1 only when rows exist, since an empty grid has no such
                ' cell.
                g.StartEditing(1, 1)
            End If
        Catch ex As Exception
            g.Redraw = True
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
#End Region
#Region "Inb Bao cao"
    ''' <summary>
    ''' Builds a DataSet of four named tables (dtCompany, dtInfo, dtFind, ThamSo), which the viewer
    ''' receives under the report name.
    ''' </summary>
    Private Sub PrintBC()
        Try
            Dim dtDataIfoFilter As New DataTable
            Dim dsReport As New DataSet
            Dim dtCompanyInfo As DataTable
            'Tạo datatable chứa thông tin công ty
            dtCompanyInfo = GetCompanyInfo()
            dtCompanyInfo.TableName = "dtCompany"
            ' Printing queries again with type 1 instead of reusing the grid table.
            Dim dtDataInfo As DataTable = GetList(1)
            dtDataInfo.TableName = "dtInfo"

            ' Holds the date range as typed DateTime values in one row.
            dtDataIfoFilter.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dtDataIfoFilter.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            Dim drNew As DataRow = dtDataIfoFilter.NewRow()
            drNew("TuNgay") = dTuNgay
            drNew("DenNgay") = dDenNgay
            dtDataIfoFilter.Rows.Add(drNew)
            dtDataIfoFilter.TableName = "dtFind"
            'Tạo Datatable Chứa định dạng số ngày tháng
            Dim dtSetting As New DataTable()
            dtSetting.Columns.Add("FormatDate")
            dtSetting.Columns.Add("FormatNumReport")
            Dim drsetting As DataRow = dtSetting.NewRow()
            drsetting("FormatDate") = FormatDate
            drsetting("FormatNumReport") = formatNumReport
            dtSetting.Rows.Add(drsetting)
            dtSetting.TableName = "ThamSo"

            'add datatable vào dataset
            dsReport.Tables.Add(dtCompanyInfo)
            dsReport.Tables.Add(dtDataInfo)
            dsReport.Tables.Add(dtDataIfoFilter)
            dsReport.Tables.Add(dtSetting)
            Dim rpt As New POSReport.frmReport(dsReport, "S10F_BC_CongNoPhaiTraTheoChungTu", o, lg)
            rpt.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
#End Region

    Private Sub S10F_BC_CongNoPhaiTraTheoChungTu_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.aaSaveFormatGrids
        ' Saves the layout under the same key FormatGrid loads from, so saved widths, including
        ' hidden ones, are restored next time.
        SaveFormatGrid(g, "S10F_BC_CongNoPhaiTraTheoChungTu.g")
    End Sub

    Private Sub S10F_BC_CongNoPhaiTraTheoChungTu_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Replaces the constructor's security object with one built for this user, then
            ' applies control text and permissions.
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)

            ' Close is requested during Load, but the remaining lines below still run.
            If fClose = True Then Me.Close()

            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            ' These formats are read here and used later by the Excel export and by printing.
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub
End Class
