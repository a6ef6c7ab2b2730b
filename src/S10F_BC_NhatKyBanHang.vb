' Sales journal report form: its constructor opens a criteria dialog modally, and that dialog's
' aaEventFinding event either marks the form to close (bFind = 1) or stores the filters, runs the
' stored procedure and binds the result to g (bFind = 0). Because the event fires inside the
' constructor, before Load, the filter fields and fClose are already set when Load applies
' permissions and reads format settings. F6 reopens the criteria dialog non-modally, F8 exports
' dtDuLieu to an Excel template, and F9 sends a dataset to frmReport. Double-clicking a row whose
' LoaiCT is HDBH opens that invoice.
Imports System.Windows.Forms
Imports System.Data
Imports sys_Utility.sys_Utility
Imports sys_Utility.clsExcel
Imports System.Drawing.Printing
Imports POSReport
Imports S00_DanhMuc
Imports C1.Win.C1FlexGrid
Public Class S10F_BC_NhatKyBanHang
    Private WithEvents aaEventFinding As S10F_BELTEVIK_NhatKyBanHang
    Private sec As sg_Sercurity.sg_Sercurity

    Dim dTuNgay As Date
    Dim dDenNgay As Date
    Dim strMaKH As String
    Dim strSoPhieu As String
    Dim strSoHoaDon As String
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set while the constructor's modal dialog runs and read by Load, which is the first point
    ''' where the form can close itself.
    ''' </summary>
    Dim fClose As Boolean = False
    ''' <summary>
    ''' Raw query result with no totals row; export and print use it, while dtFind is a copy that
    ''' gets the totals row and is bound to g.
    ''' </summary>
    Private dtDuLieu As DataTable

    Private Sub S10F_BC_NhatKyBanHang_aaSaveFormatGrids(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        SaveFormatGrid(g, "S10F_BC_NhatKyBanHang.g")
    End Sub
    Private Sub S10F_BC_NhatKyBanHang_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            If fClose Then Me.Close()
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)

            ' FormatDate and FormatNumExcel are passed to the Excel exporter; FormatDate and
            ' formatNumReport go into the ThamSo table for printing.
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' ShowDialog blocks here, so the criteria event (query and grid fill) completes before the
    ''' form is ever shown or loaded.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_NhatKyBanHang(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User

        aaEventFinding = New S10F_BELTEVIK_NhatKyBanHang(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub
    ''' <summary>
    ''' Each key acts only when its button is enabled and visible, so whatever permissions set on
    ''' the buttons also gate the shortcuts.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F6 Then
            If btnF6.Enabled = True And btnF6.Visible = True Then
                btnF6_Click(Nothing, Nothing)
            End If
        End If
        If e.KeyCode = Keys.F8 Then
            If btnF8.Enabled = True And btnF8.Visible = True Then
                btnF8_Click(Nothing, Nothing)
            End If
        End If
        If e.KeyCode = Keys.F9 Then
            If btnF9.Enabled = True And btnF9.Visible = True Then
                btnF9_Click(Nothing, Nothing)
            End If
        End If
    End Sub
    Private Sub btnF8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF8.Click

        Try
            ' Exported from dtDuLieu, so the grid's totals row is not written to the sheet.
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            ' With no data the method returns before the cursor changes or Excel is started.
            If dtExcel.Rows.Count = 0 Then
                Exit Sub
            End If
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_NhatKyBanHang.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_NhatKyBanHang.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.ApplicationClass

            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)

            Dim j As Integer = 0
            Dim i As Integer = 0
            j = 0
            ' Data rows start at row index 8 of the template.
            j = j + 8

            ' Count - 2 rows are inserted at index 9; for 5 data rows, 3 rows are added, and for 1
            ' or 2 rows none are.
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, j + 1, dtExcel.Rows.Count - 2, 1)
            End If
            For i = 0 To dtExcel.Rows.Count - 1
                ' Writes the 1-based ordinal at row j, then the row's field values starting at
                ' column 1.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (i + 1).ToString, j)

                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), j, 1)
                j = j + 1
            Next i

            ' Period caption on row 4, column 0, centered.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , , False, 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center)
            ' Company name, address and phone fill rows 0 to 2 from the first company row.
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyName"), 0, 0, 0, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyAddress"), 1, 0, 1, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("Tel"), 2, 0, 2, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right, , True)

            End If

            ' Excel objects are released first; a failure while deleting the generated files in
            ' the Data folder is ignored so the export still ends normally.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception

            End Try
            Me.Cursor = System.Windows.Forms.Cursors.Default
        Catch ex As Exception
            Me.Cursor = System.Windows.Forms.Cursors.Default
            ' Releases Excel objects only if an exporter instance exists.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    Private Sub btnF9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    ''' <summary>
    ''' bFind 1 means the dialog asked to close; 0 runs the query; any other value does nothing. On
    ''' error, a form that already has a handle (criteria reopened with F6) closes at once; during
    ''' construction closing is deferred through fClose.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal SoPhieu As String, ByVal SoHoaDon As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        If bFind = 1 Then fClose = True
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaKH = KhachHang
                strSoPhieu = SoPhieu
                strSoHoaDon = SoHoaDon
                dtDuLieu = GetList()
                ' A separate copy so the totals row added by DoDLVaoLuoi never enters dtDuLieu.
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()
            Catch ex As Exception
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' Returns without creating a new dialog when KichHoatTieuChiDangMo returns True.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' Non-modal, so its event re-runs the query on this already visible form.
        aaEventFinding = New S10F_BELTEVIK_NhatKyBanHang(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub

    ''' <summary>
    ''' Dates are sent as NVarChar via DateForSQL; filter strings are passed unchanged. After
    ''' showing a message the error is rethrown so the criteria handler decides whether to close.
    ''' </summary>
    Private Function GetList() As DataTable
        Try

            o.Add_NewCommand("S10S_BC_NhatKyBanHang", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@SoPhieu", SqlDbType.NVarChar, strSoPhieu)
            o.Add_MyParametersCommand("@SoHoaDon", SqlDbType.NVarChar, strSoHoaDon)

            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dtTmp As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand())
            Return dtTmp
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Throw ex
        End Try
    End Function
    Private Sub FormatGrid()
        Try

            SetFormatGrid(g, "S10F_BC_NhatKyBanHang.g", o, lg)
            ' Columns 1 onward whose stored width is 0 to 2 are hidden; width 2 is hidden, width 3
            ' stays, and a negative width stays visible. Column 0 is never touched.
            For i As Integer = 1 To g.Cols.Count - 1
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then
                    g.Cols(i).Visible = False
                End If
            Next

            ' The last grid row is the totals row appended by DoDLVaoLuoi, so it gets the
            ' highlight style.
            If dtFind.Rows.Count > 0 Then
                Dim st As CellStyle
                st = g.Styles.Add("st")
                st.BackColor = Color.Moccasin
                st.ForeColor = Color.Red
                st.Font = New Font("Arial", 10, FontStyle.Bold)
                For i As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, i, st)
                Next
            End If
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    Private Sub DoDLVaoLuoi()
        Try
            ' Sums are taken before the new row is added, so the totals cover only the data rows;
            ' the label goes in SoPhieuNhap, Vietnamese when lg is "v" in any case.
            If dtFind.Rows.Count > 0 Then
                Dim dr As DataRow
                dr = dtFind.NewRow
                If lg.ToLower = "v" Then
                    dr.Item("SoPhieuNhap") = "TỔNG CỘNG:"
                Else
                    dr.Item("SoPhieuNhap") = "TOTAL:"
                End If
                dr("TienHang") = Sum_Col(dtFind, "TienHang")
                dr("Thue") = Sum_Col(dtFind, "Thue")
                dr("TienCK") = Sum_Col(dtFind, "TienCK")
                dr("PhiPhucVu") = Sum_Col(dtFind, "PhiPhucVu")
                dr("TongTien") = Sum_Col(dtFind, "TongTien")
                dtFind.Rows.Add(dr)
            End If
            ' Painting is suspended during binding and formatting and restored in the catch as
            ' well, so an error cannot leave g frozen.
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            ' Puts the cursor on cell (1, 1).
            If dtFind.Rows.Count > 0 Then g.StartEditing(1, 1)
        Catch ex As Exception
            g.Redraw = True
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    ''' <summary>
    ''' Builds a dataset of four named tables (dtCompany, dtInfo, dtFind, ThamSo) for the report
    ''' keyed "S10F_BC_NhatKyBanHang"; the table named dtFind holds only the date range row.
    ''' </summary>
    Private Sub PrintBC()
        Try
            Dim dtMainDepasted As DataTable = New DataTable
            Dim dsReport As DataSet = New DataSet
            Dim dtCompany As DataTable = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"


            ' Report rows come from dtDuLieu, without the totals row.
            Dim dtInfo As DataTable = dtDuLieu.Copy
            dtInfo.TableName = "dtInfo"


            dtMainDepasted.Columns.Add("TuNgay", System.Type.GetType("System.DateTime"))
            dtMainDepasted.Columns.Add("DenNgay", System.Type.GetType("System.DateTime"))

            Dim dr As DataRow

            dr = dtMainDepasted.NewRow()
            dr("TuNgay") = dTuNgay
            dr("DenNgay") = dDenNgay

            dtMainDepasted.Rows.Add(dr)
            dtMainDepasted.TableName = "dtFind"

            Dim dtThamSo As New DataTable
            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")
            Dim drThamSo As DataRow
            drThamSo = dtThamSo.NewRow
            drThamSo("FormatDate") = FormatDate
            drThamSo("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(drThamSo)
            dtThamSo.TableName = "ThamSo"
            dsReport.Tables.Add(dtCompany)
            dsReport.Tables.Add(dtInfo)
            dsReport.Tables.Add(dtMainDepasted)
            dsReport.Tables.Add(dtThamSo)
            Dim rpt2 As frmReport = New frmReport(dsReport, "S10F_BC_NhatKyBanHang", o, lg)
            rpt2.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    Private Sub g_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles g.DoubleClick
        Try
            If g Is Nothing Then Exit Sub
            ' On the totals row LoaiCT is empty, so ToString gives "" and no invoice is opened.
            If g(g.Row, "LoaiCT").ToString.ToLower = "HDBH".ToLower Then
                Dim frm As New S04_BanHang.S04F_HoaDonBanSi(CStr(g(g.Row, "ID1")), o, sec, lg, strUser)
                CheckFormIsLoad(frm)
            End If
        Catch ex As Exception
            MessageBox.Show("Lỗi:" & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class
