' Builds a sales-detail report with cost of goods for a date range, customer, warehouse and item.
' Each constructor opens a criteria dialog modally, and its aaEventFinding event stores the
' criteria, runs a stored procedure through GetList and binds the result to grid g with group
' subtotals and a grand-total row. Load then applies permissions, reads the display formats, and
' closes the form when the dialog set fClose. F6 reopens the criteria dialog to reload the grid in
' place. F8 fills an Excel template from dtDuLieu, and F9 passes the same data to the report
' viewer, so both depend on a search having loaded it.
Imports sys_Utility.sys_Utility

Partial Class S10F_BC_ChiTietHangBanCoGiaVon

    ''' <summary>
    ''' Declared WithEvents so the handler below follows whichever dialog is assigned here,
    ''' including the non-modal one created by btnF6_Click.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_ChiTietHangBanCoGiaVon

    ''' <summary>
    ''' Stores the grid layout under the same key that SetFormatGrid reads back in FormatGrid.
    ''' </summary>
    Private Sub S10F_BC_ChiTietHangBanCoGiaVon_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.aaSaveFormatGrids
        SaveFormatGrid(g, "S10F_BC_ChiTietHangBanCoGiaVon.g")
    End Sub

    Private Sub S10F_BC_ChiTietHangBanCoGiaVon_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            ' fClose is set by the criteria event during the constructor's ShowDialog, before any
            ' handle exists, so closing is deferred to here.
            If fClose Then Me.Close()
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            ' FormatDate and FormatNumExcel drive the Excel export; formatNumReport is passed to
            ' the printed report.
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End Try

    End Sub

#Region "S10F_BC_ChiTietHangBanCoGiaVon"

    Dim sec As sg_Sercurity.sg_Sercurity
    Private dTuNgay As DateTime
    Private dDenNgay As DateTime
    Private strMaKH As String
    Private strMaHang As String
    Private strMaKho As String
    Private dtFind As DataTable

    Dim fClose As Boolean
    Private dtDuLieu As DataTable

    ''' <summary>
    ''' Creates its own connection and security objects with language "v" and leaves strUser unset.
    ''' ShowDialog blocks inside the constructor, so the search completes before Load runs.
    ''' </summary>
    Public Sub New()
        fClose = False
        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_ChiTietHangBanCoGiaVon(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        fClose = False
        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        aaEventFinding = New S10F_BELTEVIK_ChiTietHangBanCoGiaVon(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub
#End Region


    'Thiết lập hành động của các phím chức năng: Tìm(F6),Xuất excel(F8),in ấn (F9)
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Each key works only while its button is enabled and visible, so hotkeys respect the
        ' permissions applied in Load.
        If e.KeyCode = Keys.F6 Then If btnF6.Enabled And btnF6.Visible Then btnF6_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F8 Then If btnF8.Enabled And btnF8.Visible Then btnF8_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F9 Then If btnF9.Enabled And btnF9.Visible Then btnF9_Click(Nothing, Nothing)
    End Sub

    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' Exports the last loaded data rather than the grid, so grid subtotal and total rows
            ' are not written.
            dtExcel = dtDuLieu.Copy()
            dtCompany = GetCompanyInfo()
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            Dim i As Integer = 0
            strFile = Application.StartupPath + "\BaoCao\Excels\Data\S10F_BC_ChiTietHangBanCoGiaVon.xls"
            strTemplate = Application.StartupPath + "\BaoCao\Excels\S10F_BC_ChiTietHangBanCoGiaVon.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)

            i = 0
            ' Data rows start at sheet row index 7, below the header and period rows written
            ' further down.
            i = 7
            ' Rows beyond the first two are inserted after row i+1 before filling; for example, 5
            ' data rows insert 3 rows starting at row 8.
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, i + 1, dtExcel.Rows.Count - 2, 1)
            End If
            'fill data
            For ir As Integer = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets a running number ("1", "2", …), and the next call writes the row's
                ' fields from column 1 onward.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, Format((ir + 1), "##"), i, 0, -1, -1, False, False, 10, 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(ir), i, 1, -1, -1, False, False, 10, 1)
                i += 1
            Next

            ' The period caption goes to row 4 in dd/MM/yyyy form.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, -1, -1, False, False, 10, 3)
            If dtCompany.Rows.Count > 0 Then
                ' Company name, address and phone fill rows 0–2, and only when company info
                ' exists.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, 0, 1, , , , 1, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, 1, , , , 2, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, 2, 1, , , , 2, , True)
            End If

            ' Excel objects are released before the data folder is cleared; failures while
            ' deleting those files are ignored.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath + "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Releases the Excel objects if the export fails midway.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    ''' <summary>
    ''' bFind 1 only marks the form for closing, bFind 0 runs the search, and any other value does
    ''' nothing.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        If bFind = 1 Then fClose = True
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaKH = KhachHang
                strMaHang = MaHang
                strMaKho = MaKho
                dtDuLieu = GetList()
                ' The grid is bound to a separate copy, so grid edits do not alter dtDuLieu, which
                ' export and print use.
                Me.dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()
            Catch ex As Exception
                ' Before the handle exists, for example during the constructor's ShowDialog, Close
                ' cannot be used, so fClose makes Load close the form instead.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try

        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' No new dialog is created when KichHoatTieuChiDangMo returns True for the current one.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' Opened non-modally; its event reaches the handler above and reloads the grid while this
        ' form stays open.
        aaEventFinding = New S10F_BELTEVIK_ChiTietHangBanCoGiaVon(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub

#Region "Lấy dữ liệu từ cơ sở dữ liệu"
    Private Function GetList() As DataTable
        Try
            Dim dt As DataTable
            With o
                'Xoa cac tham so cua store truoc khi add
                .Add_NewCommand("S10S_BC_ChiTietHangBanCoGiaVon")
                'Them cac tham so can thiet vao store
                .Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
                .Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
                .Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
                .Add_MyParametersCommand("@MaKho", SqlDbType.NVarChar, strMaKho)
                .Add_MyParametersCommand("@MaHang", SqlDbType.NVarChar, strMaHang)
                .Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)

                dt = .ExecCommand_ReturnTable(.Get_NewCommand)
            End With

            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' Rethrows after the message so the criteria handler's catch can close or flag the
            ' form.
            Throw ex
        End Try
    End Function
#End Region

#Region "format grid"
    Private Sub FormatGrid()

        Try
            SetFormatGrid(g, "S10F_BC_ChiTietHangBanCoGiaVon.g", o, lg)

            'check Visible Column
            For i As Integer = 1 To g.Cols.Count - 1
                ' Columns saved with a width from 0 to 2 are treated as hidden.
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then
                    g.Cols(i).Visible = False
                End If
            Next
            ' Subtotals are built before merging and node labels, because the loop below needs the
            ' node rows they create.
            DoSubtotals()
            g.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.RestrictCols
            For iCol As Integer = g.Cols.Fixed To g.Cols.Count - 1
                g.Cols(iCol).AllowMerging = True
            Next
            For iRow As Integer = g.Rows.Fixed To g.Rows.Count - 1
                If g.Rows(iRow).IsNode Then
                    ' Each group node row shows the group name taken from the TenNHom cell of the
                    ' row just below it.
                    g(iRow, "TenHang") = g(iRow + 1, "TenNHom")
                End If
            Next
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thông Báo")
        End Try
    End Sub
#End Region

    Private Sub DoSubtotals()
        With g
            .Redraw = False
            ' The tree outline sits in column 3, and Clear removes earlier subtotal rows so
            ' repeated searches do not stack them.
            .Tree.Column = 3
            .Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Complete
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Clear)
            ' Sums columns 6–10 and 12 at level 1, grouped on changes in column 1.
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 6, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 7, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 8, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 9, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 10, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 12, "{0}")
            'Thiết lập thuộc tính highlight của các dòng subtolal 
            '   dòng level 0 (tổng cộng) hightlight màu nền, không tô màu chữ.
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal0).BackColor = Color.Moccasin
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal0).ForeColor = Color.Black
            '   dòng level 1 hightlight màu nền, tô màu nâu và font chữ đậm
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal1).BackColor = Color.Moccasin
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal1).ForeColor = Color.Brown
            ' Level-1 subtotal rows use bold brown text on a Moccasin background.
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal1).Font = New Font("Tahoma", 10, FontStyle.Bold)
            .Redraw = True
        End With
    End Sub

    Private Sub DoDLVaoLuoi()
        Try
            Dim mystyle As C1.Win.C1FlexGrid.CellStyle
            With g
                .Redraw = False
                ' Rebinding rebuilds the rows, which drops any total row added by an earlier
                ' search before FormatGrid adds subtotals again.
                .DataSource = dtFind
                FormatGrid()
                .Redraw = True
                'total
                If dtFind.Rows.Count > 0 Then
                    ' The grand-total row is appended after the subtotals, and its sums come from
                    ' dtFind rather than the grid, so subtotal rows are not counted twice.
                    .Rows.Insert(g.Rows.Count)
                    .Item(g.Rows.Count - 1, "SoLuong") = Sum_Col(dtFind, "SoLuong")
                    .Item(g.Rows.Count - 1, "DoanhThu") = Sum_Col(dtFind, "DoanhThu")
                    .Item(g.Rows.Count - 1, "ChietKhau") = Sum_Col(dtFind, "ChietKhau")
                    .Item(g.Rows.Count - 1, "ThueGTGT") = Sum_Col(dtFind, "ThueGTGT")
                    .Item(g.Rows.Count - 1, "TienVon") = Sum_Col(dtFind, "TienVon")
                    .Item(g.Rows.Count - 1, "TongTien") = Sum_Col(dtFind, "TongTien")
                    ' The label is Vietnamese only when lg is "v" in either case; any other
                    ' language gets "TOTAL:".
                    If lg.ToLower = "V".ToLower Then
                        .Item(g.Rows.Count - 1, "MaHang") = "TỔNG CỘNG:"
                    Else
                        .Item(g.Rows.Count - 1, "MaHang") = "TOTAL:"
                    End If

                    'Định dạng lại dòng tổng cộng
                    mystyle = .Styles.Add("st")
                    mystyle.BackColor = Color.Moccasin
                    mystyle.ForeColor = Color.Red
                    mystyle.Font = New Font("Arial", 10, FontStyle.Bold)
                    For iCol As Integer = .Cols.Fixed To .Cols.Count - 1
                        ' Red bold text on Moccasin marks the total row apart from the subtotal
                        ' rows.
                        .SetCellStyle(.Rows.Count - 1, iCol, mystyle)
                    Next
                    .StartEditing(1, 1)
                End If
                If dtFind.Rows.Count > 0 Then .StartEditing(1, 1)
            End With
        Catch ex As Exception
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one DataSet from four named tables: company info, the loaded data, the date range and
    ''' the format settings. It hands them to frmReport with this report's name.
    ''' </summary>
    Private Sub PrintBC()
        Try
            ' Tạo ra tham số
            Dim dtThamSo As New DataTable
            Dim drPs As DataRow
            Dim dsReport As New DataSet
            Dim dtCompany As DataTable
            Dim drTSo As DataRow
            ' lấy dữ liệu công ty
            dtCompany = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"

            'dữ liệu bảng thông tin chi tiết
            Dim dtScreen As DataTable = dtDuLieu.Copy
            dtScreen.TableName = "dtInfo"

            'dữ liệu phần sort và find
            dtThamSo.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dtThamSo.Columns.Add("DenNgay", Type.GetType("System.DateTime"))

            drPs = dtThamSo.NewRow
            drPs("TuNgay") = dTuNgay
            drPs("DenNgay") = dDenNgay

            dtThamSo.Rows.Add(drPs)
            ' The date range travels as a single row in a table named dtFind.
            dtThamSo.TableName = "dtFind"

            Dim dtThamSo1 As New DataTable
            dtThamSo1.Columns.Add("FormatDate")
            dtThamSo1.Columns.Add("FormatNumReport")
            drTSo = dtThamSo1.NewRow
            drTSo("FormatDate") = FormatDate
            drTSo("FormatNumReport") = formatNumReport
            dtThamSo1.Rows.Add(drTSo)
            ' Format settings travel as text columns in a single-row table named ThamSo.
            dtThamSo1.TableName = "ThamSo"
            dsReport.Tables.Add(dtCompany)
            dsReport.Tables.Add(dtScreen)
            dsReport.Tables.Add(dtThamSo)
            dsReport.Tables.Add(dtThamSo1)
            ' Chuyển qua màn hình report
            Dim frm As New POSReport.frmReport(dsReport, "S10F_BC_ChiTietHangBanCoGiaVon", o, lg)
            frm.Show()
        Catch ex As Exception
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
