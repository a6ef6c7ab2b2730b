' Shows a report built from the stored procedure S10S_BCDoanhSoNhaHang, in one of four layouts
' picked by the report type LoaiBaoCao (0 to 3). Each constructor opens a criteria dialog modally,
' so the dialog runs before the form loads. When that dialog raises aaEventFinding with bFind 0,
' the form stores the date range, the two codes and the type, fetches the rows, binds them, adds
' C1FlexGrid subtotal rows and appends a grand-total row. The same type later chooses the saved
' layout key, the Excel template and the report captions; F6 reopens the criteria, F8 exports to
' Excel and F9 prints.
Imports sg_Controls.sg_Common
Imports sys_Utility.sys_Utility
Imports sys_ExportExcel.sys_ExportExcel
Imports C1.Win.C1FlexGrid


Public Class S10F_BCDoanhSoNhaHang
    Inherits sys_InheritsForm.Template_4
    ''' <summary>
    ''' Declared WithEvents so that its aaEventFinding event reaches the handler below; it is
    ''' replaced by a new instance each time F6 reopens the criteria.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_BCDoanhSoNhaHang
    Private sec As sg_Sercurity.sg_Sercurity
    ''' <summary>
    ''' Criteria from the last search; GetList, the Excel header and PrintBC all read them, so they
    ''' must be set before any of those run.
    ''' </summary>
    Dim dTuNgay As Date, dDenNgay As Date, strMaNV As String, strNVPhucVu As String, LoaiBaoCao As Integer
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set when the criteria dialog signals bFind 1 or loading fails while the form has no handle
    ''' yet; Load then closes the form.
    ''' </summary>
    Private fClose As Boolean = False
    ''' <summary>
    ''' Unaltered query result kept for export and printing, while its copy dtFind is what gets
    ''' bound and decorated with subtotals.
    ''' </summary>
    Private dtDuLieu As DataTable
    
    ''' <summary>
    ''' The layout key for each type must match the one FormatGrid loads, or saved column settings
    ''' will not be reapplied; a type outside 0 to 3 saves nothing.
    ''' </summary>
    Private Sub S10F_BCDoanhSoNhaHang_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.aaSaveFormatGrids
        If LoaiBaoCao = 0 Then
            SaveFormatGrid(g, "S10F_BCDoanhSoNhaHang.g")
        ElseIf LoaiBaoCao = 1 Then
            SaveFormatGrid(g, "S10F_BCDoanhSoNhaHang.gNVPhucVu")
        ElseIf LoaiBaoCao = 2 Then
            SaveFormatGrid(g, "S10F_BCDoanhSoNhaHang.gKhuVuc")
        ElseIf LoaiBaoCao = 3 Then
            SaveFormatGrid(g, "S10F_BCDoanhSoNhaHang.gHinhThucTT")
        End If
    End Sub

    Private Sub S10F_BCDoanhSoNhaHang_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
            ' The criteria dialog already ran modally in the constructor, so a cancel or failure
            ' there can only be acted on here, once the form exists.
            If fClose = True Then Me.Close()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        sec = New sg_Sercurity.sg_Sercurity()
        lg = "v"
        o = New sys_ConData.sys_ConData
        dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
        aaEventFinding = New S10F_BELTEVIK_BCDoanhSoNhaHang(o, sec, lg)
        ' ShowDialog blocks until the dialog closes, and any search it raises fills the data
        ' before Load runs.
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
        dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
        aaEventFinding = New S10F_BELTEVIK_BCDoanhSoNhaHang(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    ''' <summary>
    ''' Each shortcut fires only when its button is both enabled and visible, so permission settings
    ''' applied in Load also gate the keys.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        'Phim tat Nhom
        If e.KeyCode = Keys.F6 AndAlso btnF6.Enabled And btnF6.Visible = True Then
            btnF6_Click(Nothing, Nothing)
        End If

        If e.KeyCode = Keys.F8 AndAlso btnF8.Enabled And btnF8.Visible = True Then
            btnF8_Click(Nothing, Nothing)
        End If

        If e.KeyCode = Keys.F9 AndAlso btnF9.Enabled And btnF9.Visible = True Then
            btnF9_Click(Nothing, Nothing)
        End If
        
    End Sub

    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' The copy is taken before the empty check; with zero rows the export exits without
            ' opening Excel.
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            Dim r As Integer = 0
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            If LoaiBaoCao = 0 Then
                strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BCDoanhSoNhaHang.xls"
                strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BCDoanhSoNhaHang.xls"
            ElseIf LoaiBaoCao = 1 Then
                strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BCDoanhSoNhaHang_PhucVu.xls"
                strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BCDoanhSoNhaHang_PhucVu.xls"
            ElseIf LoaiBaoCao = 2 Then
                strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BCDoanhSoNhaHang_KhuVuc.xls"
                strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BCDoanhSoNhaHang_KhuVuc.xls"
            Else
                strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BCDoanhSoNhaHang_HTTToan.xls"
                strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BCDoanhSoNhaHang_HTTToan.xls"
            End If
            r = 0
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)
            ' Data starts on sheet row 7. With 5 rows, 3 rows are inserted starting at row 8, so
            ' rows 7 to 11 receive data, each with its 1-based sequence number followed by the
            ' row's values.
            Dim RowBG As Integer = 7
            r = RowBG
            ' With one or two rows nothing is inserted, which relies on the template already
            ' holding two data rows.
            If dtExcel.Rows.Count > 2 Then tmp.InsertRow(oExcel, wBook, wSheets, RowBG + 1, dtExcel.Rows.Count - 2, 1)
            For i As Integer = 0 To dtExcel.Rows.Count - 1
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (i + 1).ToString, r)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), r, 1)
                r = r + 1
            Next
            ' The date range caption goes on sheet row 4 and the company name, address and phone
            ' on rows 0 to 2.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " + Format(dTuNgay, "dd/MM/yyyy") + " đến ngày: " + Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , False, False, 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center, 0, False)
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyName"), 0, 0, 0, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyAddress"), 1, 0, 1, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("Tel"), 2, 0, 2, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right, , True)
            End If
            ' The workbook is released before the data folder is cleared; a failure while deleting
            ' files is ignored so it cannot mark a finished export as failed.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' On failure the Excel objects are still released, provided the export helper was
            ' created.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " + vbCrLf + ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    ''' <summary>
    ''' bFind 1 only flags the form for closing; bFind 0 runs a search, and any other value does
    ''' nothing.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal MaNV As String, ByVal NVPhucVu As String, ByVal Type As Integer, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        If bFind = 1 Then fClose = True
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaNV = MaNV
                strNVPhucVu = NVPhucVu
                LoaiBaoCao = Type
                dtDuLieu = GetList()
                ' The bound copy gains subtotal rows from the layout code, so the original stays
                ' untouched.
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()
            Catch ex As Exception
                ' While the constructor is still inside ShowDialog there is no window handle and
                ' Close cannot be used, so the flag defers closing to Load.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' Returns early when the helper reports it handled the request, so a second criteria
        ' window is not created.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' This constructor takes an extra leading 2 and is shown modeless, so the report stays
        ' usable while the criteria window is open.
        aaEventFinding = New S10F_BELTEVIK_BCDoanhSoNhaHang(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub

    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BCDoanhSoNhaHang ", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            ' Both dates are sent as text formatted by DateForSQL rather than as date parameters.
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaNV", SqlDbType.NVarChar, strMaNV)
            o.Add_MyParametersCommand("@MaNVPhucVu", SqlDbType.NVarChar, strNVPhucVu)
            o.Add_MyParametersCommand("@Type", SqlDbType.Int, LoaiBaoCao)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand())
            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' The error is shown and rethrown so the aaEventFinding handler can close the form
            ' instead of binding nothing.
            Throw ex
        End Try
    End Function

    Private Sub FormatGrid()
        Try
            If LoaiBaoCao = 0 Then
                SetFormatGrid(g, "S10F_BCDoanhSoNhaHang.g", o, lg)
            ElseIf LoaiBaoCao = 1 Then
                SetFormatGrid(g, "S10F_BCDoanhSoNhaHang.gNVPhucVu", o, lg)
            ElseIf LoaiBaoCao = 2 Then
                SetFormatGrid(g, "S10F_BCDoanhSoNhaHang.gKhuVuc", o, lg)
            ElseIf LoaiBaoCao = 3 Then
                SetFormatGrid(g, "S10F_BCDoanhSoNhaHang.gHinhThucTT", o, lg)
            End If
            ' A column whose saved width is 0, 1 or 2 is hidden; a width of -1, meaning default,
            ' fails the first test and stays visible.
            For r As Integer = 1 To g.Cols.Count - 1
                If g.Cols(r).Width >= 0 And g.Cols(r).Width < 3 Then g.Cols(r).Visible = False
            Next
            ' Subtotals are built after the saved layout is applied, and before the grand-total
            ' row is added, so that row is not grouped or counted.
            DoSubtotals()
            ' RestrictCols lets a cell merge only where the cells to its left merge as well,
            ' keeping group columns aligned.
            g.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.RestrictCols
            For j As Integer = g.Cols.Fixed To g.Cols.Count - 1
                g.Cols(j).AllowMerging = True
            Next
            ' Each subtotal row takes its caption from the row right below it, which relies on
            ' subtotals sitting above their groups. For type 0 the caption is the cashier code and
            ' name; for type 1 the service code and name.
            For i As Integer = g.Rows.Fixed To g.Rows.Count - 1
                If g.Rows(i).IsNode = True Then
                    If LoaiBaoCao = 0 Then
                        ' dòng tổng hoá đơn -> thu ngân
                        g(i, "MaHD") = g(i + 1, "ThuNgan") & " - " & g(i + 1, "TenThuNgan")
                    ElseIf LoaiBaoCao = 1 Then
                        ' dòng tổng phục vụ ứng với khu vực
                        g(i, "KhuVuc") = g(i + 1, "PhucVu") & " - " & g(i + 1, "TenPhucVu")
                    ElseIf LoaiBaoCao = 2 Then
                        ' dòng tổng khu vực
                        g(i, "MaHD") = g(i + 1, "TenKhuVuc")
                    ElseIf LoaiBaoCao = 3 Then
                        ' dòng tổng hình thức thanh toán
                        g(i, "KhuVuc") = g(i + 1, "TenLoaiThanhToan")
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    Private Sub DoDLVaoLuoi()
        Try
            g.Redraw = False
            ' Redraw stays off while binding, formatting and subtotalling so the rows are not
            ' repainted at each step.
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            ' Nothing is appended when the search returned no rows.
            If dtFind.Rows.Count > 0 Then
                g.Rows.Insert(g.Rows.Count)
                ' Totals come from dtFind, not the displayed rows, so subtotal rows are not
                ' counted twice. TienGio and TienHang are summed only when the result has those
                ' columns.
                g.Item(g.Rows.Count() - 1, "TongTien") = Sum_Col(dtFind, "TongTien")
                If dtFind.Columns.IndexOf("TienGio") >= 0 Then g.Item(g.Rows.Count() - 1, "TienGio") = Sum_Col(dtFind, "TienGio")
                If dtFind.Columns.IndexOf("TienHang") >= 0 Then g.Item(g.Rows.Count() - 1, "TienHang") = Sum_Col(dtFind, "TienHang")
                If lg.ToLower = "V".ToLower Then
                    g.Item(g.Rows.Count() - 1, "MaHD") = "TỔNG CỘNG:"
                Else
                    g.Item(g.Rows.Count() - 1, "MaHD") = "TOTAL:"
                End If

                Dim ts As C1.Win.C1FlexGrid.CellStyle
                ts = g.Styles.Add("st")
                ts.BackColor = Color.Moccasin
                ts.ForeColor = Color.Red
                ts.Font = New Font("Arial", 10, FontStyle.Bold)
                For i As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, i, ts)
                Next
                ' Editing starts at row 1, column 1, which puts focus on the first data cell.
                g.StartEditing(1, 1)
            End If
        Catch ex As Exception
            MsgBox("Lỗi:" + ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    Private Sub PrintBC()
        Try
            Dim dt As New DataTable
            Dim rTN As DataRow
            Dim ds As New DataSet
            Dim dtCompany As DataTable = GetCompanyInfo()
            ' The report finds its tables by the names dtCompany, dtInfo, dtFind and ThamSo, so
            ' those names must not change.
            dtCompany.TableName = "dtCompany"
            Dim dtinfo As DataTable = dtDuLieu.Copy
            dtinfo.TableName = "dtInfo"
            ' One row holds the date range, and ThamSo holds one row of display formats read in
            ' Load.
            dt.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dt.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            rTN = dt.NewRow
            rTN("TuNgay") = dTuNgay
            rTN("DenNgay") = dDenNgay
            dt.Rows.Add(rTN)
            dt.TableName = "dtFind"
            Dim dtParramater As New DataTable

            dtParramater.Columns.Add("FormatDate")
            dtParramater.Columns.Add("FormatNumReport")
            Dim rParramater = dtParramater.NewRow
            rParramater("FormatDate") = FormatDate
            rParramater("FormatNumReport") = formatNumReport
            dtParramater.Rows.Add(rParramater)
            dtParramater.TableName = "ThamSo"

            ds.Tables.Add(dtCompany)
            ds.Tables.Add(dtinfo)
            ds.Tables.Add(dt)
            ds.Tables.Add(dtParramater)
            Dim frm As New POSReport.frmReport(ds, "S10F_BCDoanhSoNhaHang", o, lg)
            frm.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" + ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    Private Sub DoSubtotals()
        With g
            .Redraw = False
            ' Column 3 shows the outline tree, so its expand and collapse buttons appear there.
            .Tree.Column = 3
            .Tree.Style = TreeStyleFlags.Complete
            Dim iGio As Integer = -1, iHang As Integer = -1, iTongTien As Integer
            iTongTien = g.Cols("TongTien").Index
            If dtFind.Columns.IndexOf("TienGio") >= 0 Then iGio = g.Cols("TienGio").Index
            If dtFind.Columns.IndexOf("TienHang") >= 0 Then iHang = g.Cols("TienHang").Index

            ' Clearing first removes the subtotal rows from the previous run, since the same rows
            ' can be decorated again after a new search.
            .Subtotal(AggregateEnum.Clear)
            ' Groups on column 1 at level 1 and writes sums into TongTien, and into TienGio and
            ' TienHang when their indexes were found; rows that share a value in column 1 share
            ' one subtotal row.
            .Subtotal(AggregateEnum.Sum, 1, 1, iTongTien, "{0}")
            If iGio > -1 Then .Subtotal(AggregateEnum.Sum, 1, 1, iGio, "{0}")
            If iHang > -1 Then .Subtotal(AggregateEnum.Sum, 1, 1, iHang, "{0}")

            ' Subtotal0, Subtotal1 and Subtotal2 all get the same background; levels 1 and 2 also
            ' share the bold brown font.
            .Styles.Item(CellStyleEnum.Subtotal0).BackColor = Color.Moccasin
            .Styles.Item(CellStyleEnum.Subtotal0).ForeColor = Color.Black

            .Styles.Item(CellStyleEnum.Subtotal1).BackColor = Color.Moccasin
            .Styles.Item(CellStyleEnum.Subtotal1).ForeColor = Color.Brown
            .Styles.Item(CellStyleEnum.Subtotal1).Font = New Font("Tahoma", 10, FontStyle.Bold)

            .Styles.Item(CellStyleEnum.Subtotal2).BackColor = Color.Moccasin
            .Styles.Item(CellStyleEnum.Subtotal2).ForeColor = Color.Brown
            .Styles.Item(CellStyleEnum.Subtotal2).Font = New Font("Tahoma", 10, FontStyle.Bold)

            .Redraw = True
        End With
    End Sub

End Class
