''' <summary>
''' Shows a stock card for one item: it takes a date range, an item code and a warehouse code and
''' loads the item's stock movements into grid g, with a total row added at the end. The criteria
''' come from one of two places. They can come from the criteria dialog through its aaEventFinding
''' event, or straight from the seven-argument constructor. Rows come from the S10S_BC_TheKho stored
''' procedure, and opening stock comes from a scalar SQL function. Loading fills the shared fields
''' (dates, codes, dtDuLieu, slNhap, slXuat), and the Excel export (F8) and print (F9) reuse them,
''' so those features depend on a load having run. Double-clicking a row opens the source voucher
''' form that matches its LoaiCT value.
''' </summary>
Public Class S10F_BC_TheKho
    ''' <summary>
    ''' Criteria dialog; its event passes the filter values back, with bFind 1 meaning the user
    ''' cancelled and 0 meaning search.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_TheKho
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim dTuNgay As Date
    Dim dDenNgay As Date
    Dim strMaHang As String
    Dim strMaKho As String
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set when the dialog was cancelled, or when loading failed before the form had a window
    ''' handle; Load then closes the form.
    ''' </summary>
    Dim fClose As Boolean = False
    Dim dtDuLieu As DataTable
    Dim dtHangHoa As DataTable
    Dim dtKho As DataTable
    ''' <summary>
    ''' slNhap and slXuat hold the incoming and outgoing totals from the last grid load, and PrintBC
    ''' reuses them for closing stock.
    ''' </summary>
    Dim slNhap As Double = 0
    Dim slXuat As Double = 0
    Dim Type As Integer = 0 'bang 0: Form cũ, bang 1 de chuyen du lieu
    Private Sub S10F_BC_TheKho_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        sys_Utility.sys_Utility.SaveFormatGrid(g, "S10F_BC_TheKho.g")
    End Sub
    Private Sub S10F_BC_TheKho_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The security object is set up before fClose is checked. The dialog constructors show
            ' the dialog modally, so by the time Load runs the event has already set fClose.
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            If fClose = True Then
                Me.Close()
            End If
            If dm2 Is Nothing Then
                dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            End If
            ' These display formats are read once here and used later by the Excel export and by
            ' PrintBC.
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
            ' The seven-argument constructor shows no dialog, so the data is loaded here instead
            ' of in the event handler.
            If Type = 1 Then
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy()
                DoDLVaoLuoi()
                ' Reset so the direct load runs only once.
                Type = 0
            End If
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Builds its own connection and security objects with language "v". It then shows the criteria
    ''' dialog modally, so the grid is filled by the event handler during construction, before the
    ''' form appears.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity()
        lg = "v"
        o = New sys_ConData.sys_ConData()
        aaEventFinding = New S10F_BELTEVIK_TheKho(o, sec, lg)
        Me.aaEventFinding.ShowDialog()
    End Sub
    ''' <summary>
    ''' Same as the parameterless constructor, but it uses the caller's connection, security object,
    ''' language and user.
    ''' </summary>
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        aaEventFinding = New S10F_BELTEVIK_TheKho(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub
    ''' <summary>
    ''' Opens straight to one item for a date range with an empty warehouse code. No dialog is shown
    ''' here; loading waits for Load because Type is set to 1.
    ''' </summary>
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String, ByVal strMaHang_ As String, ByVal dTuNgay_ As Date, ByVal dDenNgay_ As Date)
        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        strMaHang = strMaHang_
        strMaKho = ""
        Type = 1
        dTuNgay = dTuNgay_
        dDenNgay = dDenNgay_
    End Sub
    ''' <summary>
    ''' Key codes 117, 119 and 120 are F6, F8 and F9. Each shortcut fires only when its button is
    ''' enabled and visible, so the permissions applied to the buttons also govern the keys.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = 117 AndAlso (btnF6.Enabled = True And btnF6.Visible = True) Then btnF6_Click(Nothing, Nothing)
        If e.KeyCode = 119 AndAlso (btnF8.Enabled = True And btnF8.Visible = True) Then btnF8_Click(Nothing, Nothing)
        If e.KeyCode = 120 AndAlso (btnF9.Enabled = True And btnF9.Visible = True) Then btnF9_Click(Nothing, Nothing)
    End Sub
    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            ' Company info is fetched before this check. An empty result returns before Excel is
            ' started or the cursor is changed.
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_TheKho.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_TheKho.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)

            Dim iRow As Integer = 0
            ' Detail rows are written from row index 9 of the template downward.
            iRow = 9
            ' Inserts Count-2 rows after the first detail row. For example, 5 data rows insert 3
            ' rows starting at index 10, so the data fills indexes 9 to 13. With two rows or
            ' fewer, nothing is inserted.
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, iRow + 1, dtExcel.Rows.Count - 2, 1)
            End If

            For ir As Integer = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets a 1-based sequence number, and the row's fields are written from
                ' column 1 onward.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (ir + 1).ToString, iRow, 0)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(ir), iRow, 1)
                iRow += 1
            Next
            ' Header lines go to rows 4, 5 and 6. The warehouse line is written only when the code
            ' matches a warehouse.
            dtHangHoa = GetInfoHangHoa(strMaHang)
            dtKho = GetInfoKhoHang(strMaKho)
            If dtKho.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, "Kho hàng: " & dtKho.Rows(0).Item("TenKho"), 4, 0, , , , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right)
            End If
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Hàng hóa: " & dtHangHoa.Rows(0).Item("TenHang"), 5, 0, , , , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right)
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 6, 0, , , , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right)

            ' Company name, address and phone go into rows 0 to 2.
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, 0, 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, 2, 1)
            End If

            ' The workbook is released before the Data folder is cleared. A failure while deleting
            ' is ignored, so it does not turn a finished export into an error.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets) ' Giải phóng bộ nhớ
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception

            End Try

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Excel objects are released on error only when the exporter had already been created.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    ''' <summary>
    ''' bFind 1 marks the form for closing, and bFind 0 stores the criteria and reloads. Any other
    ''' value does nothing.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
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
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy()
                DoDLVaoLuoi()
            Catch ex As Exception
                ' After the form is shown (for example, a re-query through F6) it can be closed at
                ' once. During construction there is no handle yet, so closing is deferred to Load
                ' through fClose.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub
    Private Sub btnF6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' If KichHoatTieuChiDangMo returns True for the dialog already open, nothing more happens.
        ' Otherwise a new modeless dialog in mode 2 is opened, and its event reloads this form.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        aaEventFinding = New S10F_BELTEVIK_TheKho(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub
    ''' <summary>
    ''' Dates are formatted with DateForSQL and sent as NVarChar. On failure the message is shown
    ''' and the exception is rethrown, so the event handler's Catch can close the form.
    ''' </summary>
    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BC_TheKho", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaHang", SqlDbType.NVarChar, strMaHang)
            o.Add_MyParametersCommand("@MaKho", SqlDbType.NVarChar, strMaKho)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Throw ex
        End Try
    End Function
    Private Function TonDauKy() As Double
        Try
            ' Opening stock is computed by a scalar SQL function at the start date. Single quotes
            ' in the codes are doubled so they stay inside the SQL string literals.
            Dim strSql As String = "select dbo.S10F_TinhSLTonKho_DK('" & sys_Utility.sys_Utility.DateForSQL(dTuNgay) & "'" & ",'" & Replace(strMaHang, "'", "''") & "','" & Replace(strMaKho, "'", "''") & "')"
            Dim dt As DataTable = o.ExecQuery_ReturnTable(strSql)
            If dt.Rows.Count > 0 Then
                ' The first cell is converted implicitly to Double. When no row comes back, the
                ' result is 0.
                Return dt.Rows(0).Item(0)
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Sub FormatGrid()
        Try
            sys_Utility.sys_Utility.SetFormatGrid(g, "S10F_BC_TheKho.g", o, lg)
            ' Starts at column 1, so column 0 is never hidden. Any column with a saved width from
            ' 0 to 2 is treated as hidden.
            For r As Integer = 1 To g.Cols.Count - 1
                If g.Cols(r).Width >= 0 And g.Cols(r).Width < 3 Then
                    g.Cols(r).Visible = False
                End If
            Next
            ' When called from DoDLVaoLuoi, this always holds because the total row has already
            ' been added. The last grid row is that total row, and it gets the highlight style.
            If dtFind.Rows.Count > 0 Then
                Dim style As C1.Win.C1FlexGrid.CellStyle = g.Styles.Add("st")
                style.BackColor = Color.Moccasin
                style.ForeColor = Color.Red
                style.Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
                For j As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, j, style)
                Next
            End If
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    Private Sub DoDLVaoLuoi()
        Try
            ' The opening stock is shown first, because the total row's balance is calculated from
            ' this text box.
            txtDauKy.aaText = TonDauKy()
            Dim drSum As DataRow = dtFind.NewRow
            If lg.ToLower = "v".ToLower Then
                drSum("SoCT") = "TỔNG CỘNG:"
            Else
                drSum("SoCT") = "TOTAL:"
            End If

            ' Sums are taken before the total row is added, so the total row is not counted in
            ' itself.
            If dtFind.Rows.Count > 0 Then
                slNhap = sys_Utility.sys_Utility.Sum_Col(dtFind, "SLNhap")
                slXuat = sys_Utility.sys_Utility.Sum_Col(dtFind, "SLXuat")
            Else
                slNhap = 0
                slXuat = 0
            End If
            drSum("SLXuat") = slXuat
            drSum("SLNhap") = slNhap
            ' Closing balance = opening + in − out. For example, opening 10, in 5 and out 3 gives
            ' SLTon 12.
            drSum("SLTon") = Convert.ToDouble(CDec(txtDauKy.aaText)) + slNhap - slXuat


            ' The total row is added only to dtFind. dtDuLieu, which the export and print use,
            ' keeps just the movement rows.
            dtFind.Rows.Add(drSum)
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            ' This always holds after the total row is added. It puts the grid into editing at row
            ' 1, column 1.
            If dtFind.Rows.Count > 0 Then
                g.StartEditing(1, 1, Char.MinValue)
            End If
            dtHangHoa = GetInfoHangHoa(strMaHang)
            dtKho = GetInfoKhoHang(strMaKho)
            lblMaHang.Text = strMaHang
            ' The labels filled here are reused by PrintBC for the warehouse and item names.
            lblTenHang.Text = dtHangHoa.Rows(0).Item("TenHang")
            If dtKho.Rows.Count > 0 Then lblKho.Text = dtKho.Rows(0).Item("TenKho")
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    ''' <summary>
    ''' Builds a DataSet of four named tables for frmReport: company info, the movement rows, one
    ''' summary row and the format parameters.
    ''' </summary>
    Private Sub PrintBC()
        Try
            Dim dtBC As New DataTable
            Dim drBC As DataRow
            Dim ds As New DataSet
            Dim dtCom As DataTable = GetCompanyInfo()
            dtCom.TableName = "dtCompany"
            ' Copied from dtDuLieu, so the grid's total row is not included; the report gets only
            ' the movement rows.
            Dim dtInfo As DataTable = dtDuLieu.Copy
            dtInfo.TableName = "dtInfo"
            Dim dtKho As DataTable = GetInfoKhoHang(strMaKho)


            dtBC.Columns.Add("TuNgay", System.Type.GetType("System.DateTime"))
            dtBC.Columns.Add("DenNgay", System.Type.GetType("System.DateTime"))
            dtBC.Columns.Add("MaKho")
            dtBC.Columns.Add("TenKho")
            dtBC.Columns.Add("MaHang")
            dtBC.Columns.Add("TenHang")
            dtBC.Columns.Add("TonDK", System.Type.GetType("System.Double"))
            dtBC.Columns.Add("TonCK", System.Type.GetType("System.Double"))
            drBC = dtBC.NewRow
            drBC("TuNgay") = dTuNgay
            drBC("DenNgay") = dDenNgay
            drBC("MaKho") = strMaKho
            drBC("TenKho") = lblKho.Text
            drBC("MaHang") = strMaHang
            drBC("TenHang") = lblTenHang.Text
            drBC("TonDK") = txtDauKy.aaText
            ' TonCK repeats the grid's total-row formula using the totals from the last load. For
            ' example, TonDK 10, in 5 and out 3 gives 12.
            drBC("TonCK") = Convert.ToDouble(CDec(txtDauKy.aaText)) + slNhap - slXuat
            dtBC.Rows.Add(drBC)
            dtBC.TableName = "dtFind"

            Dim dtThamSo As New DataTable
            Dim drThamSo As DataRow
            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")
            drThamSo = dtThamSo.NewRow
            ' Carries the same system-parameter formats that Load read, so the report formats
            ' dates and numbers the same way.
            drThamSo("FormatDate") = FormatDate
            drThamSo("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(drThamSo)
            dtThamSo.TableName = "ThamSo"

            ds.Tables.Add(dtCom)
            ds.Tables.Add(dtInfo)
            ds.Tables.Add(dtBC)
            ds.Tables.Add(dtThamSo)


            Dim rpt As New POSReport.frmReport(ds, "S10F_BC_TheKho", o, lg)
            rpt.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    Private Sub g_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles g.DoubleClick
        Try
            If g Is Nothing Then Exit Sub
            ' LoaiCT is compared case-insensitively to choose the voucher form, and ID1 is the key
            ' passed to that form.
            If g(g.Row, "LoaiCT").ToString.ToLower = "HDBH".ToLower Then
                Dim frm As New S04_BanHang.S04F_HoaDonBanSi(CStr(g(g.Row, "ID1")), o, sec, lg, strUser)
                CheckFormIsLoad(frm)
            ElseIf g(g.Row, "LoaiCT").ToString.ToLower = "HDBLe".ToLower Then
                Dim frm As New S04_BanHang.S04F_ChiTietHoaDonBan(CStr(g(g.Row, "ID1")), o, sec, lg, strUser)
                CheckFormIsLoad(frm)
            ElseIf g(g.Row, "LoaiCT").ToString.ToLower = "HDMH".ToLower Then
                Dim frm As New S03_MuaHang.S03F_HoaDonMuaHang(CStr(g(g.Row, "ID1")), o, sec, lg, strUser)
                CheckFormIsLoad(frm)
            ElseIf g(g.Row, "LoaiCT").ToString.ToLower = "TraHangNCC".ToLower Then
                Dim frm As New S03_MuaHang.S03F_PhieuTraHangNCC(CStr(g(g.Row, "ID1")), o, sec, lg, strUser)
                CheckFormIsLoad(frm)
            ElseIf g(g.Row, "LoaiCT").ToString.ToLower = "PNK".ToLower Or g(g.Row, "LoaiCT").ToString.ToLower = "PNK_HH".ToLower Then
                Dim frm As New S01_Kho.S01F_PhieuNhapKho(g(g.Row, "ID1").ToString, o, sec, lg, strUser)
                CheckFormIsLoad(frm)
            ElseIf g(g.Row, "LoaiCT").ToString.ToLower = "PXK".ToLower Or g(g.Row, "LoaiCT").ToString.ToLower = "PXK_HH".ToLower Then
                Dim frm As New S01_Kho.S01F_PhieuXuatKho(g(g.Row, "ID1").ToString, o, sec, lg, strUser)
                CheckFormIsLoad(frm)
            ElseIf g(g.Row, "LoaiCT").ToString.ToLower = "PCK".ToLower Then
                Dim frm As New S01_Kho.S01F_PhieuChuyenKho(CStr(g(g.Row, "ID1")), o, sec, lg, strUser)
                CheckFormIsLoad(frm)
            End If
        Catch ex As Exception
            MessageBox.Show("Lỗi:" & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class
