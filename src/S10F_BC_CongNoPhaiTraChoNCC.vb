' Displays a per-customer-code balance report (opening balance, increases, decreases, closing
' balance) for a date range, loaded through the stored procedure S10S_BC_CongNoPhaiTraChoNCC. Each
' constructor opens the criteria form modally, and its aaEventFinding event fills the shared
' fields dTuNgay, dDenNgay and strMaKH, then loads the data before Load runs. dtDuLieu keeps the
' raw rows for the Excel export (F8) and printing (F9). dtFind is a copy with a total row appended
' and is what the grid shows. F6 reopens the criteria form, and double-clicking a row opens a
' detail form for that row's MaKH and the same dates.
Imports System.Data.SqlClient
Imports C1.Win.C1FlexGrid
Imports sys_Utility.sys_Utility


Public Class S10F_BC_CongNoPhaiTraChoNCC
    ''' <summary>
    ''' Raises aaEventFinding with the chosen dates and code; replaced by a new instance each time
    ''' F6 is used.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_CongNoPhaiTraChoNCC
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim dTuNgay As Date
    Dim dDenNgay As Date
    Dim strMaKH As String
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set when the criteria form is cancelled or loading fails before the form has a window
    ''' handle; Load then closes the form.
    ''' </summary>
    Dim fClose As Boolean = False
    ''' <summary>
    ''' Raw query result without the total row; export and print read this, not dtFind.
    ''' </summary>
    Dim dtDuLieu As DataTable
    Private Sub S10F_BC_CongNoPhaiTraChoNCC_aaSaveFormatGrids(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids

        SaveFormatGrid(g, "S10F_BC_CongNoPhaiTraChoNCC.g")

    End Sub

    ''' <summary>
    ''' Runs after the constructor's modal criteria dialog has closed, so the data may already be
    ''' bound when permissions are applied.
    ''' </summary>
    Private Sub S10F_BC_CongNoPhaiTraChoNCC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            ' Checked after permissions are set, so a cancelled or failed search never leaves the
            ' form open.
            If fClose Then Me.Close()
            ' dm2 is created only once and reused; the three formatting parameters it returns are
            ' later read by export and print.
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)

            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")

            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        sec = New sg_Sercurity.sg_Sercurity
        ' Without a caller-supplied language, the Vietnamese labels ("v") are used, for example in
        ' the total row.
        lg = "v"
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_CongNoPhaiTraChoNCC(o, sec, lg)
        ' Blocks until the criteria form closes; the aaEventFinding handler runs during this call.
        aaEventFinding.ShowDialog()
    End Sub
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        aaEventFinding = New S10F_BELTEVIK_CongNoPhaiTraChoNCC(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' A shortcut acts only when its button is both enabled and visible, so buttons hidden or
        ' disabled by permissions stay blocked from the keyboard.
        If e.KeyCode = Keys.F6 AndAlso (btnF6.Enabled And btnF6.Visible) Then btnF6_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F8 AndAlso (btnF8.Enabled And btnF8.Visible) Then btnF8_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F9 AndAlso (btnF9.Enabled And btnF9.Visible) Then btnF9_Click(Nothing, Nothing)

    End Sub
    Private Sub btnF8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()

            ' With no rows, nothing is exported and Excel is never started.
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_CongNoPhaiTraChoNCC.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_CongNoPhaiTraChoNCC.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.ApplicationClass
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)

            Dim r As Integer = 0
            Dim NumRow As Integer = 0

            r = 7
            ' Data starts at sheet row 7, and only Count - 2 rows are inserted. For example, 5
            ' records insert 3 rows at row 8, so the template supplies the other two data rows.
            If dtExcel.Rows.Count > 2 Then tmp.InsertRow(oExcel, wBook, wSheets, r + 1, dtExcel.Rows.Count - 2)
            For NumRow = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets the 1-based sequence number; the record's fields are written from
                ' column 1 on.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, CStr(NumRow + 1), r, 0)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(NumRow), r, 1)
                r += 1
            Next


            ' The date-range caption goes to row 4; company name, address and phone go to rows 0
            ' to 2.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , , , 10, 3)
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, , , , , 10, 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, , 1, , , 10)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, , 2, , , 10)
            End If

            ' Excel is released before the Data folder is cleared, and any failure to delete the
            ' files is ignored.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Releases Excel if the failure happened after the export helper was created.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    Private Sub btnF9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        ' Only 0 triggers a load; 1 requests closing, and any other value changes nothing.
        If bFind = 1 Then fClose = True
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaKH = KhachHang
                dtDuLieu = GetList()
                ' The total row is added to this copy only, so dtDuLieu stays free of it for
                ' export and printing.
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()
            Catch ex As Exception
                ' Before a window handle exists (still inside the constructor), the form cannot be
                ' closed directly, so closing is deferred to Load through fClose.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub
    Private Sub btnF6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' Stops here when KichHoatTieuChiDangMo returns True for the current criteria form.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' Shown modelessly, so a new search replaces the grid contents while the form stays open.
        aaEventFinding = New S10F_BELTEVIK_CongNoPhaiTraChoNCC(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub
    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BC_CongNoPhaiTraChoNCC", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            ' Dates are sent as text built by DateForSQL, not as date parameters.
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dt As DataTable
            dt = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' Re-throws after the message so the event handler can close the form.
            Throw ex
        End Try
    End Function
    Private Sub FormatGrid()
        Dim r As Integer
        Try
            SetFormatGrid(g, "S10F_BC_CongNoPhaiTraChoNCC.g", o, lg)
            ' Any column whose saved width is from 0 to 2 is hidden; column 0 is skipped.
            For r = 1 To g.Cols.Count - 1
                If g.Cols(r).Width >= 0 And g.Cols(r).Width < 3 Then g.Cols(r).Visible = False
            Next
            ' Assumes the last grid row is the total row appended by DoDLVaoLuoi and highlights
            ' it.
            If dtFind.Rows.Count > 0 Then
                Dim Cs As CellStyle = g.Styles.Add("st")
                Cs.BackColor = Color.Moccasin
                Cs.ForeColor = Color.Red
                Cs.Font = New Font("Arial", 10, FontStyle.Bold)

                For r = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, r, Cs)
                Next
            End If
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    Private Sub DoDLVaoLuoi()

        Try
            If dtFind.Rows.Count > 0 Then
                'Tính tổng
                Dim r As DataRow
                r = dtFind.NewRow
                ' The language code is compared without regard to case, so "V" also gets the
                ' Vietnamese label.
                If lg.ToLower = "v".ToLower Then
                    r("MaKH") = "TỔNG CỘNG:"
                Else
                    r("MaKH") = "TOTAL:"
                End If
                ' Each sum is taken before the new row is added, so the total never counts itself.
                r("DuDK") = Sum_Col(dtFind, "DuDK")
                r("PSTang") = Sum_Col(dtFind, "PSTang")
                r("PSGiam") = Sum_Col(dtFind, "PSGiam")
                r("DuCK") = Sum_Col(dtFind, "DuCK")
                dtFind.Rows.Add(r)
            End If
            ' Drawing is suspended while binding and formatting to avoid repeated repaints; the
            ' Catch also restores it.
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            If dtFind.Rows.Count > 0 Then g.StartEditing(1, 1)
        Catch ex As Exception
            g.Redraw = True
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try


    End Sub
    Private Sub PrintBC()
        Try
            'Đưa dữ liệu vào báo cáo

            Dim dtFind1 As New DataTable
            Dim dsReport As New DataSet
            Dim rFind As DataRow

            'Đưa thông tin của công ty
            Dim dtCom As DataTable = GetCompanyInfo()
            dtCom.TableName = "dtCompany"

            ' Table names such as dtCompany, dtInfo, dtFind and ThamSo are how the report named
            ' S10F_BC_CongNoPhaiTraChoNCC finds its data.
            Dim dtInfo As DataTable = dtDuLieu.Copy
            dtInfo.TableName = "dtInfo"

            ' A single row carries the search date range to the report.
            dtFind1.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dtFind1.Columns.Add("DenNgay", Type.GetType("System.DateTime"))

            'Đưa điều kiện tìm kiếm
            rFind = dtFind1.NewRow
            rFind("TuNgay") = dTuNgay
            rFind("DenNgay") = dDenNgay
            dtFind1.Rows.Add(rFind)
            dtFind1.TableName = "dtFind"

            'Đưa tham số vào
            Dim r As DataRow
            Dim dtThamSo As New DataTable
            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")
            r = dtThamSo.NewRow
            r("FormatDate") = FormatDate
            r("FormatNumReport") = formatNumReport

            dtThamSo.Rows.Add(r)
            dtThamSo.TableName = "ThamSo"
            dsReport.Tables.Add(dtCom)
            dsReport.Tables.Add(dtInfo)
            dsReport.Tables.Add(dtFind1)
            dsReport.Tables.Add(dtThamSo)

            Dim rpt As New POSReport.frmReport(dsReport, "S10F_BC_CongNoPhaiTraChoNCC", o, lg)
            rpt.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try

    End Sub

    Private Sub g_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles g.DoubleClick
        Try
            If g Is Nothing Then Exit Sub
            ' MaKH is read from the current row. The total row, always the last data row, is skipped.
            If g.Row >= g.Rows.Fixed AndAlso g.Row = g.Rows.Count - 1 Then Exit Sub
            ' The detail form receives the row's MaKH and the same date range used for this
            ' report.
            Dim frm As New S10F_BC_CongNoPhaiTraChiTiet(o, sec, lg, strUser, CStr(g(g.Row, "MaKH")), dTuNgay, dDenNgay)
            CheckFormIsLoad(frm)
        Catch ex As Exception
            MessageBox.Show("Lỗi:" & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class
