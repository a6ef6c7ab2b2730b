''' <summary>
''' Runs a purchase-journal report form. Each constructor opens the criteria dialog modally, and
''' that dialog's aaEventFinding event stores the date range and the customer, voucher and invoice
''' filters, then loads rows through a stored procedure into dtDuLieu. It also copies them into
''' dtFind, appends a totals row and binds the copy to grid g. dtDuLieu keeps only the raw rows and
''' feeds both the Excel export (F8) and the printed report (F9), while F6 reopens the criteria
''' dialog without blocking. fClose carries a close request from the event into Load, and
''' double-clicking a grid row opens the matching purchase or return voucher.
''' </summary>
Public Class S10F_BC_NhatKyMuaHang
    Private WithEvents aaEventFinding As S10F_BELTEVIK_NhatKyMuaHang
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim dTuNgay As Date
    Dim dDenNgay As Date
    Dim strMaKH As String
    Dim strSoPhieu As String
    Dim strSoHoaDon As String
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set by the criteria event while the constructor is still inside ShowDialog, when the form
    ''' cannot close yet, and read in Load to close it then.
    ''' </summary>
    Dim fClose As Boolean = False
    ''' <summary>
    ''' Holds the query result without the totals row, so export and print never show that row
    ''' twice.
    ''' </summary>
    Dim dtDuLieu As DataTable

    Private Sub S10F_BC_NhatKyMuaHang_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        sys_Utility.SaveFormatGrid(g, "S10F_BC_NhatKyMuaHang.g")
    End Sub
#Region "Khai bao form"
    Private Sub S10F_BC_NhatKyMuaHang_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Rebuilt here so the security object carries strUser, which the parameterless
            ' constructor never sets.
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            If fClose Then
                Me.Close()
            End If
            ' Created only when dm2 is still Nothing, and then reused. The three formats it
            ' returns are later used by the Excel export and by the report's ThamSo table.
            If dm2 Is Nothing Then
                dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            End If
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            ' Any failure while loading permissions or system parameters closes the form after its
            ' message.
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close() : Exit Sub
        End Try
    End Sub
#Region "=====>KHAI BAO FORM<====="
    Public Sub New()
        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_NhatKyMuaHang(o, sec, lg)
        ' Blocks until the dialog closes. The dialog's aaEventFinding event is handled during this
        ' call, so data is loaded and bound before Load runs.
        aaEventFinding.ShowDialog()
    End Sub
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        ' As in the other constructor, the grid is filled during this modal call, so Load can
        ' already act on fClose.
        aaEventFinding = New S10F_BELTEVIK_NhatKyMuaHang(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub
#End Region

    ''' <summary>
    ''' Each shortcut runs its button's handler only when that button is enabled and visible, so the
    ''' permissions applied in Load also govern the keys.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Windows.Forms.Keys.F6 Then
            If btnF6.Enabled = True And btnF6.Visible = True Then btnF6_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Windows.Forms.Keys.F8 Then
            If btnF8.Enabled = True And btnF8.Visible = True Then btnF8_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Windows.Forms.Keys.F9 Then
            If btnF9.Enabled = True And btnF9.Visible = True Then btnF9_Click(Nothing, Nothing)
        End If
    End Sub
#End Region

    Private Sub btnF8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' ''Tạo dt Excel
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            ' The check runs on the copy before Excel is started, so an empty report exits without
            ' creating a workbook.
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Cursor = Cursors.WaitCursor
            'Khai bao CoVi
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_NhatKyMuaHang.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_NhatKyMuaHang.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate)
            oExcel = New Excel.ApplicationClass
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)
            Dim i As Integer = 0
            Dim j As Integer = 0

            ' Data starts at sheet row 7. Rows.Count - 2 rows are inserted at row 8, so with 5
            ' records 3 rows are inserted and rows 7 through 11 are written; with 2 or fewer
            ' records nothing is inserted.
            i = 7
            If dtExcel.Rows.Count > 2 Then tmp.InsertRow(oExcel, wBook, wSheets, i + 1, dtExcel.Rows.Count - 2, 1)
            For j = 0 To dtExcel.Rows.Count - 1
                ' Column 0 receives a running number starting at 1, and the record's fields are
                ' written from column 1 onward.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (j + 1).ToString, i, 0, , , , , 10, vbLeftJustify, 0, , 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(j), i, 1, , , , , 10, vbLeftJustify, 0, , 1)
                i = i + 1
            Next

            ' Row 4 carries the date range, and rows 0 to 2 receive company name, address and
            ' phone when company data exists.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , , , 10, vbCenter, 0, , 1)
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, 0, 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, 2, 1)
            End If
            ' The workbook objects are released before the data folder is cleared.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            ' A failed cleanup of the data folder is ignored, so it does not turn a finished
            ' export into an error message.
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch oEx As Exception
            End Try
            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            ' Releases Excel objects on failure, but only if an exporter has been created.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    ''' <summary>
    ''' A bFind of 1 only requests closing, 0 reloads with the new criteria, and any other value
    ''' does nothing.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal SoPhieu As String, ByVal SoHoaDon As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        If bFind = 1 Then
            fClose = True
        End If
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaKH = KhachHang
                strSoPhieu = SoPhieu
                strSoHoaDon = SoHoaDon
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()
            Catch ex As Exception
                ' While the constructor is running there is no window handle, so the flag defers
                ' closing to Load. Once the form is live, as after F6, it closes directly. GetList
                ' has already shown its message before rethrowing.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' When KichHoatTieuChiDangMo returns True, no second dialog is created.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' Reassigning the WithEvents field moves the event handler onto the new dialog, whose
        ' results then refresh this open form.
        aaEventFinding = New S10F_BELTEVIK_NhatKyMuaHang(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub
#Region "Add dl vao Luoi"
    Private Function GetList() As DataTable
        Try
            ' Both dates go to the procedure as NVarChar text built by DateForSQL. The filter
            ' strings are passed exactly as they were stored from the criteria event.
            o.Add_NewCommand("S10S_BC_NhatKyMuaHang", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, sys_Utility.DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, sys_Utility.DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@SoPhieu", SqlDbType.NVarChar, strSoPhieu)
            o.Add_MyParametersCommand("@SoHoaDon", SqlDbType.NVarChar, strSoHoaDon)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim Data As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return Data
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' Rethrowing lets the criteria event handler close the form after this message.
            Throw ex : Exit Function
        End Try
    End Function

    Private Sub FormatGrid()
        Try
            sys_Utility.SetFormatGrid(g, "S10F_BC_NhatKyMuaHang.g", o, lg)
            ' Starting at 1 leaves column 0 alone, and any column saved with a width of 0 to 2 is
            ' hidden.
            For i As Integer = 1 To g.Cols.Count - 1
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then g.Cols(i).Visible = False
            Next
            ' When dtFind has rows, the last grid row is the totals row added by DoDLVaoLuoi, and
            ' it is the only row given this style.
            If dtFind.Rows.Count > 0 Then
                Dim style As C1.Win.C1FlexGrid.CellStyle = g.Styles.Add("st")
                style.BackColor = Color.Moccasin
                style.ForeColor = Color.Red
                style.Font = New Font("Arial", 10, FontStyle.Bold)
                For i As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, i, style)
                Next
            End If
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, , "Thong Bao")
        End Try
    End Sub

    Private Sub DoDLVaoLuoi()
        Try
            If dtFind.Rows.Count > 0 Then
                ' The four money columns are summed before the new row is added, so the totals
                ' never include themselves. The label goes into SoPhieuNhap: Vietnamese when lg is
                ' "v" in any case, English otherwise.
                Dim r As DataRow = dtFind.NewRow
                If lg.ToLower = "v".ToLower Then
                    r("SoPhieuNhap") = "TỔNG CỘNG:"
                Else
                    r("SoPhieuNhap") = "TOTAL:"
                End If
                r("TienHang") = sys_Utility.Sum_Col(dtFind, "TienHang")
                r("Thue") = sys_Utility.Sum_Col(dtFind, "Thue")
                r("ChiPhi") = sys_Utility.Sum_Col(dtFind, "ChiPhi")
                r("TongTien") = sys_Utility.Sum_Col(dtFind, "TongTien")
                dtFind.Rows.Add(r)
            End If
            ' Redraw stays off while binding and formatting so the grid paints once. The catch
            ' block turns it back on if either step fails.
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            ' Opens editing at row 1, column 1, which places the cursor on the first data row.
            If dtFind.Rows.Count > 0 Then g.StartEditing(1, 1, ControlChars.NullChar)
        Catch ex As Exception
            g.Redraw = True
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
#End Region

#Region "In bao cao"
    Private Sub PrintBC()
        Try
            Dim oRow As DataRow
            Dim ds As New DataSet
            'Add thong tin cong ty
            Dim dtCompany As DataTable = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"
            ' The report looks up its tables by name (dtCompany, dtInfo, dtFind, ThamSo). This
            ' local dtFind hides the field and holds just the date range.
            Dim dt As DataTable = dtDuLieu.Copy
            dt.TableName = "dtInfo"
            'Add thông tin find
            Dim dtFind As New DataTable
            dtFind.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dtFind.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            oRow = dtFind.NewRow
            oRow("TuNgay") = dTuNgay
            oRow("DenNgay") = dDenNgay
            dtFind.Rows.Add(oRow)
            dtFind.TableName = "dtFind"

            'Add table tham so
            Dim dtParameter As New DataTable
            dtParameter.Columns.Add("FormatDate")
            dtParameter.Columns.Add("FormatNumReport")
            oRow = dtParameter.NewRow
            oRow("FormatDate") = FormatDate
            oRow("FormatNumReport") = formatNumReport
            dtParameter.Rows.Add(oRow)
            dtParameter.TableName = "ThamSo"

            'add vào dataset hàm print
            ds.Tables.Add(dtCompany)
            ds.Tables.Add(dt)
            ds.Tables.Add(dtFind)
            ds.Tables.Add(dtParameter)

            Dim frm As New POSReport.frmReport(ds, "S10F_BC_NhatKyMuaHang", o, lg)
            frm.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, , "Thong Bao")
        End Try
    End Sub
#End Region
    
    Private Sub g_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles g.DoubleClick
        Try
            If g Is Nothing Then Exit Sub
            ' LoaiCT is compared without regard to case to choose the voucher form, and ID1 is
            ' passed as its key. Other types are ignored, and any error is swallowed silently.
            If g(g.Row, "LoaiCT").ToString.ToLower = "HDMH".ToLower Then
                Dim frm As New S03_MuaHang.S03F_HoaDonMuaHang(g(g.Row, "ID1"), o, sec, lg, strUser)
                CheckFormIsLoad(frm) : Exit Sub
            End If
            If g(g.Row, "LoaiCT").ToString.ToLower = "TraHangNCC".ToLower Then
                Dim frm As New S03_MuaHang.S03F_PhieuTraHangNCC(g(g.Row, "ID1"), o, sec, lg, strUser)
                CheckFormIsLoad(frm) : Exit Sub
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
