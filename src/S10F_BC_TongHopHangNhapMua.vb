' Builds a summary report of rows returned by a stored procedure, filtered by a date range and
' three code strings. Each constructor opens the criteria dialog modally, and that dialog's event
' stores the filters, loads the data, appends a totals row and binds it to the grid. F6 reopens
' the dialog modelessly to search again, F8 writes the fetched rows into an Excel template, and F9
' packs them into a DataSet for a report window. The event fires before Load, so a cancel or a
' failed load only sets fClose, and Load acts on it.
Imports sys_Utility.sys_Utility

Public Class S10F_BC_TongHopHangNhapMua
    Inherits sys_InheritsForm.Template_4

    Private WithEvents aaEventFinding As S10F_BELTEVIK_TongHopHangNhapMua
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim dTuNgay As Date
    Dim dDenNgay As Date
    Dim strMaKH As String
    Dim strMaHang As String
    Dim strMaKho As String
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set by the criteria event when the dialog is cancelled, or when loading fails before the
    ''' window handle exists; Load reads it to close the form.
    ''' </summary>
    Dim fClose As Boolean = False
    Private Sub S10F_BC_TongHopHangNhapMua_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        SaveFormatGrid(g, "S10F_BC_TongHopHangNhapMua.g")
    End Sub
    Private Sub S10F_BC_TongHopHangNhapMua_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'xử lý quyền truy xuất form
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            ' This check comes after the permission setup because the constructor's modal dialog
            ' has already run, and may have asked for the form to close.
            If fClose Then Me.Close()
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            ' These system parameters are read once here and used later by the Excel export and
            ' the printed report.
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            ' Any setup failure closes the form after its message.
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Holds the raw query result without the totals row; export and print use it, while dtFind is
    ''' a copy with the totals row added for the grid.
    ''' </summary>
    Private dtDuLieu As DataTable
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        sec = New sg_Sercurity.sg_Sercurity()
        lg = "v"
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_TongHopHangNhapMua(o, sec, lg)
        ' ShowDialog blocks until the criteria dialog closes, and its event runs during that time,
        ' so the grid is already filled when the constructor returns.
        aaEventFinding.ShowDialog()
    End Sub
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        aaEventFinding = New S10F_BELTEVIK_TongHopHangNhapMua(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Each key runs its button only when that button is enabled and visible, so a button
        ' hidden by permissions cannot be triggered from the keyboard.
        If e.KeyCode = Keys.F6 And btnF6.Enabled And btnF6.Visible Then btnF6_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F8 And btnF8.Enabled And btnF8.Visible Then btnF8_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F9 And btnF9.Enabled And btnF9.Visible Then btnF9_Click(Nothing, Nothing)
    End Sub
    'Export Excel
    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            ' An empty result exits before Excel is started, so no workbook is created.
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_TongHopHangNhapMua.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_TongHopHangNhapMua.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, _
                               1)

            Dim i As Integer = 0

            'Dùng duyệt loop
            Dim ir As Integer = 0
            ' Data rows start at sheet row index 7, and rows 0 to 4 hold the header values written
            ' below.
            i = 7
            'dòng trắng trong file mẫu, xủ lý thêm các dòng còn thiếu vào
            If dtExcel.Rows.Count > 2 Then
                ' The template has two blank data rows, so only the extra rows are inserted; for
                ' example, 5 result rows insert 3 rows at index 8.
                tmp.InsertRow(oExcel, wBook, wSheets, i + 1, dtExcel.Rows.Count - 2, 1)
            End If

            For ir = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets a 1-based sequence number, and the whole DataRow is written from
                ' column 1 onward.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, _
                              (ir + 1).ToString, i, 0)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, _
                              dtExcel.Rows(ir), i, 1)
                i += 1
            Next

            ' The date range goes to row 4, and the company name, address and phone go to rows 0,
            ' 1 and 2 when company info exists.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, _
               "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0)
            If dtCompany.Rows.Count > 0 Then

                tmp.XuatDuLieu(oExcel, wBook, wSheets, _
                             dtCompany.Rows(0)("CompanyName"), 0, 0)

                tmp.XuatDuLieu(oExcel, wBook, wSheets, _
                              dtCompany.Rows(0)("CompanyAddress"), 1, 0)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, _
                              dtCompany.Rows(0)("Tel"), 2, 0)


            End If
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)

            Try
                ' Clearing the Data folder is best effort, so a locked leftover file does not turn
                ' a finished export into an error.
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception

            End Try

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Releases the Excel objects on failure, but only if the exporter object exists.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click

        Me.PrintBC()
    End Sub
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding

        ' Only 0 runs a search, and 1 marks the form for closing. Any other value changes nothing.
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
                ' The totals row is added to this copy, which keeps dtDuLieu free of it.
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()
            Catch
                ' Without a handle, the form is still inside its constructor and cannot close yet,
                ' so the flag defers the close to Load. GetList has already shown its message.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' When the helper returns True for the current dialog, no second dialog is opened.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' This overload is shown modelessly. Assigning the WithEvents field moves the handler to
        ' the new instance, so each search from it reloads the grid.
        aaEventFinding = New S10F_BELTEVIK_TongHopHangNhapMua(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub
    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BC_TongHopHangNhapMua", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            ' Both dates are sent as NVarChar text produced by DateForSQL, not as date parameters.
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@MaKho", SqlDbType.NVarChar, strMaKho)
            o.Add_MyParametersCommand("@MaHang", SqlDbType.NVarChar, strMaHang)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)

            Dim dtTemp As DataTable
            dtTemp = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return dtTemp
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' The exception is rethrown so the criteria handler's catch can close the form.
            Throw ex
        End Try
    End Function
    Private Sub FormatGrid()

        '---Dinh dang luoi
        Try
            SetFormatGrid(g, "S10F_BC_TongHopHangNhapMua.g", o, lg)

            For i As Integer = 1 To g.Cols.Count - 1
                ' Columns 1 and up with a width of 0 to 2 are hidden, which lets the saved layout
                ' hide columns by shrinking them.
                If (g.Cols(i).Width >= 0) And (g.Cols(i).Width < 3) Then
                    g.Cols(i).Visible = False
                End If
            Next

            'Kiểm tra có dữ liệu không, nếu có thì tạo 1 dòng tổng cộng
            If dtFind.Rows.Count > 0 Then
                Dim csTongCong As C1.Win.C1FlexGrid.CellStyle
                csTongCong = g.Styles.Add("st")

                csTongCong.BackColor = Color.Moccasin
                csTongCong.ForeColor = Color.Red
                csTongCong.Font = New Font("Arial", 10, FontStyle.Bold)
                For i As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, i, csTongCong)
                Next


            End If

        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try

    End Sub
    Private Sub DoDLVaoLuoi()
        Try
            'Make layout
            If dtFind.Rows.Count > 0 Then
                Dim newRow As DataRow
                newRow = dtFind.NewRow()
                ' The comparison ignores case, and only "v" gets the Vietnamese label.
                If lg.ToLower = "v".ToLower Then
                    newRow.Item("MaHang") = "TỔNG CỘNG:"
                Else
                    newRow.Item("MaHang") = "TOTAL:"
                End If

                ' The sums are taken before the new row is added, so the totals do not count
                ' themselves; for example, quantities 2 and 3 give 5.
                newRow.Item("SoLuong") = Sum_Col(dtFind, "SoLuong")
                newRow.Item("ThanhTien") = Sum_Col(dtFind, "ThanhTien")
                newRow.Item("ChiPhi") = Sum_Col(dtFind, "ChiPhi")
                newRow.Item("TongTien") = Sum_Col(dtFind, "TongTien")

                dtFind.Rows.Add(newRow)
            End If

            ' Redraw stays off while binding and formatting so the grid repaints once. The catch
            ' turns it back on.
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True

            ' Editing starts at row 1, column 1, the first data cell below the fixed header row
            ' and column.
            If dtFind.Rows.Count > 0 Then g.StartEditing(1, 1)
        Catch ex As Exception
            g.Redraw = True
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    Private Sub PrintBC()
        Try
            Dim rTuNgay As DataRow
            Dim rThamSo As DataRow

            Dim dt As New DataTable
            Dim ds As New DataSet
            Dim dtCompany As DataTable
            dtCompany = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"
            Dim dtInfo As DataTable
            ' The report receives the rows without the grid's totals row.
            dtInfo = dtDuLieu.Copy
            dtInfo.TableName = "dtInfo"
            'Ngày tìm kiếm
            dt.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dt.Columns.Add("DenNgay", Type.GetType("System.DateTime"))

            rTuNgay = dt.NewRow()
            rTuNgay.Item("TuNgay") = dTuNgay
            rTuNgay.Item("DenNgay") = dDenNgay
            dt.Rows.Add(rTuNgay)
            dt.TableName = "dtFind"

            'Tham số
            Dim dtThamSo As New DataTable
            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")

            rThamSo = dtThamSo.NewRow
            rThamSo.Item("FormatDate") = FormatDate
            rThamSo.Item("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(rThamSo)

            dtThamSo.TableName = "ThamSo"
            ' Add table to the DataSet.
            ds.Tables.Add(dtCompany)
            ds.Tables.Add(dtInfo)
            ds.Tables.Add(dt)
            ds.Tables.Add(dtThamSo)
            ' The DataSet holds four named tables: company info, the data rows, the date range and
            ' the format parameters.
            Dim newfrm As New POSReport.frmReport(ds, "S10F_BC_TongHopHangNhapMua", o, lg)

            newfrm.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

End Class
