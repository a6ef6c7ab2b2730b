''' <summary>
''' Shows a per-customer receivables report for a date range. Each constructor opens the criteria
''' dialog modally; its aaEventFinding event either flags a cancel or stores the dates and customer
''' code, loads data through GetList, and binds it to grid g via DoDLVaoLuoi. dtDuLieu keeps the raw
''' result without a totals row and feeds the Excel export (F8) and print (F9). dtFind is a copy
''' with an appended totals row that the grid shows. Double-clicking a customer row opens a detail
''' form for that customer and the same dates.
''' </summary>
Public Class S10F_BC_CongNoPhaiThuChoKH


    ''' <summary>
    ''' Declared WithEvents so the aaEventFinding handler follows whichever instance is assigned
    ''' here, including the one btnF6_Click creates.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_CongNoPhaiThuChoKH
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim dTuNgay, dDenNgay As Date
    Dim strMaKH As String
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set when the criteria dialog is cancelled or loading fails before the form has a handle;
    ''' Load then closes the form.
    ''' </summary>
    Dim fClose As Boolean = False
    Dim dtDuLieu As DataTable

    ''' <summary>
    ''' Saves the grid layout under the key "S10F_BC_CongNoPhaiThuChoKH.g", the same key FormatGrid
    ''' reads back.
    ''' </summary>
    Private Sub S10F_BC_CongNoPhaiThuChoKH_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        sys_Utility.sys_Utility.SaveFormatGrid(Me.g, "S10F_BC_CongNoPhaiThuChoKH" & "." & "g")
    End Sub

    Private Sub S10F_BC_CongNoPhaiThuChoKH_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Rebuilds the security object with connection, user and language before controls and
            ' permissions are applied.
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)

            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            ' fClose was set during the modal dialog in the constructor, so a cancelled or failed
            ' search closes the form as soon as it loads.
            If fClose = True Then
                Me.Close()
            End If
            If dm2 Is Nothing Then
                dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            End If
            ' These formats feed both the Excel export and the report's ThamSo table.
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception 'Nếu có lỗi thì không Load form
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub

    Public Sub New()
        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_CongNoPhaiThuChoKH(o, sec, lg)
        ' ShowDialog blocks the constructor, so the search event and grid binding run before the
        ' form is shown.
        aaEventFinding.ShowDialog()
    End Sub
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        aaEventFinding = New S10F_BELTEVIK_CongNoPhaiThuChoKH(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' The keys fire only for enabled, visible buttons, so a button hidden by permissions
        ' cannot be reached from the keyboard.
        If e.KeyCode = Keys.F6 AndAlso (btnF6.Enabled = True And btnF6.Visible = True) Then btnF6_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F8 AndAlso (btnF8.Enabled = True And btnF8.Visible = True) Then btnF8_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F9 AndAlso (btnF9.Enabled = True And btnF9.Visible = True) Then btnF9_Click(Nothing, Nothing)
    End Sub
    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' Exports dtDuLieu, which has no totals row, so the sheet holds customer rows only.
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()

            ' An empty result returns before any Excel object is created.
            If dtExcel.Rows.Count = 0 Then
                Exit Sub
            End If
            Me.Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath + "\BaoCao\Excels\Data\S10F_BC_CongNoPhaiThuChoKH.xls"
            strTemplate = Application.StartupPath + "\BaoCao\Excels\S10F_BC_CongNoPhaiThuChoKH.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, StartRow:=1)

            Dim i, j As Integer
            j = 0
            i = 7
            ' Inserts Count − 2 rows at index i + 1 so every record has a row; 10 records insert 8
            ' rows, while 1 or 2 records insert none.
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel:=oExcel, wBook:=wBook, wSheets:=wSheets, RowIndex:=i + 1, iRowCopy:=dtExcel.Rows.Count - 2, iRowStart:=1)
            End If
            For j = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets a 1-based sequence number, and the record's fields are written
                ' from column 1.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (j + 1).ToString, i, 0)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(j), i, 1)
                i = i + 1
            Next

            ' The date range is written in "dd/MM/yyyy" form on row 4, independent of the
            ' FormatDate setting.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0) 'Noi dung chung


            If dtCompany.Rows.Count > 0 Then
                ' Company name, address and phone go to rows 0, 1 and 2 when company info exists.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyName"), 0, 0, 0, 1) 'Ten Cong ty
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyAddress"), 1, 0, 1, 1, , , , 2) 'Dia chi
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("Tel"), 2, 0, 2, 1, , , , 2) 'So dien thoai
            End If

            ' Excel is released before the Data folder is cleared; a failed delete is ignored so
            ' the export still completes.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception

            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' On error, Excel objects are released only if the export helper was already created.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        ' bFind 1 means the dialog was cancelled; 0 means a search with the given criteria.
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
                ' A copy keeps the totals row added by DoDLVaoLuoi out of dtDuLieu.
                dtFind = dtDuLieu.Copy
                Call DoDLVaoLuoi()
            Catch ex As Exception
                ' When the form is already shown (search reopened with F6) it closes now; during
                ' the constructor it can only set fClose for Load.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' Exits when KichHoatTieuChiDangMo returns True for the existing criteria form, so no
        ' second one opens.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' The new instance is opened non-modally with mode argument 2; its events still reach
        ' aaEventFinding_aaEventFinding through the WithEvents field.
        aaEventFinding = New S10F_BELTEVIK_CongNoPhaiThuChoKH(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub

    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BC_CongNoPhaiThuChoKH", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            ' Dates are sent as strings from DateForSQL, and the language lets the procedure
            ' localize its output.
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dt As DataTable
            dt = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' Rethrows so the search handler closes the form or sets fClose.
            Throw ex
        End Try
    End Function

    Private Sub FormatGrid()
        Try
            sys_Utility.sys_Utility.SetFormatGrid(g, "S10F_BC_CongNoPhaiThuChoKH" & "." & "g", o, lg)

            Dim i As Integer
            ' After the saved layout is applied, any column with width 0 to 2 is hidden.
            For i = 1 To g.Cols.Count - 1

                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then
                    g.Cols(i).Visible = False
                End If
            Next
            ' The last grid row is the totals row added by DoDLVaoLuoi, so it alone gets the bold
            ' red style.
            If dtFind.Rows.Count > 0 Then
                Dim s As C1.Win.C1FlexGrid.CellStyle = g.Styles.Add("st")
                s.BackColor = Color.Moccasin
                s.ForeColor = Color.Red
                s.Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
                Dim j As Integer
                For j = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, j, s)
                Next
            End If
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thông Báo")
        End Try
    End Sub
    Private Sub DoDLVaoLuoi()
        Try
            Dim r As DataRow
            ' A totals row is added only when data exists; it sums DuDK, PSTang, PSGiam and DuCK
            ' over the customer rows.
            If dtFind.Rows.Count > 0 Then
                r = dtFind.NewRow

                ' The label goes in the MaKH column, in Vietnamese when lg is "v".
                If lg.ToLower = "v".ToLower Then
                    r.Item("MaKH") = "TỔNG CỘNG:"
                Else
                    r.Item("MaKH") = "TOTAL:"
                End If
                r.Item("DuDK") = sys_Utility.sys_Utility.Sum_Col(dtFind, "DuDK")
                r.Item("PSTang") = sys_Utility.sys_Utility.Sum_Col(dtFind, "PSTang")
                r.Item("PSGiam") = sys_Utility.sys_Utility.Sum_Col(dtFind, "PSGiam")
                r.Item("DuCK") = sys_Utility.sys_Utility.Sum_Col(dtFind, "DuCK")
                dtFind.Rows.Add(r)
            End If

            ' Redraw stays off while binding and formatting to avoid repeated repaints.
            g.Redraw = False
            g.DataSource = dtFind

            Call FormatGrid()
            g.Redraw = True
            ' Starts editing at row 1, column 1 so the first data row has focus.
            If dtFind.Rows.Count > 0 Then g.StartEditing(1, 1)
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' Rethrows to the search handler, which decides whether to close the form.
            Throw
        End Try
    End Sub

    Private Sub PrintBC()
        Try
            Dim r As DataRow
            ' This local dtFind hides the field and holds one row with the report's date range.
            Dim dtFind As New DataTable
            Dim ds As New DataSet
            Dim dt As DataTable

            dt = GetCompanyInfo()
            dt.TableName = "dtCompany"

            Dim dtInfo As DataTable
            dtInfo = dtDuLieu.Copy
            dtInfo.TableName = "dtInfo"

            dtFind.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dtFind.Columns.Add("DenNgay", Type.GetType("System.DateTime"))

            r = dtFind.NewRow
            r.Item("TuNgay") = (dTuNgay)
            r.Item("DenNgay") = (dDenNgay)
            dtFind.Rows.Add(r)

            dtFind.TableName = "dtFind"

            Dim dtFormatDate As DataTable
            Dim rFormat As DataRow
            dtFormatDate = New DataTable()
            dtFormatDate.Columns.Add("FormatDate")
            dtFormatDate.Columns.Add("FormatNumReport")
            rFormat = dtFormatDate.NewRow()
            rFormat("FormatDate") = FormatDate
            rFormat("FormatNumReport") = formatNumReport
            dtFormatDate.Rows.Add(rFormat)
            dtFormatDate.TableName = "ThamSo"
            ' The viewer receives four tables, dtCompany, dtInfo, dtFind and ThamSo, together with
            ' the report key.
            ds.Tables.Add(dt)
            ds.Tables.Add(dtInfo)
            ds.Tables.Add(dtFind)
            ds.Tables.Add(dtFormatDate)

            Dim frm As New POSReport.frmReport(ds, "S10F_BC_CongNoPhaiThuChoKH", o, lg)
            frm.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    Private Sub g_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles g.DoubleClick
        Try
            If g Is Nothing Then Exit Sub
            ' Double-clicking the last row is ignored when data exists, because that row is the
            ' totals row.
            If dtFind IsNot Nothing AndAlso dtFind.Rows.Count > 0 AndAlso g.Row = g.Rows.Count - 1 Then Exit Sub
            ' Passes the selected row's MaKH and the current date range to the detail form.
            Dim f As New S10F_BC_CongNoPhaiThuChiTiet(o, sec, lg, strUser, g(g.Row, "MaKH"), dTuNgay, dDenNgay)
            CheckFormIsLoad(f)
        Catch ex As Exception
            MessageBox.Show("Lỗi:" & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class
