' Shows a report of payables by supplier group in a grid with group subtotals, and can export it
' to an Excel template or send it to a printable report. Each constructor opens the criteria
' dialog modally before the form loads. That dialog raises aaEventFinding: bFind 1 sets fClose so
' Load closes the form, and bFind 0 stores the dates and codes, fills dtDuLieu through GetList and
' binds a copy (dtFind) to g. The shortcut buttons F6, F8 and F9 reopen the criteria, export and
' print, all from the stored criteria and dtDuLieu. Double-clicking a detail row opens the detail
' report for that MaKH over the same date range.
Imports sys_ConData
Imports sys_ConData.sys_ConData
Imports sg_Controls
Imports sg_Sercurity
Imports S00_DanhMuc
Imports System.Data.SqlClient
Imports S05_ThuChiTien
Imports S10_BaoCao.mdlBaoCao
Imports sys_Utility
Imports sys_ExportExcel
Imports sys_ExportExcel.sys_ExportExcel
Public Class S10F_BC_CongNoPhaiTraTheoNhomNCC
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim dTuNgay As Date, dDenNgay As Date
    Dim strNhomKH As String, strMaKH As String
    Private dtFind As DataTable

    Private WithEvents aaEventFinding As S10F_BELTEVIK_CongNoPhaiTraTheoNhomNCC
    Private Sub S10F_BC_CongNoPhaiTraTheoNhomNCC_aaSaveFormatGrids(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        SaveFormatGrid(Me.g, "S10F_BC_CongNoPhaiTraTheoNhomNCC.g")
    End Sub

    ''' <summary>
    ''' Runs after the constructor's dialog has closed, so fClose already reflects what the dialog
    ''' raised; the format settings read here are used later by the Excel export and the printed
    ''' report.
    ''' </summary>
    Private Sub S10F_BC_CongNoPhaiTraTheoNhomNCC_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)

            If fClose Then Me.Close()

            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub
    ''' <summary>
    ''' The initializer runs before the constructor body, so it is reset before ShowDialog and the
    ''' dialog's event can still set it to True in time for Load.
    ''' </summary>
    Dim fClose As Boolean = False
    Public Sub New()
        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData

        Me.aaEventFinding = New S10F_BELTEVIK_CongNoPhaiTraTheoNhomNCC(o, Me.sec, lg)
        ' Modal, so GetList and DoDLVaoLuoi run inside this call, before the form's handle exists.
        Me.aaEventFinding.ShowDialog()
    End Sub
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User

        Me.aaEventFinding = New S10F_BELTEVIK_CongNoPhaiTraTheoNhomNCC(o, Me.sec, lg)
        Me.aaEventFinding.ShowDialog()
    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Lets F6, F8 and F9 work like the buttons, but only when the button is both enabled and
        ' visible.
        If e.KeyCode = Keys.F6 AndAlso btnF6.Enabled And btnF6.Visible Then btnF6_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F8 AndAlso btnF8.Enabled And btnF8.Visible Then btnF8_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F9 AndAlso btnF9.Enabled And btnF9.Visible Then btnF9_Click(Nothing, Nothing)
    End Sub

    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            ' Leaves before the wait cursor and Excel are started, so an empty result produces no
            ' file.
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor


            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_CongNoPhaiTraTheoNhomNCC.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_CongNoPhaiTraTheoNhomNCC.xls"

            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)

            Dim i As Integer

            Dim tRow As Integer = 0
            tRow = 7
            ' Data starts at row 7; for 10 rows, 8 rows are inserted from row 8, so the rows
            ' written are 7 to 16.
            If dtExcel.Rows.Count > 2 Then tmp.InsertRow(oExcel, wBook, wSheets, tRow + 1, dtExcel.Rows.Count - 2)

            For i = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets a 1-based row number, and the whole DataRow is written starting at
                ' column 1.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (i + 1).ToString, tRow, 0, tRow, 0, , , 10, isTextAlign.TextAlign_General)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), tRow, 1, tRow, 1, , , 10, isTextAlign.TextAlign_General)
                tRow += 1
            Next
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , , , 10, isTextAlign.TextAlign_Center)

            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, , , , 10, isTextAlign.TextAlign_Center, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, , , , 10, isTextAlign.TextAlign_Center, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, 2, , , , 10, isTextAlign.TextAlign_Center, , True)
            End If

            ' Has to run before the Data folder is cleared; errors from clearing that folder are
            ' ignored so they do not show up as export errors.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex1 As Exception
            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Runs only if tmp exists, which avoids a null reference when the failure happened
            ' before tmp was created.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal NhomKH As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        If bFind = 1 Then
            fClose = True
        End If
        If bFind = 0 Then
            Try
                Me.fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaKH = KhachHang
                strNhomKH = NhomKH
                ' If GetList throws, the Catch below closes the form or sets fClose, depending on
                ' whether it already has a handle.
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy

                DoDLVaoLuoi()
            Catch ex As Exception
                ' During the constructor's ShowDialog the handle does not exist yet, so the close
                ' is left to Load through fClose.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub
    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' Exits when KichHoatTieuChiDangMo returns True for the current dialog, so a second
        ' criteria window is not opened.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' Mode 2 and the non-modal Show let the user change criteria while the report stays open;
        ' the same event handler then refreshes the grid.
        aaEventFinding = New S10F_BELTEVIK_CongNoPhaiTraTheoNhomNCC(2, o, Me.sec, lg)
        aaEventFinding.Show()
    End Sub
    Dim dtDuLieu As DataTable
    ''' <summary>
    ''' Dates go to the procedure as NVarChar strings from DateForSQL. A failure shows a message and
    ''' rethrows, so the caller decides whether the form stays open.
    ''' </summary>
    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BC_CongNoPhaiTraTheoNhomNCC", cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, sys_Utility.DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, sys_Utility.DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@NhomKH", SqlDbType.NVarChar, strNhomKH)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand())
            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Throw ex
        End Try
    End Function
    Private Sub FormatGrid()
        Try
            sys_Utility.SetFormatGrid(g, "S10F_BC_CongNoPhaiTraTheoNhomNCC.g", o, lg)
            Dim i As Integer, j As Integer, r As Integer

            For i = 1 To g.Cols.Count - 1
                ' Columns whose saved width is from 0 to 2 are hidden; a negative width leaves the
                ' column visible.
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then g.Cols(i).Visible = False
            Next

            g.Cols.Item("MaNhom").Visible = False
            g.Cols.Item("TenNhom").Visible = False

            ' Subtotals have to exist before the loop below, which fills the label of each node
            ' row.
            DoSubtotals()
            g.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.RestrictCols

            For j = g.Cols.Fixed To g.Cols.Count - 1
                g.Cols(j).AllowMerging = True
            Next
            For r = g.Rows.Fixed To g.Rows.Count - 1
                If g.Rows(r).IsNode Then
                    ' The row after a node is the first detail row of its group, so the node shows
                    ' that group's TenNHom in TenKH.
                    g(r, "TenKH") = g(r + 1, "TenNHom")
                End If
            Next

        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, , "Thong Bao")
        End Try
    End Sub
    ''' <summary>
    ''' Groups on column 1 and writes level-1 sum rows for columns 6 to 9, with the tree drawn in
    ''' column 3. Clearing first means running it again does not stack duplicate subtotal rows.
    ''' </summary>
    Private Sub DoSubtotals()
        With g
            .Redraw = False
            .Tree.Column = 3

            .Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Simple

            ' clear existing subtotals
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Clear)

            ' group subtotals for the amount columns:
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 6, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 7, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 8, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 9, "{0}")

            ' format totals row:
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
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            ' The grand total row is added only when there is data. Its sums come from dtFind
            ' rather than from g, so the subtotal rows are not counted twice.
            If dtFind.Rows.Count > 0 Then
                g.Rows.Insert(g.Rows.Count)
                g.Item(g.Rows.Count - 1, "DuDK") = Sum_Col(dtFind, "DuDK")
                g.Item(g.Rows.Count - 1, "PSTang") = Sum_Col(dtFind, "PSTang")
                g.Item(g.Rows.Count - 1, "PSGiam") = Sum_Col(dtFind, "PSGiam")
                g.Item(g.Rows.Count - 1, "DuCK") = Sum_Col(dtFind, "DuCK")
                ' Any lg other than "v" in any case gets the English label.
                If lg.ToLower = "V".ToLower Then
                    g.Item(g.Rows.Count - 1, "MaKH") = "TỔNG CỘNG:"
                Else
                    g.Item(g.Rows.Count - 1, "MaKH") = "TOTAL:"
                End If
                Dim style As C1.Win.C1FlexGrid.CellStyle
                style = g.Styles.Add("st")
                style.BackColor = Color.Moccasin
                style.ForeColor = Color.Red
                style.Font = New Font("Arial", 10, FontStyle.Bold)
                Dim i As Integer
                For i = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, i, style)
                Next
                g.StartEditing(1, 1)
            End If
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, , "Thong Bao")
        End Try
    End Sub
    ''' <summary>
    ''' Packs company info, a copy of dtDuLieu, the date range and the format settings into one
    ''' DataSet under the table names dtCompany, dtInfo, dtFind and ThamSo, and passes it to the
    ''' report under this form's report name.
    ''' </summary>
    Private Sub PrintBC()
        Try
            Dim dtParam As New DataTable
            Dim ds As New DataSet
            Dim dtCompany As DataTable = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"
            Dim dtInfo As DataTable = dtDuLieu.Copy
            dtInfo.TableName = "dtInfo"
            dtParam.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dtParam.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            Dim dr As DataRow = dtParam.NewRow
            dr("TuNgay") = dTuNgay
            dr("DenNgay") = dDenNgay
            dtParam.Rows.Add(dr)
            dtParam.TableName = "dtFind"

            Dim dtThamSo As New DataTable
            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")
            Dim drThamSo As DataRow = dtThamSo.NewRow
            drThamSo("FormatDate") = FormatDate
            drThamSo("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(drThamSo)
            dtThamSo.TableName = "ThamSo"

            ds.Tables.Add(dtCompany)
            ds.Tables.Add(dtInfo)
            ds.Tables.Add(dtParam)
            ds.Tables.Add(dtThamSo)

            Dim frm As New POSReport.frmReport(ds, "S10F_BC_CongNoPhaiTraTheoNhomNCC", o, lg)
            frm.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, , "Thong Bao")
        End Try
    End Sub

    Private Sub g_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles g.DoubleClick
        Try
            If g Is Nothing Then Exit Sub
            ' Subtotal node rows have no MaKH of their own, so they open nothing.
            If g.Rows(g.Row).IsNode Then Exit Sub
            ' With data loaded, the last row is the grand total added by DoDLVaoLuoi, so it is
            ' skipped too.
            If dtFind IsNot Nothing AndAlso dtFind.Rows.Count > 0 AndAlso g.Row = g.Rows.Count - 1 Then Exit Sub
            Dim f As New S10F_BC_CongNoPhaiTraChiTiet(o, Me.sec, lg, strUser, CStr(g.Item(g.Row, "MaKH")), dTuNgay, dDenNgay)
            CheckFormIsLoad(f)
        Catch ex As Exception
            MessageBox.Show("Lỗi:" & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class
