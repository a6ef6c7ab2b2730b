' Runs a receivables report by customer group: a criteria dialog supplies a date range, customer
' and group, a stored procedure returns the rows, and the grid shows them grouped with subtotals
' and a grand total row. Each constructor opens the criteria dialog modally before the form loads,
' so its event handler runs first and either loads the data or sets fClose, which Load then reads
' to close the form. dtDuLieu keeps the raw result for Excel export (F8) and printing (F9), while
' its copy dtFind is bound to the grid. F6 reopens the criteria, and double-clicking a customer
' row opens a detail form for the same dates.
Imports sys_Utility.sys_Utility

Public Class S10F_BC_CongNoPhaiThuTheoNhomKH
    ''' <summary>
    ''' Declared WithEvents so that its aaEventFinding event reaches the handler below, including
    ''' after F6 assigns a new dialog instance.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_CongNoPhaiThuTheoNhomKH
    Private sec As sg_Sercurity.sg_Sercurity
    ''' <summary>
    ''' Criteria from the last search, reused by GetList, the export heading, the printed date table
    ''' and the drill-down form.
    ''' </summary>
    Private dTuNgay As Date, dDenNgay As Date, strNhomKH As String, strMaKH As String
    Private dtFind As DataTable
    Private Sub S10F_BC_CongNoPhaiThuTheoNhomKH_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        SaveFormatGrid(Me.g, "S10F_BC_CongNoPhaiThuTheoNhomKH.g")
    End Sub
    ''' <summary>
    ''' Runs after the constructor's modal dialog has closed, so fClose already reflects whether the
    ''' user cancelled or the search failed.
    ''' </summary>
    Private Sub S10F_BC_CongNoPhaiThuTheoNhomKH_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            If fClose Then
                Me.Close()
            End If
            If dm2 Is Nothing Then
                dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            End If
            ' These display formats are read here and later passed to the Excel exporter and to
            ' the report as the ThamSo table.
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub
    ''' <summary>
    ''' With no arguments, the form opens with the language set to "v", a new connection object and
    ''' no user name.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
        Me.aaEventFinding = New S10_BaoCao.S10F_BELTEVIK_CongNoPhaiThuTheoNhomKH(o, sec, lg)
        ' ShowDialog blocks until the criteria dialog closes, so the data is loaded before Load
        ' runs.
        Me.aaEventFinding.ShowDialog()
    End Sub

    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        Me.aaEventFinding = New S10_BaoCao.S10F_BELTEVIK_CongNoPhaiThuTheoNhomKH(o, sec, lg)
        Me.aaEventFinding.ShowDialog()
    End Sub
    ''' <summary>
    ''' Each shortcut fires only when its button is both enabled and visible, so permissions applied
    ''' to the buttons also apply to the keys.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F6 Then
            If btnF6.Enabled = True And btnF6.Visible = True Then
                Call btnF6_Click(Nothing, Nothing)
            End If
        End If
        If e.KeyCode = Keys.F8 Then
            If btnF8.Enabled = True And btnF8.Visible = True Then
                Call btnF8_Click(Nothing, Nothing)
            End If
        End If
        If e.KeyCode = Keys.F9 Then
            If btnF9.Enabled = True And btnF9.Visible = True Then
                Call btnF9_Click(Nothing, Nothing)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Holds the raw procedure result with no subtotal or total rows, so export and print never
    ''' repeat the grid's totals.
    ''' </summary>
    Private dtDuLieu As DataTable
    Private Sub btnF8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            ' The row count is checked before the cursor changes or Excel starts, so an empty
            ' result leaves nothing to clean up.
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            strFile = System.Windows.Forms.Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_CongNoPhaiThuTheoNhomKH.xls"
            strTemplate = System.Windows.Forms.Application.StartupPath & "\BaoCao\Excels\S10F_BC_CongNoPhaiThuTheoNhomKH.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)

            Dim rRowCount As Integer = 0, i As Integer
            ' Data starts on template row 7. The template appears to hold two data rows, so only
            ' Count - 2 more rows are inserted after row 8; for example, 5 rows insert 3.
            rRowCount = 7
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, rRowCount + 1, dtExcel.Rows.Count - 2)
            End If
            For i = 0 To dtExcel.Rows.Count - 1
                ' Column 0 receives a 1-based sequence number, and column 1 onward receives the
                ' fields of the row.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, CStr(i + 1), rRowCount, 0)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), rRowCount, 1)
                rRowCount = rRowCount + 1
            Next
            ' Uses the same row and column argument order as the loop: the date range goes to row
            ' 4, column 0, and the company name, address and phone go to rows 0 to 2.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center)

            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, , , , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, , , , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, , , , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left)
            End If


            ' The workbook is released before the working copies in the Data folder are deleted,
            ' and a failure to delete is ignored so that the export still counts as done.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try
                tmp.DeleteAllFileExcel(System.Windows.Forms.Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' On error the Excel objects are released only if the exporter was created.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF9.Click
        Call PrintBC()
    End Sub
    Private fClose As Boolean = False
    ''' <summary>
    ''' bFind = 1 marks the form to close, and bFind = 0 runs the search; other values change
    ''' nothing.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal NhomKH As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        If bFind = 1 Then
            fClose = True
        End If
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaKH = KhachHang
                strNhomKH = NhomKH
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy
                Call DoDLVaoLuoi()
            Catch ex As Exception
                ' Before the window handle exists, Close cannot be used yet, so fClose is set for
                ' Load to act on.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF6.Click
        If KichHoatTieuChiDangMo(Me.aaEventFinding) Then Exit Sub
        ' The first argument 2 gives a second mode of the dialog, shown non-modally, and its later
        ' searches refill the grid through the same handler.
        Me.aaEventFinding = New S10_BaoCao.S10F_BELTEVIK_CongNoPhaiThuTheoNhomKH(2, o, sec, lg)
        Me.aaEventFinding.Show()
    End Sub
    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BC_CongNoPhaiThuTheoNhomKH", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            ' Both dates are sent as NVarChar strings built by DateForSQL, not as date parameters.
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@NhomKH", SqlDbType.NVarChar, strNhomKH)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Return o.ExecCommand_ReturnTable(o.Get_NewCommand)
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' Rethrows after showing the message so that the search handler's Catch closes the
            ' form.
            Throw ex
        End Try
    End Function
    Private Sub FormatGrid()
        Try
            SetFormatGrid(g, "S10F_BC_CongNoPhaiThuTheoNhomKH.g", o, lg)
            Dim i As Integer
            For i = 1 To g.Cols.Count - 1
                ' Columns saved with a width from 0 to 2 are treated as hidden layout settings.
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then
                    g.Cols(i).Visible = False
                End If
            Next
            g.Cols("MaNhom").Visible = False
            g.Cols("TenNhom").Visible = False
            ''Thêm dòng tổng sổ
            Call DoSubtotals()
            g.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.RestrictCols
            For i = g.Cols.Fixed To g.Cols.Count - 1
                g.Cols(i).AllowMerging = True
            Next
            ' Each group header row takes the group name from the data row just below it, since
            ' the name column itself is hidden.
            For i = g.Rows.Fixed To g.Rows.Count - 1
                If g.Rows(i).IsNode Then
                    g(i, "TenKH") = g(i + 1, "TenNHom")
                End If
            Next
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Exit Sub
        End Try
    End Sub
    Private Sub DoSubtotals()
        With g
            .Redraw = False
            ' The tree is drawn in column 3, and rows are grouped on column 1 with sums of columns
            ' 6 to 9; "{0}" shows the group value as the caption.
            .Tree.Column = 3
            .Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Simple
            ' Existing subtotal rows are cleared first, so that a new search does not stack extra
            ' totals on top of the old ones.
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Clear)
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 6, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 7, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 8, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 9, "{0}")
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal0).BackColor = Color.Moccasin
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal0).ForeColor = Color.Black
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal1).BackColor = Color.Moccasin
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal1).ForeColor = Color.Brown
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal1).Font = New Font("Tahoma", 10, FontStyle.Bold)
            .Redraw = True
        End With
    End Sub
    Private Sub DoDLVaoLuoi()
        Try
            g.Redraw = False

            ' The grid is bound to the copy, and formatting and subtotals are applied before the
            ' total row is appended, so the subtotal pass does not include it.
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            If dtFind.Rows.Count > 0 Then
                g.Rows.Insert(g.Rows.Count)
                ' Totals are summed from dtFind rather than the grid, so subtotal rows are not
                ' counted twice.
                g(g.Rows.Count - 1, "DuDK") = Sum_Col(dtFind, "DuDK")
                g(g.Rows.Count - 1, "PSTang") = Sum_Col(dtFind, "PSTang")
                g(g.Rows.Count - 1, "PSGiam") = Sum_Col(dtFind, "PSGiam")
                g(g.Rows.Count - 1, "DuCK") = Sum_Col(dtFind, "DuCK")
                ' The language check ignores case, so both "v" and "V" give the Vietnamese label.
                If lg.ToLower = "V".ToLower Then
                    g(g.Rows.Count - 1, "MaKH") = "TỔNG CỘNG:"
                Else
                    g(g.Rows.Count - 1, "MaKH") = "TOTAL:"
                End If
                Dim stl As C1.Win.C1FlexGrid.CellStyle
                stl = g.Styles.Add("st")
                stl.BackColor = Color.Moccasin
                stl.ForeColor = Color.Red
                stl.Font = New Font("Arial", 10, FontStyle.Bold)
                For i As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, i, stl)
                Next
                g.StartEditing(1, 1)
            End If
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    ''' <summary>
    ''' Builds a DataSet of four tables named dtCompany, dtInfo, dtFind and ThamSo, and passes it
    ''' with the report key to the report form.
    ''' </summary>
    Private Sub PrintBC()
        Try
            Dim dtTungay As New DataTable, R1 As DataRow
            Dim ds As New DataSet, dtCompany As DataTable
            dtCompany = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"
            Dim dtInfo As DataTable = dtDuLieu.Copy
            dtInfo.TableName = "dtInfo"
            dtTungay.Columns.Add("TuNgay", System.Type.GetType("System.DateTime"))
            dtTungay.Columns.Add("DenNgay", System.Type.GetType("System.DateTime"))
            R1 = dtTungay.NewRow
            R1("TuNgay") = dTuNgay
            R1("DenNgay") = dDenNgay
            dtTungay.Rows.Add(R1)
            ' Despite its name, this table holds only the one-row date range, not the grid data.
            dtTungay.TableName = "dtFind"
            Dim dtThamSo As New DataTable, R2 As DataRow
            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")
            R2 = dtThamSo.NewRow
            R2("FormatDate") = FormatDate
            R2("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(R2)
            dtThamSo.TableName = "ThamSo"
            ds.Tables.Add(dtCompany)
            ds.Tables.Add(dtInfo)
            ds.Tables.Add(dtTungay)
            ds.Tables.Add(dtThamSo)
            Dim f As New POSReport.frmReport(ds, "S10F_BC_CongNoPhaiThuTheoNhomKH", o, lg)
            f.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try

    End Sub
    Private Sub g_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles g.DoubleClick
        Try
            If g Is Nothing Then Exit Sub
            ' Group header rows are skipped, and so is the last row when there is data, because
            ' that row is the grand total.
            If g.Rows(g.Row).IsNode Then Exit Sub
            If dtFind IsNot Nothing AndAlso dtFind.Rows.Count > 0 AndAlso g.Row = g.Rows.Count - 1 Then Exit Sub
            ' Opens the detail view for the clicked customer code over the same date range.
            Dim frm As New S10_BaoCao.S10F_BC_CongNoPhaiThuChiTiet(o, sec, lg, strUser, CStr(g(g.Row, "MaKH")), dTuNgay, dDenNgay)
            CheckFormIsLoad(frm)
        Catch ex As Exception
            MessageBox.Show("Lỗi:" & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class
