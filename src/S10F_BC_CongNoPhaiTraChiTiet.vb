' Shows one partner's detailed payable ledger for a date range in a grid, and can export it to an
' Excel template or print it as a report. Loading can start in three ways: a criteria dialog shown
' modally inside the constructor raises aaEventFinding, the F6 dialog raises the same event later,
' or the parameterised constructor sets Type to 1 so Load fetches the data. GetList fills
' dtDuLieu, and DoDLVaoLuoi binds a copy of it (dtFind) after appending a total row and working
' out the opening and closing balances. Export, print and double-click drill-down all read the
' dates, partner code and balances that this load step leaves behind.
Imports sys_Utility.sys_Utility
Imports sys_ExportExcel.sys_ExportExcel


Public Class S10F_BC_CongNoPhaiTraChiTiet
    Inherits sys_InheritsForm.Template_4


    ''' <summary>
    ''' Criteria dialog. Its event sets the dates and partner code and triggers the reload, or asks
    ''' the form to close.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_CongNoPhaiTraChiTiet


    Dim sec As sg_Sercurity.sg_Sercurity
    ''' <summary>
    ''' Period bounds and partner code. Every query, the export header and the print header read
    ''' these shared fields.
    ''' </summary>
    Private dTuNgay As Date
    Private dDenNgay As Date
    Private strMaKH As String
    ''' <summary>
    ''' Copy of dtDuLieu that is bound to the grid. Only this copy gets the appended total row.
    ''' </summary>
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set when the criteria dialog is cancelled, or when loading failed before the form had a
    ''' handle. Load then closes the form.
    ''' </summary>
    Dim fClose As Boolean = False
    ''' <summary>
    ''' Raw stored-procedure result without the total row. Export and print read this table.
    ''' </summary>
    Private dtDuLieu As DataTable
    ''' <summary>
    ''' 1 means the dates and partner came from the constructor, so Load must fetch data itself.
    ''' Load resets it to 0 after the first load.
    ''' </summary>
    Dim Type As Integer = 0

    Private Sub S10F_BC_CongNoPhaiTraChiTiet_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        ' Saves the layout under the key "FormName.GridName", which is the same key FormatGrid
        ' reads back.
        SaveFormatGrid(g, Me.Name & "." & g.Name)
    End Sub

    Private Sub S10F_BC_CongNoPhaiTraChiTiet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            ' Close is only requested here. Execution continues to the following lines of Load
            ' before the form actually closes.
            If fClose Then
                Me.Close()

            End If
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
            ' Only the parameterised constructor sets Type to 1. For the other constructors the
            ' data has already been loaded by the dialog event during ShowDialog.
            If Me.Type = 1 Then
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()
                Me.Type = 0
            End If

        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' GetList shows its own message and rethrows, so a query failure shows a second
            ' message here before the form closes.
            Me.Close()
        End Try
    End Sub

    Public Sub New()
        ' ----- -- dòng lệnh đ­ợc gọi khi Winform khởi tạo-----
        Call InitializeComponent()

        sec = New sg_Sercurity.sg_Sercurity


        ' Defaults to the "v" language and a fresh connection object when no caller context is
        ' passed.
        lg = "v"
       
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_CongNoPhaiTraChiTiet(o, sec, lg)
        ' Modal, and it runs before the form is shown. aaEventFinding_aaEventFinding therefore
        ' runs while the form has no handle yet.
        aaEventFinding.ShowDialog()
    End Sub
    Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        sec = objSec

        lg = strLang
        o = objData
        strUser = User
        aaEventFinding = New S10F_BELTEVIK_CongNoPhaiTraChiTiet(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub
    ''' <summary>
    ''' Opens directly for a given partner and period without the criteria dialog. Load does the
    ''' fetch because Type is set to 1.
    ''' </summary>
    Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String, ByVal strMaKH_ As String, _
                         ByVal dTuNgay_ As Date, ByVal dDenNgay_ As Date)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        sec = objSec

        lg = strLang
        o = objData
        strUser = User
        strMaKH = strMaKH_
        dTuNgay = dTuNgay_
        dDenNgay = dDenNgay_
        Type = 1
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Shortcut keys act only when the button is both enabled and visible, so they respect what
        ' aaSetPermission allowed.
        If e.KeyCode = Keys.F6 AndAlso (btnF6.Enabled And btnF6.Visible) Then
            btnF6_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.F8 AndAlso (btnF8.Enabled And btnF8.Visible) Then
            btnF8_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.F9 AndAlso (btnF9.Enabled And btnF9.Visible) Then
            btnF9_Click(Nothing, Nothing)
        End If

    End Sub
    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Dim dtKH As DataTable
        Dim i As Integer

        Try
            ' Exports dtDuLieu, so the on-screen total row is not written.
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()

            ' Nothing is exported for an empty result, and no Excel instance is started.
            If dtExcel.Rows.Count = 0 Then Exit Sub

            Me.Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\" & Me.Name & ".xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels" & "\" & Me.Name & ".xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True) '--- Tạo từ n/v sys_ExportExcel

            oExcel = New Excel.ApplicationClass
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)

            Dim ccl As Integer = 0 '---- Dòng đầu ----

            ' Data rows start at sheet row index 10.
            ccl = 10 '--- Tiêu đề cột --

            'Tạo dòng
            If dtExcel.Rows.Count > 2 Then
                ' Inserts Count - 2 extra rows after row 11 so the data fits. For example, 5 data
                ' rows insert 3 rows.
                tmp.InsertRow(oExcel, wBook, wSheets, ccl + 1, dtExcel.Rows.Count - 2, 1)
            End If
            For i = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets a running number starting at 1, and the row's values follow from
                ' column 1.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (i + 1).ToString, ccl, 0)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows.Item(i), ccl, 1)
                ccl = ccl + 1
            Next

            dtKH = GetInfoKhachHang(strMaKH)

            ' Rows(0) throws if the partner code is not found. The outer Catch then releases Excel
            ' and reports the error.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Nhà cung cấp: " & dtKH.Rows(0).Item("TenKH"), 4, 0, , , , , , Excel.XlVAlign.xlVAlignCenter)

            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 5, 0)

            ' Writes the opening balance exactly as it is displayed in txtDauKy.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, Me.txtDauKy.aaText, 7, 7)

            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyName"), 0, 0, 0, 1, , , , )
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyAddress"), 1, 0, 1, 1, , , , , Excel.XlVAlign.xlVAlignCenter)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("Tel"), 2, 0, 2, 1, , , , , Excel.XlVAlign.xlVAlignCenter)
            End If

            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            'xóa toàn bộ file trong thư mục Data
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception

            End Try


            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Releases the Excel objects on failure so no workbook is left open.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        ' bFind 1 marks the dialog as cancelled. bFind 0 means the criteria were accepted and the
        ' data must be reloaded.
        If bFind = 1 Then
            fClose = True
        End If
        If bFind = 0 Then

            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaKH = KhachHang
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()

            Catch ex As Exception
                ' Before the form has a handle (during the constructor's ShowDialog), Close cannot
                ' be used, so fClose defers the close to Load.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub


    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' If KichHoatTieuChiDangMo returns True, no second dialog is created.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' Opened non-modally with mode 2. Its event reloads this form in place.
        aaEventFinding = New S10F_BELTEVIK_CongNoPhaiTraChiTiet(2, o, sec, lg)
        aaEventFinding.Show()

    End Sub

    Private Function GetList() As DataTable
        Try

            o.Add_NewCommand("S10S_BC_CongNoPhaiTraChiTiet", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            ' Dates are passed as NVarChar text produced by DateForSQL, not as SQL dates.
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Return o.ExecCommand_ReturnTable(o.Get_NewCommand)

        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' Rethrows after showing the message, so callers stop and their own Catch blocks run.
            Throw ex
        End Try

    End Function
    Private Function LayTienDK() As Double
        Try
            Dim dt As DataTable
            Dim strSQL As String
            ' Doubling single quotes keeps a partner code that contains an apostrophe from
            ' breaking the SQL literal.
            strSQL = "select dbo.S10F_LayCongNoDK_PhaiTra('" & Replace(strMaKH, "'", "''") & "','" & DateForSQL(dTuNgay) & "')"
            dt = o.ExecQuery_ReturnTable(strSQL)
            ' Returns 0 when the function returns no row.
            Return If(dt.Rows.Count > 0, dt.Rows(0)(0), 0)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Sub FormatGrid()
        Try
            SetFormatGrid(g, Me.Name & "." & g.Name, o, lg)

            ' Starts at column 1 and hides any column whose saved width is between 0 and 2. A
            ' width of 0 therefore hides a column through the saved layout.
            For i As Integer = 1 To g.Cols.Count - 1
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then
                    g.Cols(i).Visible = False
                End If
            Next
            ' The last grid row is the total row appended by DoDLVaoLuoi, so it gets merging and
            ' the highlighted bold style. This is skipped when there is no data.
            If dtFind.Rows.Count > 0 Then
                g.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.RestrictCols
                g.Rows(g.Rows.Count - 1).AllowMerging = True

                Dim st As C1.Win.C1FlexGrid.CellStyle = g.Styles.Add("st")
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
            ' Reads the opening balance first, because the closing balance below is computed from
            ' the text box value.
            txtDauKy.aaText = LayTienDK()
            Dim PSCo As Double = 0
            Dim PSNo As Double = 0
            ' The total row is only added when there is data, so an empty period shows no total
            ' row.
            If dtFind.Rows.Count > 0 Then
                'thêm dòng tổng số 
                Dim rTong As DataRow = dtFind.NewRow
                If lg.ToLower = "v".ToLower Then
                    rTong("SoCT") = "TỔNG CỘNG:"
                Else
                    rTong("SoCT") = "TOTAL:"
                End If
                ' The total row sums the increase and decrease columns, and these sums feed the
                ' closing balance.
                rTong("PSTang") = Sum_Col(dtFind, "PSTang")
                rTong("PSGiam") = Sum_Col(dtFind, "PSGiam")
                PSCo = rTong("PSTang")
                PSNo = rTong("PSGiam")
                dtFind.Rows.Add(rTong)

            End If
            ' Closing = opening + increases - decreases. For example, 1000 + 500 - 200 = 1300.
            ' With no rows the closing balance equals the opening balance.
            txtCuoiKy.aaText = CDec(txtDauKy.aaText) + PSCo - PSNo
            ' Redraw is switched off while binding and formatting so the grid repaints once. The
            ' Catch turns it back on if a step fails.
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True

            If dtFind.Rows.Count > 0 Then
                g.StartEditing(1, 1)
            End If
            Dim dtKH As DataTable = GetInfoKhachHang(strMaKH)
            lblMaKhach.Text = strMaKH
            ' Throws if the partner code is not found, which is reported by the Catch below.
            lblTenKhach.Text = dtKH.Rows(0).Item("TenKH")

        Catch ex As Exception
            g.Redraw = True
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try


    End Sub
    Private Sub PrintBC()
        Try
            Dim drList As DataRow
            Dim dtList As New DataTable
            Dim ds As New DataSet()
            Dim dtCompany As DataTable = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"
            Dim dtInfo As DataTable
            ' Uses dtDuLieu, so the report data has no total row.
            dtInfo = dtDuLieu.Copy()
            dtInfo.TableName = "dtInfo"


            ' A single header row holds the period, the balances read back from the text boxes,
            ' and the partner.
            dtList.Columns.Add("TuNgay", System.Type.GetType("System.DateTime"))
            dtList.Columns.Add("DenNgay", System.Type.GetType("System.DateTime"))
            dtList.Columns.Add("TienDK", System.Type.GetType("System.Double"))
            dtList.Columns.Add("TienCK", System.Type.GetType("System.Double"))
            dtList.Columns.Add("MaKH")
            dtList.Columns.Add("TenKH")
            drList = dtList.NewRow
            drList("TuNgay") = dTuNgay
            drList("DenNgay") = dDenNgay
            drList("TienDK") = CDec(txtDauKy.aaText)
            drList("TienCK") = CDec(txtCuoiKy.aaText)
            drList("MaKH") = strMaKH
            drList("TenKH") = lblTenKhach.Text
            dtList.Rows.Add(drList)

            ' The header table is named "dtFind" even though it is not the grid table. The report
            ' receives each table under the name set here.
            dtList.TableName = "dtFind"


            'tham so

            Dim dtParam As New DataTable
            Dim drParam As DataRow
            dtParam.Columns.Add("FormatDate")
            dtParam.Columns.Add("FormatNumReport")
            drParam = dtParam.NewRow
            drParam("FormatDate") = FormatDate
            drParam("FormatNumReport") = formatNumReport
            dtParam.Rows.Add(drParam)

            ' Passes the system date and number formats read in Load to the report.
            dtParam.TableName = "ThamSo"

            ds.Tables.Add(dtCompany)
            ds.Tables.Add(dtInfo)
            ds.Tables.Add(dtList)
            ds.Tables.Add(dtParam)


            Dim frm As New POSReport.frmReport(ds, "S10F_BC_CongNoPhaiTraChiTiet", o, lg)
            frm.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try

    End Sub

    Private Sub g_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles g.DoubleClick
        Try
            If g Is Nothing Then Exit Sub
            Dim Kh As String
            Kh = "TM"
            ' Opens the source document for the selected row by matching its LoaiCT value
            ' case-insensitively. Each form is opened with the ID1 value of that row.
            If g(g.Row, "LoaiCT").ToString.ToLower = "HDMH".ToLower Then
                Dim frm As New S03_MuaHang.S03F_HoaDonMuaHang(g(g.Row, "ID1"), o, sec, lg, strUser)
                CheckFormIsLoad(frm)
            ElseIf g(g.Row, "LoaiCT").ToString.ToLower = "TraHangNCC".ToLower Then
                Dim frm As New S03_MuaHang.S03F_PhieuTraHangNCC(g(g.Row, "ID1"), o, sec, lg, strUser)
                CheckFormIsLoad(frm)
            ElseIf g(g.Row, "LoaiCT").ToString.ToLower = "CCN".ToLower Then
                ' The payment form needs a mode. HinhThuc "TM" keeps TM, and any other value
                ' becomes NH.
                Kh = o.ExecQuery_Scalar("Select top 1 HinhThuc from S05T_ThuChiTien where ID1 ='" & Replace(Convert.ToString(g(g.Row, "ID1")), "'", "''") & "'")
                If Kh.ToLower = "TM".ToLower Then Kh = "TM" Else Kh = "NH"
                Dim frm As New S05T_ThuChiTien.S05F_PhieuChiTien(g(g.Row, "ID1"), Kh, o, sec, lg, strUser)
                CheckFormIsLoad(frm)
            ElseIf g(g.Row, "LoaiCT").ToString.ToLower = "CKH".ToLower Then
                Kh = o.ExecQuery_Scalar("Select top 1 HinhThuc from S05T_ThuChiTien where ID1 ='" & Replace(Convert.ToString(g(g.Row, "ID1")), "'", "''") & "'")
                If Kh.ToLower = "TM".ToLower Then Kh = "TM" Else Kh = "NH"
                Dim frm As New S05T_ThuChiTien.S05F_PhieuChiTien(g(g.Row, "ID1"), Kh, o, sec, lg, strUser)
                CheckFormIsLoad(frm)
            ElseIf g(g.Row, "LoaiCT").ToString.ToLower = "CTK".ToLower Then
                Kh = o.ExecQuery_Scalar("Select top 1 HinhThuc from S05T_ThuChiTien where ID1 ='" & Replace(Convert.ToString(g(g.Row, "ID1")), "'", "''") & "'")
                If Kh.ToLower = "TM".ToLower Then Kh = "TM" Else Kh = "NH"
                Dim frm As New S05T_ThuChiTien.S05F_PhieuChiTien(g(g.Row, "ID1"), Kh, o, sec, lg, strUser)
                CheckFormIsLoad(frm)
            End If
        Catch ex As Exception
            ' Lookup or form errors are shown as an information message and do not close the
            ' report.
            MessageBox.Show("Lỗi:" & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Information)
           
        End Try
    End Sub
End Class
