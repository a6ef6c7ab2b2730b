' Shows a stock report of opening balance, receipts, issues and closing balance, in quantity and
' value, for a date range, warehouse and item. Each constructor opens the criteria dialog modally
' before the form is shown. The dialog raises aaEventFinding, whose handler either flags the form
' to close or runs the stored procedure and loads the grid. The grid gets the saved layout, group
' subtotals and an appended grand-total row. dtDuLieu keeps the raw result; F8 exports it to an
' Excel template, F9 sends it to a report form, and a row double-click opens the stock card for
' that item.
Imports C1.Win.C1FlexGrid
Imports sys_Utility.sys_Utility

Public Class S10F_BC_NhapXuatTon
    ''' <summary>
    ''' Assigning a new dialog to this WithEvents field, as F6 does, moves the aaEventFinding
    ''' handler to that dialog.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_NhapXuatTon
    Dim sec As sg_Sercurity.sg_Sercurity

    Dim dTuNgay, dDenNgay As Date
    Dim icoCK As Integer
    Dim strMaHang, strMaKho As String
    Dim dtFind As DataTable

    ''' <summary>
    ''' Set by the criteria handler when the dialog is cancelled or loading fails before the window
    ''' exists; Load reads it to close the form.
    ''' </summary>
    Dim fClose As Boolean = False
    ''' <summary>
    ''' Unaltered query result used for export and printing; dtFind is a copy of it bound to the
    ''' grid.
    ''' </summary>
    Dim dtDuLieu As DataTable

    Private Sub S10F_BC_NhapXuatTon_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.aaSaveFormatGrids
        ' Uses the same layout key that FormatGrid passes to SetFormatGrid, so a saved layout is
        ' reapplied on the next load.
        sys_Utility.SaveFormatGrid(g, "S10F_BC_NhapXuatTon.g")
    End Sub
    Private Sub S10F_BC_NhapXuatTon_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            ' The criteria dialog has already run inside the constructor, so a cancel or a load
            ' error recorded there takes effect here.
            If fClose = True Then Me.Close()
            ' The lookup object is created only once and reused; the three format settings it
            ' returns are used later by the Excel export and the printed report.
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
        lg = "v"
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_NhapXuatTon(o, sec, lg)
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
        aaEventFinding = New S10F_BELTEVIK_NhapXuatTon(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Shortcuts act only while the matching button is both enabled and visible, so a key
        ' cannot run a command whose button is hidden or disabled.
        If (e.KeyCode = Keys.F6) AndAlso btnF6.Enabled And btnF6.Visible Then btnF6_Click(Nothing, Nothing)
        If (e.KeyCode = Keys.F8) AndAlso btnF8.Enabled And btnF8.Visible Then btnF8_Click(Nothing, Nothing)
        If (e.KeyCode = Keys.F9) AndAlso btnF9.Enabled And btnF9.Visible Then btnF9_Click(Nothing, Nothing)
    End Sub
    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' Works on a copy of dtDuLieu, the raw rows without grid subtotals. An empty result
            ' leaves the method before any Excel work starts.
            dtExcel = Me.dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_NhapXuatTon.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_NhapXuatTon.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)
            Dim irow As Integer = 0
            ' Data rows start at sheet row 7. The template has room for two rows, so only the
            ' extra rows are inserted: for 5 rows, 3 are added below row 8.
            irow = 7

            If dtExcel.Rows.Count > 2 Then tmp.InsertRow(oExcel, wBook, wSheets, irow + 1, dtExcel.Rows.Count - 2)

            For i As Integer = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets the 1-based row number and the row's fields are written from
                ' column 1 onward.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (i + 1).ToString, irow, 0)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), irow, 1)
                irow = irow + 1
            Next
            ' The date range goes in row 4 and the company name, address and phone go in rows 0 to
            ' 2, after the data rows have been inserted.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , , , , 3)
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, , 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, , 1, , , , 2)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, , 1, , , , 2)
            End If
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try
                ' Errors while clearing the Data folder are swallowed, so they cannot turn a
                ' finished export into an error message.
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception

            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Releases the workbook and Excel objects on failure too, but only if the exporter was
            ' created.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & ControlChars.NewLine & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal MaKho As String, ByVal MaHang As String, ByVal CoCK As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        ' bFind 1 means the search was cancelled; 0 means run it with the given criteria.
        If bFind = 1 Then
            fClose = True
        End If
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaHang = MaHang
                strMaKho = MaKho
                ' A CoCK value that is not numeric throws here and falls to the catch below.
                icoCK = CInt(CoCK)
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()
            Catch ex As Exception
                ' While the constructor's modal dialog is running, the form has no window handle
                ' yet and cannot be closed, so the flag is set for Load to act on.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' If that call returns True, no new dialog is opened.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' A modeless dialog created with the value 2. Its search raises the same event again and
        ' reloads the grid in place.
        aaEventFinding = New S10F_BELTEVIK_NhapXuatTon(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub
    Private Function GetList() As DataTable
        Try

            o.Add_NewCommand("S10S_BC_NhapXuatTon", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            ' Every parameter is sent as NVarChar; dates go through DateForSQL first.
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKho", SqlDbType.NVarChar, strMaKho)
            o.Add_MyParametersCommand("@MaHang", SqlDbType.NVarChar, strMaHang)
            o.Add_MyParametersCommand("@CoCK", SqlDbType.NVarChar, icoCK)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand())
            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & ControlChars.NewLine & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' The exception is rethrown after the message, so the caller's catch closes the form.
            Throw (ex)
        End Try
    End Function
    Private Sub FormatGrid()
        Try
            SetFormatGrid(g, "S10F_BC_NhapXuatTon.g", o, lg)

            For c As Integer = 1 To g.Cols.Count - 1
                ' Columns whose saved width is 0 to 2 pixels are hidden, which lets a narrow width
                ' in the saved layout stand for a hidden column.
                If g.Cols(c).Width >= 0 And g.Cols(c).Width < 3 Then
                    g.Cols(c).Visible = False
                End If
            Next
            DoSubtotals()
            ' RestrictCols lets a cell merge only where the cells to its left also merge, so equal
            ' values do not join across different groups.
            g.AllowMerging = AllowMergingEnum.RestrictCols
            For c As Integer = g.Cols.Fixed To g.Cols.Count - 1
                g.Cols(c).AllowMerging = True
            Next
            For r As Integer = g.Rows.Fixed To g.Rows.Count - 1
                ' Each subtotal node row shows, in TenHang, the TenNhom value of the row directly
                ' below it.
                If g.Rows(r).IsNode Then g(r, "TenHang") = g(r + 1, "TenNhom")
            Next
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & ControlChars.NewLine & ex.Message, MsgBoxStyle.OkOnly, "Thông Báo")
        End Try
    End Sub
    Private Sub DoDLVaoLuoi()
        Try
            g.Redraw = False
            ' Subtotal rows exist only in the grid, not in dtFind, so the grand totals below are
            ' summed from dtFind and subtotals are not counted twice.
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            If dtFind.Rows.Count > 0 Then
                ' The grand-total row is appended after the subtotals are built, so the grid's own
                ' subtotal code does not count it; the double-click handler skips it as the last
                ' row.
                g.Rows.Insert(g.Rows.Count)
                g(g.Rows.Count - 1, "SLDK") = sys_Utility.Sum_Col(dtFind, "SLDK")
                g(g.Rows.Count - 1, "TienDK") = sys_Utility.Sum_Col(dtFind, "TienDK")
                g(g.Rows.Count - 1, "SLNhap") = sys_Utility.Sum_Col(dtFind, "SLNhap")
                g(g.Rows.Count - 1, "TienNhap") = sys_Utility.Sum_Col(dtFind, "TienNhap")
                g(g.Rows.Count - 1, "SLXuat") = sys_Utility.Sum_Col(dtFind, "SLXuat")
                g(g.Rows.Count - 1, "TienXuat") = sys_Utility.Sum_Col(dtFind, "TienXuat")
                g(g.Rows.Count - 1, "SLTon") = sys_Utility.Sum_Col(dtFind, "SLTon")
                g(g.Rows.Count - 1, "TienTon") = sys_Utility.Sum_Col(dtFind, "TienTon")
                ' Case-insensitive check: a language code of "v" or "V" gives the Vietnamese label
                ' and any other code gives TOTAL.
                If lg.ToLower = "V".ToLower Then
                    g(g.Rows.Count - 1, "MaHang") = "TỔNG CỘNG:"
                Else
                    g(g.Rows.Count - 1, "MaHang") = "TOTAL:"
                End If
                Dim cs1 As CellStyle
                cs1 = g.Styles.Add("st")
                cs1.BackColor = Color.Moccasin
                cs1.ForeColor = Color.Red
                cs1.Font = New Font("Arial", 10, FontStyle.Bold)
                For c As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, c, cs1)
                Next
                g.StartEditing(1, 1, vbNullChar)
            End If
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    Private Sub DoSubtotals()
        With g
            .Redraw = False
            ' The tree outline is drawn in column 3.
            .Tree.Column = 3
            .Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Simple
            Dim snSLDK, snSLNhap, snSLXuat, snSLTon As Integer
            Dim snTienDK, snTienNhap, snTienXuat, snTienTon As Integer
            snSLDK = .Cols("SLDK").Index
            snTienDK = .Cols("TienDK").Index
            snSLNhap = .Cols("SLNhap").Index
            snTienNhap = .Cols("TienNhap").Index
            snSLXuat = .Cols("SLXuat").Index
            snTienXuat = .Cols("TienXuat").Index
            snSLTon = .Cols("SLTon").Index
            snTienTon = .Cols("TienTon").Index

            ' Clears any existing subtotal rows first, so a second search does not add new
            ' subtotals on top of old ones.
            .Subtotal(AggregateEnum.Clear)
            ' Each call adds a level-1 sum that restarts whenever column 1 changes between
            ' adjacent rows, so rows must arrive ordered by that column for one subtotal per
            ' group.
            .Subtotal(AggregateEnum.Sum, 1, 1, snSLDK, "{0}")
            .Subtotal(AggregateEnum.Sum, 1, 1, snTienDK, "{0}")
            .Subtotal(AggregateEnum.Sum, 1, 1, snSLNhap, "{0}")
            .Subtotal(AggregateEnum.Sum, 1, 1, snTienNhap, "{0}")
            .Subtotal(AggregateEnum.Sum, 1, 1, snSLXuat, "{0}")
            .Subtotal(AggregateEnum.Sum, 1, 1, snTienXuat, "{0}")
            .Subtotal(AggregateEnum.Sum, 1, 1, snSLTon, "{0}")
            .Subtotal(AggregateEnum.Sum, 1, 1, snTienTon, "{0}")

            .Styles(CellStyleEnum.GrandTotal).BackColor = (Color.Moccasin)
            .Styles(CellStyleEnum.GrandTotal).ForeColor = (Color.Black)
            .Styles(CellStyleEnum.Subtotal0).BackColor = (Color.Moccasin)
            .Styles(CellStyleEnum.Subtotal0).ForeColor = (Color.Brown)
            .Styles(CellStyleEnum.Subtotal0).Font = New Font("Tahoma", 10, FontStyle.Bold)
            .Styles(CellStyleEnum.Subtotal1).BackColor = (Color.Moccasin)
            .Styles(CellStyleEnum.Subtotal1).ForeColor = (Color.Brown)
            .Styles(CellStyleEnum.Subtotal1).Font = New Font("Tahoma", 10, FontStyle.Bold)

            .Redraw = True
        End With
    End Sub
    Private Sub PrintBC()
        Try
            Dim dtKho As New DataTable
            Dim ds As New DataSet
            Dim drNew As DataRow
            Dim dtInfo As DataTable
            Dim dtCompany As DataTable
            dtCompany = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"
            ' Printing uses the raw result, not the grid, so the report gets no grid subtotal or
            ' total rows.
            dtInfo = dtDuLieu.Copy
            dtInfo.TableName = "dtInfo"
            ' This local dtFind hides the field of the same name and holds only the warehouse
            ' lookup.
            Dim dtFind As DataTable
            dtFind = GetInfoKhoHang(strMaKho)
            dtKho.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dtKho.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            dtKho.Columns.Add("MaKho")
            dtKho.Columns.Add("TenKho")

            drNew = dtKho.NewRow
            drNew("TuNgay") = dTuNgay
            drNew("DenNgay") = dDenNgay
            drNew("MaKho") = strMaKho
            If dtFind.Rows.Count > 0 Then
                drNew("TenKho") = dtFind.Rows(0)("TenKho")
            Else
                ' An unknown warehouse code prints with an empty warehouse name instead of
                ' failing.
                drNew("TenKho") = ""
            End If
            dtKho.Rows.Add(drNew)
            ' The one-row criteria table is passed under the name dtFind.
            dtKho.TableName = "dtFind"

            Dim dtThamSo As New DataTable
            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")
            Dim drNewThamSo As DataRow
            drNewThamSo = dtThamSo.NewRow
            drNewThamSo("FormatDate") = FormatDate
            drNewThamSo("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(drNewThamSo)
            ' The report gets four named tables: company, data, criteria and format settings.
            dtThamSo.TableName = "ThamSo"
            ds.Tables.Add(dtCompany)
            ds.Tables.Add(dtInfo)
            ds.Tables.Add(dtKho)
            ds.Tables.Add(dtThamSo)
            Dim frm As New POSReport.frmReport(ds, "S10F_BC_NhapXuatTon", o, lg)
            frm.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    Private Sub g_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles g.DoubleClick
        Try
            If g Is Nothing Then Exit Sub
            ' Does nothing on the last row while data exists, because that row is the grand total
            ' appended by DoDLVaoLuoi.
            If dtFind IsNot Nothing AndAlso dtFind.Rows.Count > 0 AndAlso g.Row = g.Rows.Count - 1 Then Exit Sub
            ' Opens the stock card for the current row's MaHang over the same date range as this
            ' report.
            Dim frm As New S10F_BC_TheKho(o, sec, lg, strUser, CStr(g(g.Row, "MaHang")), dTuNgay, dDenNgay)
            CheckFormIsLoad(frm)
        Catch ex As Exception
            MessageBox.Show("Lỗi:" & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class
