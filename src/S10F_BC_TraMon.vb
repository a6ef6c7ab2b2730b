' Shows a report driven by a criteria form: that form raises aaEventFinding with a date range and
' customer, warehouse and item codes, and the handler runs the stored procedure S10S_BC_TraMon and
' binds the result to g with subtotals and a grand-total row. Both constructors open the criteria
' form modally, so the first search, or the cancel flag in fClose, is settled before Load runs.
' The fetched table in dtDuLieu feeds both the Excel export (F8) and the printed report (F9),
' together with the date range and the format parameters that Load reads. F6 reopens the criteria
' form for a new search.
Imports sys_Utility.sys_Utility
Imports S10_BaoCao.mdlBaoCao
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid

Public Class S10F_BC_TraMon
    Private sec As sg_Sercurity.sg_Sercurity
    Private WithEvents aaEventFinding As S10F_BELTEVIK_TraMon
    ''' <summary>
    ''' Search criteria kept from the last aaEventFinding call, reused by GetList, the Excel header
    ''' and the printed report.
    ''' </summary>
    Dim dTuNgay, dDenNgay As Date
    Dim strMaKH, strMaHang, strMaKho As String
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set during construction when the criteria form cancels or the first fetch fails before the
    ''' window exists; Load closes the form when it is True.
    ''' </summary>
    Dim fClose As Boolean = False
    ''' <summary>
    ''' Raw result of the last search; dtFind holds a copy that is bound for display, and export and
    ''' print read this one.
    ''' </summary>
    Dim dtDuLieu As DataTable

    Private Sub S10F_BC_TraMon_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.aaSaveFormatGrids
        ' The key matches the one FormatGrid passes to SetFormatGrid, so saved column layouts are
        ' restored on the next search.
        SaveFormatGrid(g, "S10F_BC_TraMon.g")
    End Sub

    Private Sub S10F_BC_TraMon_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Rebuilds sec from o, strUser and lg, replacing the object given to the constructor,
            ' before controls and permissions are applied.
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            ' The cancel flag is checked here because the modal criteria dialog ran inside the
            ' constructor, before the form could close itself.
            If fClose Then Me.Close()
            ' dm2 is created only if still Nothing, so an existing instance is reused.
            If dm2 Is Nothing Then
                dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            End If
            ' These format values are later passed to sys_ExportExcel and put into the ThamSo
            ' table for printing.
            FormatDate = dm2.GetThamSoHeThong("FormatDate") 'lưu tham số hệ thống 07/01/2010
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
        aaEventFinding = New S10F_BELTEVIK_TraMon(o, sec, lg)
        ' Shown modally, so the criteria form's first aaEventFinding event reaches the handler
        ' before InitializeComponent's form is loaded.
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
        aaEventFinding = New S10F_BELTEVIK_TraMon(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Shortcut keys call the same handlers as the buttons, but only while the button is both
        ' enabled and visible.
        If e.KeyCode = Keys.F6 AndAlso btnF6.Enabled And btnF6.Visible Then Call btnF6_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F8 AndAlso btnF8.Enabled And btnF8.Visible Then Call btnF8_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F9 AndAlso btnF9.Enabled And btnF9.Visible Then Call btnF9_Click(Nothing, Nothing)
    End Sub


    Private Sub btnF8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Dim t As Integer
        Dim i As Integer
        Try

            ' Works on a copy of the last result; an empty result leaves the method before Excel
            ' is started or the cursor changes.
            dtExcel = dtDuLieu.Copy()
            dtCompany = GetCompanyInfo()
            If dtExcel.Rows.Count = 0 Then Exit Sub

            Me.Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_TraMon.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_TraMon.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.Application
            t = 0
            ' CreateTemplate prepares strFile from strTemplate and opens it in oExcel, filling
            ' wBook and wSheets for the writes below.
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)

            t = 7

            ' Rows are inserted only beyond two: for 5 result rows, 3 rows are added starting at
            ' row t + 1 = 8, so later rows are not overwritten.
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, t + 1, dtExcel.Rows.Count - 2, 1)
            End If


            ' Each result row goes to sheet row t, with its 1-based number in column 0 and the
            ' row's fields from column 1 onward.
            For i = 0 To dtExcel.Rows.Count - 1
                tmp.XuatDuLieu(oExcel, wBook, wSheets, CStr(i + 1), t, 0)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), t, 1)
                t += 1
            Next
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " + Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " + Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center)
            ' Company name, address and phone go to rows 0 to 2 only when GetCompanyInfo returns
            ' at least one row.
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, 0, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, 2, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right, , True)
            End If

            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            ' Cleanup errors in the Data folder are ignored so a locked file does not turn a
            ' finished export into an error message.
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try
            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Releases the Excel objects on failure, but only if the exporter was created before
            ' the error.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " + vbCrLf + ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF9.Click
        Call PrintBC()
    End Sub

    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        ' A bFind of 1 marks the form to close; 0 runs the search; any other value changes
        ' nothing.
        If bFind = 1 Then
            fClose = True
        End If
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaKH = KhachHang
                strMaHang = MaHang
                strMaKho = MaKho

                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy()

                DoDLVaoLuoi()

            Catch ex As Exception
                ' Once the window exists it can close itself; during construction it cannot, so
                ' the flag defers the close to Load.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try

        End If

    End Sub

    Private Sub btnF6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' When KichHoatTieuChiDangMo returns True, no new criteria form is created.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        aaEventFinding = New S10F_BELTEVIK_TraMon(2, o, sec, lg)
        ' Shown modeless this time, so the report stays usable and later searches arrive through
        ' the same event handler.
        aaEventFinding.Show()
    End Sub

    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BC_TraMon", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            ' Dates are sent as NVarChar text produced by DateForSQL, not as date parameters.
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@MaKho", SqlDbType.NVarChar, strMaKho)
            o.Add_MyParametersCommand("@MaHang", SqlDbType.NVarChar, strMaHang)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            GetList = dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' Rethrows after the message so the caller's handler can close the form or set fClose.
            Throw ex
        End Try
    End Function

    Private Sub FormatGrid()
        Try
            SetFormatGrid(g, "S10F_BC_TraMon.g", o, lg)
            Dim idx As Integer
            For idx = 1 To g.Cols.Count - 1
                ' Columns with a saved width of 0, 1 or 2 are hidden; negative widths leave the
                ' column visible.
                If g.Cols(idx).Width >= 0 And g.Cols(idx).Width < 3 Then g.Cols(idx).Visible = False
            Next
            DoSubtotals()
            g.AllowMerging = AllowMergingEnum.RestrictCols
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    Private Sub DoSubtotals()
        With g
            .Redraw = False
            .Tree.Column = 1
            .Tree.Style = TreeStyleFlags.Simple
            ' Existing subtotal rows are cleared first, so repeated searches do not stack them;
            ' then columns 8 and 10 are summed per group of column 1.
            .Subtotal(AggregateEnum.Clear)
            .Subtotal(AggregateEnum.Sum, 1, 1, 8, "{0}")
            .Subtotal(AggregateEnum.Sum, 1, 1, 10, "{0}")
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
            Call FormatGrid()
            g.Redraw = True
            ' Appends a row holding the sums of SoLuong and TongTien from dtFind; it is added
            ' after FormatGrid, so the subtotal pass does not include it.
            If dtFind.Rows.Count > 0 Then
                g.Rows.Insert(g.Rows.Count)
                g(g.Rows.Count - 1, "SoLuong") = Sum_Col(dtFind, "SoLuong")
                g(g.Rows.Count - 1, "TongTien") = Sum_Col(dtFind, "TongTien")
                ' The total label is chosen by comparing lg with "V" without regard to case.
                If lg.ToLower = "V".ToLower Then
                    g(g.Rows.Count - 1, "ID2") = "TỔNG CỘNG:"
                Else : g(g.Rows.Count - 1, "ID2") = "TOTAL:"
                End If
                ' The style "st" colours every non-fixed cell of the appended total row.
                Dim c As CellStyle = g.Styles.Add("st")
                c.BackColor = Color.Moccasin
                c.ForeColor = Color.Red
                c.Font = New Font("Arial", 10, FontStyle.Bold)

                For i As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, i, c)
                Next
                g.StartEditing(1, 1)
            End If
            If dtFind.Rows.Count > 0 Then
                g.StartEditing(1, 1)
            End If
        Catch ex As Exception
            g.Redraw = True
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    Private Sub PrintBC()
        Try
            Dim MyTable As New DataTable
            Dim DaTa As DataSet = New DataSet
            Dim dtCompanyInfo As DataTable = GetCompanyInfo()
            dtCompanyInfo.TableName = "dtCompany"
            ' The report gets four named tables: company info, a copy of the result, the date
            ' range and the format parameters; renaming one changes what frmReport receives under
            ' that name.
            Dim dtCTTMP As DataTable = dtDuLieu.Copy()
            dtCTTMP.TableName = "dtInfo"
            ' A single row holds the search dates as DateTime values rather than preformatted
            ' text.
            MyTable.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            MyTable.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            Dim dr As DataRow = MyTable.NewRow
            dr("TuNgay") = dTuNgay
            dr("DenNgay") = dDenNgay
            MyTable.Rows.Add(dr)
            MyTable.TableName = "dtFind"
            Dim dtThamSo As New DataTable

            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")
            Dim dr5 As DataRow = dtThamSo.NewRow
            dr5("FormatDate") = FormatDate
            dr5("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(dr5)
            dtThamSo.TableName = "ThamSo"
            DaTa.Tables.Add(dtCompanyInfo)
            DaTa.Tables.Add(dtCTTMP)
            DaTa.Tables.Add(MyTable)
            DaTa.Tables.Add(dtThamSo)
            Dim rpt As New POSReport.frmReport(DaTa, "S10F_BC_TraMon", o, lg)
            rpt.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

End Class
