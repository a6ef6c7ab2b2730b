' Builds a sales-order fulfilment report. Each constructor opens a criteria dialog modally. The
' dialog's event passes a date range, customer, order number, item code and a flag back to this
' form, which queries a stored procedure and shows the rows in a grid with subtotals and a
' grand-total row. The last query result is kept in dtDuLieu and shared by the grid, the Excel
' export (F8) and the printed report (F9), so a search must succeed before those run. F6 reopens
' the criteria dialog without blocking the form, and its results arrive through the same handler.
Imports S00_DanhMuc.S00C_DanhMuc
Imports sys_Utility.sys_Utility
Imports Excel = Microsoft.Office.Interop.Excel
Imports C1.Win.C1FlexGrid
Imports S10_BaoCao.mdlBaoCao
Partial Public Class S10F_BC_TinhHinhTH_DonHangBan
    ''' <summary>
    ''' Declared WithEvents so aaEventFinding_aaEventFinding receives the search event; btnF6_Click
    ''' swaps in a new dialog instance, and the handler follows the new one.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_TinhHinhTH_DonHangBan
    Private sec As sg_Sercurity.sg_Sercurity
    Dim dTuNgay, dDenNgay As Date
    Dim strMaKH As String
    Dim strSoPhieu As String
    Dim strMaHang As String
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set by the search handler while the dialog runs inside the constructor, when the form has no
    ''' handle yet and cannot close itself; Load reads it and closes the form.
    ''' </summary>
    Dim fClose As Boolean = False
    ''' <summary>
    ''' Only GetList assigns this. If no search has succeeded it is Nothing, and the Copy calls in
    ''' export and print throw into their catch blocks.
    ''' </summary>
    Dim dtDuLieu As DataTable

    Private Sub S10F_BC_TinhHinhTH_DonHangBan_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.aaSaveFormatGrids
        ' Saves the layout under the same key that FormatGrid loads, so column widths, including
        ' the hidden narrow ones, carry over between sessions.
        SaveFormatGrid(g, "S10F_BC_TinhHinhTH_DonHangBan.g")
    End Sub

    ''' <summary>
    ''' Security is applied to the controls before the fClose check. The format parameters are
    ''' loaded from system settings for the later export and print.
    ''' </summary>
    Private Sub S10F_BC_TinhHinhTH_DonHangBan_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            ' Closes here because the criteria dialog was cancelled, or the search failed, before
            ' the form existed.
            If fClose Then
                Me.Close()
            End If
            If dm2 Is Nothing Then
                dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            End If
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The dialog is shown modally inside the constructor, so the first search has already run or
    ''' been cancelled before Load fires. Language defaults to "v" and a new connection object is
    ''' created.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        sec = New sg_Sercurity.sg_Sercurity()
        lg = "v"
        o = New sys_ConData.sys_ConData()
        aaEventFinding = New S10F_BELTEVIK_TinhHinhTH_DonHangBan(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub
    ''' <summary>
    ''' Same flow as the default constructor, but it uses the caller's connection, security object,
    ''' language and user name.
    ''' </summary>
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        aaEventFinding = New S10F_BELTEVIK_TinhHinhTH_DonHangBan(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    ''' <summary>
    ''' A function key runs its button's handler only when the button is both enabled and visible,
    ''' so buttons hidden or disabled by permissions cannot be reached from the keyboard either.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F6 Then
            If btnF6.Enabled And btnF6.Visible Then
                btnF6_Click(Nothing, Nothing)
            End If
        End If
        If e.KeyCode = Keys.F8 Then
            If btnF8.Enabled And btnF8.Visible Then
                btnF8_Click(Nothing, Nothing)
            End If
        End If
        If e.KeyCode = Keys.F9 Then
            If btnF9.Enabled And btnF9.Visible Then
                btnF9_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub btnF8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            If dtExcel.Rows.Count = 0 Then
                Exit Sub
            End If

            Me.Cursor = Cursors.WaitCursor
            Dim i, R, C As Integer
            ' The workbook is copied from a template named after the form into the Data subfolder,
            ' then filled.
            strFile = Application.StartupPath + "\BaoCao\Excels\Data\" + Me.Name + ".xls"
            strTemplate = Application.StartupPath + "\BaoCao\Excels\" + Me.Name + ".xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)
            i = 0
            C = 0

            R = 7
            ' The detail rows start at row 7. For 5 data rows, 3 rows are inserted below row 8;
            ' with 2 or fewer rows nothing is inserted.
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, R + 1, dtExcel.Rows.Count - 2, 1)
            End If
            For i = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets a 1-based sequence number, and the row's fields are written from
                ' column 1 onward.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, i + 1, R, 0)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), R, 1)
                R = R + 1
            Next
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") + " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , , , , 3)
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)!CompanyName, 0, 0, 0, 1, , , , 1, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)!CompanyAddress, 1, 0, 1, 1, , , , 2, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)!Tel, 2, 0, 2, 1, , , , 2, , True)
            End If
            ' Releases the Excel objects. Afterwards every file in the Data folder is deleted, and
            ' any delete failure is swallowed so the export still ends normally.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath + "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Releases Excel only if the helper was created; an error before that point, such as a
            ' missing dtDuLieu, just shows the message.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & ControlChars.NewLine & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    ''' <summary>
    ''' bFind 1 marks the form for closing, and bFind 0 runs a search; any other value does nothing.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal SoPhieu As String, ByVal MaHang As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        If bFind = 1 Then fClose = True
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaKH = KhachHang
                strSoPhieu = SoPhieu
                strMaHang = MaHang
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()
            Catch ex As Exception
                ' After the form is shown, a failed search closes it directly. During construction
                ' there is no handle yet, so fClose is set for Load to act on.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' If KichHoatTieuChiDangMo returns True, no second dialog is created.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' Shown modeless with mode 2, so the grid stays usable while new criteria are entered.
        aaEventFinding = New S10F_BELTEVIK_TinhHinhTH_DonHangBan(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub

    ''' <summary>
    ''' Both dates are sent as NVarChar strings through DateForSQL. On failure the message is shown
    ''' and the exception rethrown, so the search handler closes or flags the form.
    ''' </summary>
    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BC_TinhHinhTH_DonHangBan", 1)
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@MaDDH", SqlDbType.NVarChar, strSoPhieu)
            o.Add_MyParametersCommand("@MaHang", SqlDbType.NVarChar, strMaHang)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)

            Dim dt As DataTable
            dt = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." + ControlChars.NewLine + ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' After the saved layout is applied, columns whose width is 0 to 2 are hidden. Negative widths
    ''' are left visible.
    ''' </summary>
    Private Sub FormatGrid()
        Try
            SetFormatGrid(g, "S10F_BC_TinhHinhTH_DonHangBan.g", o, lg)

            '---ẩn các cột có width bé---------------------------
            Dim i As Integer
            For i = 1 To g.Cols.Count - 1
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then
                    g.Cols(i).Visible = False
                End If
            Next
            DoSubtotals()
            g.AllowMerging = AllowMergingEnum.RestrictCols
            For c As Integer = g.Cols.Fixed To g.Cols.Count - 1
                g.Cols(c).AllowMerging = True
            Next
            ' For each subtotal node row, TenDDH and NgayGiao from the detail row just below are
            ' copied into the node's TenHang and NgayGiao, so each group header shows its order
            ' name and delivery date.
            For r As Integer = g.Rows.Fixed To g.Rows.Count - 1
                If g.Rows(r).IsNode Then
                    g(r, "TenHang") = g(r + 1, "TenDDH")
                    g(r, "NgayGiao") = g(r + 1, "NgayGiao")
                End If
            Next
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." + ControlChars.NewLine + ex.Message, , "Thong Bao")
        End Try
    End Sub
    ''' <summary>
    ''' Groups on column 1, with the tree drawn in column 3, and sums columns 6 to 9. Clearing first
    ''' keeps repeated searches from stacking subtotal rows.
    ''' </summary>
    Private Sub DoSubtotals()
        With g
            .Redraw = False
            .Tree.Column = 3
            .Tree.Style = TreeStyleFlags.Complete
            .Subtotal(AggregateEnum.Clear)
            .Subtotal(AggregateEnum.Sum, 1, 1, 6, "{0}")
            .Subtotal(AggregateEnum.Sum, 1, 1, 7, "{0}")
            .Subtotal(AggregateEnum.Sum, 1, 1, 8, "{0}")
            .Subtotal(AggregateEnum.Sum, 1, 1, 9, "{0}")
            .Styles(CellStyleEnum.Subtotal0).BackColor = Color.Moccasin
            .Styles(CellStyleEnum.Subtotal0).ForeColor = Color.Black
            .Styles(CellStyleEnum.Subtotal1).BackColor = Color.Moccasin
            .Styles(CellStyleEnum.Subtotal1).ForeColor = Color.Brown
            .Styles(CellStyleEnum.Subtotal1).Font = New Font("Tahoma", 10, FontStyle.Bold)
            .Redraw = True
        End With
    End Sub

    Private Sub DoDLVaoLuoi()
        Try
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True

            ' The grand total is summed from dtFind, not from the grid, so subtotal rows are not
            ' counted twice. It is appended after the subtotals as the last row.
            If dtFind.Rows.Count > 0 Then
                g.Rows.Insert(g.Rows.Count)
                g(g.Rows.Count - 1, "SLDat") = Sum_Col(dtFind, "SLDat")
                g(g.Rows.Count - 1, "TienDat") = Sum_Col(dtFind, "TienDat")
                g(g.Rows.Count - 1, "SLThucHien") = Sum_Col(dtFind, "SLThucHien")
                g(g.Rows.Count - 1, "TienThucHien") = Sum_Col(dtFind, "TienThucHien")
                If lg.ToLower = "V".ToLower Then
                    g(g.Rows.Count - 1, "MaHang") = "TỔNG CỘNG:"
                Else
                    g(g.Rows.Count - 1, "MaHang") = "TOTAL:"
                End If
                ' Every data column of the total row gets this style, overriding the subtotal
                ' styles.
                Dim css As CellStyle = g.Styles.Add("st")
                css.BackColor = Color.Moccasin
                css.ForeColor = Color.Red
                css.Font = New Font("Arial", 10, FontStyle.Bold)
                For c As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, c, css)
                Next

                g.StartEditing(1, 1)
            End If
        Catch ex As Exception
            g.Redraw = True
            MsgBox("Lỗi:" & ex.Message, , "Thong Bao")
        End Try
    End Sub

    ''' <summary>
    ''' Packs four tables into one DataSet: company info, report rows, the date range and the format
    ''' parameters. The names dtCompany, dtInfo, dtFind and ThamSo are the names the report viewer
    ''' receives for the "S10F_BC_TinhHinhTH_DonHangBan" report.
    ''' </summary>
    Private Sub PrintBC()
        Try
            Dim MyRow, MyRow2 As DataRow
            Dim MyTable As New DataTable
            Dim MyDateSet As New DataSet
            Dim MyThamSo As DataTable
            Dim dtcpy As DataTable

            dtcpy = GetCompanyInfo()
            dtcpy.TableName = "dtCompany"

            Dim dt As DataTable = dtDuLieu.Copy
            dt.TableName = "dtInfo"

            ' A single row holds the search dates as real DateTime values for the report header.
            MyTable.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            MyTable.Columns.Add("DenNgay", Type.GetType("System.DateTime"))

            MyRow = MyTable.NewRow
            MyRow("TuNgay") = dTuNgay
            MyRow("DenNgay") = dDenNgay

            MyTable.Rows.Add(MyRow)

            MyTable.TableName = "dtFind"

            MyThamSo = New DataTable
            MyThamSo.Columns.Add("FormatDate")
            MyThamSo.Columns.Add("FormatNumReport")
            MyRow2 = MyThamSo.NewRow
            MyRow2("FormatDate") = FormatDate
            MyRow2("FormatNumReport") = formatNumReport
            MyThamSo.Rows.Add(MyRow2)
            MyThamSo.TableName = "ThamSo"


            MyDateSet.Tables.Add(dtcpy)
            MyDateSet.Tables.Add(dt)
            MyDateSet.Tables.Add(MyTable)
            MyDateSet.Tables.Add(MyThamSo)

            Dim myPOSReport As New POSReport.frmReport(MyDateSet, "S10F_BC_TinhHinhTH_DonHangBan", o, lg)
            myPOSReport.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, , "Thong Bao")
        End Try
    End Sub


End Class
