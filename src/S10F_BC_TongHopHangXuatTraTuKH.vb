' Builds a report form: a criteria dialog supplies a date range plus customer, warehouse and item
' filters, a stored procedure returns the rows, and the form shows them in a grouped grid with
' subtotals and a grand total. The constructors open the criteria dialog modally, and its
' aaEventFinding event drives loading: bFind 0 stores the criteria, fills dtDuLieu and binds a
' copy to the grid, while bFind 1 sets fClose so Load closes the form. F6 reopens the dialog
' modeless, F8 writes dtDuLieu into an Excel template, and F9 packs it with company info, the
' dates and format settings into a DataSet for the report viewer. The criteria fields and dtDuLieu
' are shared state, so F8 and F9 only make sense after a successful search.
Imports C1.Win.C1FlexGrid
Imports System.Data.SqlClient
Imports System.Windows.Forms.SendKeys
Imports sys_Utility.sys_Utility
Imports sys_Utility.sys_NumberToText
Imports sys_ExportExcel.sys_ExportExcel

Public Class S10F_BC_TongHopHangXuatTraTuKH
    Inherits sys_InheritsForm.Template_4

#Region "Khai Báo Biến Đối Tượng"
    ''' <summary>
    ''' Load replaces this instance with one built from o, strUser and lg before applying controls
    ''' and permissions.
    ''' </summary>
    Dim sec As sg_Sercurity.sg_Sercurity
    ''' <summary>
    ''' Declared WithEvents so that every dialog assigned here, including the one created in
    ''' btnF6_Click, raises its event into aaEventFinding_aaEventFinding.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_TongHopHangXuatTraTuKH

    ''' <summary>
    ''' Set when the dialog is cancelled or loading fails before the form has a window handle; Load
    ''' reads it and closes the form.
    ''' </summary>
    Dim fClose As Boolean = False
    ''' <summary>
    ''' The last accepted criteria; GetList sends them, and the export and print routines reuse the
    ''' dates.
    ''' </summary>
    Dim dTuNgay, dDenNgay As Date
    Dim strMaKH, strMaHang, strMaKho As String
    ''' <summary>
    ''' dtDuLieu is the raw query result used by export and print; dtFind is a copy bound to the
    ''' grid, so grid work leaves the source untouched.
    ''' </summary>
    Dim dtFind, dtDuLieu As DataTable
#End Region

#Region "Form Events"
    ''' <summary>
    ''' Saves the grid layout under the same key that SetFormatGrid reads in FormatGrid.
    ''' </summary>
    Private Sub S10F_BC_TongHopHangXuatTraTuKH_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        SaveFormatGrid(g, "S10F_BC_TongHopHangXuatTraTuKH.g")
    End Sub
    Private Sub S10F_BC_TongHopHangXuatTraTuKH_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)

            ' The criteria dialog has already run inside the constructor, so fClose already
            ' reflects a cancel or a failed load.
            If fClose = True Then
                Me.Close()
            End If

            ' dm2 is created only when no earlier instance exists.
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)

            '-- Lay su dung dinh dang cho cac so lieu
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            ' These system parameters feed the Excel export and the report's ThamSo table.
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Call Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        sec = New sg_Sercurity.sg_Sercurity
        ' With no arguments, the form builds its own connection object, a default security object
        ' and language "v".
        lg = "v"
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_TongHopHangXuatTraTuKH(o, sec, lg)
        ' ShowDialog blocks here, so the first search runs before the form is shown and before its
        ' handle exists.
        aaEventFinding.ShowDialog()
    End Sub
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        Call Me.InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        aaEventFinding = New S10F_BELTEVIK_TongHopHangXuatTraTuKH(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F6 Then
            ' A key acts only when its button is both enabled and visible, so a hidden or disabled
            ' button cannot be reached by its shortcut either.
            If btnF6.Enabled = True And btnF6.Visible = True Then
                btnF6_Click(Nothing, Nothing)
            End If
        End If

        If e.KeyCode = Keys.F8 Then
            If btnF8.Enabled = True And btnF8.Visible = True Then
                btnF8_Click(Nothing, Nothing)
            End If
        End If

        If e.KeyCode = Keys.F9 Then
            If btnF9.Enabled = True And btnF9.Visible = True Then
                btnF9_Click(Nothing, Nothing)
            End If
        End If
    End Sub
#End Region

#Region "Toolbar Events"
    Private Sub btnF8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' If no search has filled dtDuLieu, Copy throws and the Catch below shows the message.
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()

            ' With no rows, the method returns before Excel is started or the cursor changes.
            If dtExcel.Rows.Count = 0 Then Exit Sub

            Me.Cursor = Cursors.WaitCursor


            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_TongHopHangXuatTraTuKH.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_TongHopHangXuatTraTuKH.xls"

            '' Khoi tao doi tuong su dung xuat Excel
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            ' Khai bao
            oExcel = New Excel.Application()

            '' Tao mau excel moi
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)

            '' Dua du lieu vao excel
            Dim CurRow As Integer = 0
            Dim i As Integer

            ' Data starts at row 7 in XuatDuLieu's coordinates; rows 0 to 4 receive the company
            ' and date lines written after the loop.
            CurRow = 7

            ' Rows are inserted only beyond two records: with 5 records, 3 rows are inserted from
            ' row 8, so rows 7 to 11 hold the data.
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, CurRow + 1, dtExcel.Rows.Count - 2, 1)
            End If

            ' Each record gets its sequence number (i + 1) in column 0, and the whole DataRow is
            ' passed with start column 1.
            For i = 0 To dtExcel.Rows.Count - 1
                '' STT
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (i + 1).ToString, CurRow, 0, , , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left)

                '' Noi Dung San Pham
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), CurRow, 1, , , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left)

                CurRow = CurRow + 1
            Next

            '' Dua du lieu ngay thang nam vao file excel
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right)

            '' Thông tin công ty
            If dtCompany.Rows.Count > 0 Then
                'Ten Cong Ty
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, 0, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left, , True)

                'Dia chi
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center, , True)

                'Tel
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, 2, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center, , True)
            End If

            '' Giai phong file excel
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)

            ' Cleanup has its own Try, so a failed delete does not reach the outer error message.
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception

            End Try

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' On error, the Excel objects are released when the export helper exists, so Excel is
            ' not left running.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, _
                                              ByVal KhachHang As String, ByVal MaKho As String, _
                                              ByVal MaHang As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        ' Only 1 (cancel) and 0 (search) are handled; any other value changes nothing.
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

                ' GetList shows its own message and rethrows, which lands in the Catch below.
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy

                DoDLVaoLuoi()
            Catch ex As Exception
                ' During the constructor's ShowDialog the form has no handle yet, so closing is
                ' deferred through fClose to Load.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub
    Private Sub btnF6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' When KichHoatTieuChiDangMo returns True for the current dialog, no second dialog is
        ' created.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' This constructor takes an extra first argument of 2 and is shown modeless, so the form
        ' stays usable while the WithEvents field keeps the handler attached.
        aaEventFinding = New S10F_BELTEVIK_TongHopHangXuatTraTuKH(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub
#End Region

#Region "Hàm Xử Lý Dữ Liệu"
    Private Function GetList() As DataTable
        Try
            ' Add_NewCommand must come first, because Get_NewCommand below returns the command
            ' that the following parameter calls filled in.
            o.Add_NewCommand("S10S_BC_TongHopHangXuatTraTuKH", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            ' Dates are sent as NVarChar text produced by DateForSQL, not as date parameters.
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@MaKho", SqlDbType.NVarChar, strMaKho)
            o.Add_MyParametersCommand("@MaHang", SqlDbType.NVarChar, strMaHang)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)

            Dim tb As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)

            Return tb
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Throw ex
        End Try
    End Function
#End Region

#Region "Hàm Xử Lý Lưới"
    Private Sub FormatGrid()
        Dim i, j, row As Integer

        Try
            ' After the saved layout loads, widths 0 to 2 act as a hide marker: width 2 hides a
            ' column, while a default width of -1 stays visible.
            SetFormatGrid(g, "S10F_BC_TongHopHangXuatTraTuKH.g", o, lg)
            For i = 1 To g.Cols.Count - 1
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then
                    g.Cols(i).Visible = False
                End If
            Next

            ' Subtotal rows are added before the merge and caption steps, which work on the rows
            ' they create.
            Call DoSubtotals()

            g.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.RestrictCols

            For j = g.Cols.Fixed To g.Cols.Count - 1
                g.Cols(j).AllowMerging = True
            Next

            For row = g.Rows.Fixed To g.Rows.Count - 1
                ' Each group node row takes the TenNHom value of the detail row directly below it
                ' as its TenHang caption.
                If g.Rows(row).IsNode Then
                    g(row, "TenHang") = g(row + 1, "TenNHom")
                End If
            Next

        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    Private Sub DoSubtotals()
        With g
            .Redraw = False
            ' Set the group node column and display style.
            .Tree.Column = 3
            .Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Simple
            ' Add the subtotal rows.
            .Subtotal(AggregateEnum.Clear)
            ' Groups on column 1 at level 1 and sums columns 6 through 10, with "{0}" showing the
            ' group value as the caption.
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 6, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 7, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 8, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 9, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 10, "{0}")

            ' Use a "heading-like" style for the total rows.
            .Styles(CellStyleEnum.Subtotal0).BackColor = Color.Moccasin
            .Styles(CellStyleEnum.Subtotal0).ForeColor = Color.Black

            ' Project style
            .Styles(CellStyleEnum.Subtotal1).BackColor = Color.Moccasin
            .Styles(CellStyleEnum.Subtotal1).ForeColor = Color.Brown
            .Styles(CellStyleEnum.Subtotal1).Font = New Font("Tahoma", 10, FontStyle.Bold)

            .Redraw = True
        End With
    End Sub
    Private Sub DoDLVaoLuoi()
        Try
            g.Redraw = False
            ' Redraw stays off while binding, formatting and subtotaling to avoid repeated
            ' repaints.
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True

            If dtFind.Rows.Count > 0 Then
                Dim style As C1.Win.C1FlexGrid.CellStyle

                g.Rows.Insert(g.Rows.Count)
                ' Totals are summed from dtFind rather than from grid cells, so the group subtotal
                ' rows in the grid are not counted twice.
                g(g.Rows.Count - 1, "SoLuong") = Sum_Col(dtFind, "SoLuong")
                g(g.Rows.Count - 1, "DoanhThu") = Sum_Col(dtFind, "DoanhThu")
                g(g.Rows.Count - 1, "ThueGTGT") = Sum_Col(dtFind, "ThueGTGT")
                g(g.Rows.Count - 1, "TienVon") = Sum_Col(dtFind, "TienVon")
                g(g.Rows.Count - 1, "TongTien") = Sum_Col(dtFind, "TongTien")

                ' The comparison ignores case, so both "v" and "V" select the Vietnamese label.
                If lg.ToLower = "V".ToLower Then
                    g(g.Rows.Count - 1, "MaHang") = "TỔNG CỘNG:"
                Else
                    g(g.Rows.Count - 1, "MaHang") = "TOTAL:"
                End If

                style = g.Styles.Add("st")
                style.BackColor = Color.Moccasin
                style.ForeColor = Color.Red
                style.Font = New Font("Arial", 10, FontStyle.Bold)

                ' The red bold style is applied to every non-fixed cell of the appended total row.
                For i As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, i, style)
                Next
                g.StartEditing(1, 1, Nothing)
            End If

            If dtFind.Rows.Count > 0 Then
                g.StartEditing(1, 1, Nothing)
            End If
        Catch ex As Exception
            ' Redraw is turned back on so the grid is not left frozen after an error.
            g.Redraw = True
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
#End Region

#Region "Hàm Xử Lý Report"
    ''' <summary>
    ''' The report viewer receives a DataSet of four tables, told apart by the names dtCompany,
    ''' dtInfo, dtFind and ThamSo.
    ''' </summary>
    Private Sub PrintBC()
        Try
            Dim daFind As DataRow
            Dim dataFind As New DataTable
            Dim thamso As DataRow
            Dim DataSet As New DataSet
            Dim dtCompany As DataTable

            dtCompany = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"

            Dim dtInfo As DataTable
            ' The copy can be renamed and added to the new DataSet without touching dtDuLieu.
            dtInfo = dtDuLieu.Copy()
            dtInfo.TableName = "dtInfo"

            ' A single row holds the date range as typed DateTime values.
            dataFind.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dataFind.Columns.Add("DenNgay", Type.GetType("System.DateTime"))

            daFind = dataFind.NewRow
            daFind.Item("TuNgay") = dTuNgay
            daFind.Item("DenNgay") = dDenNgay
            dataFind.Rows.Add(daFind)
            dataFind.TableName = "dtFind"

            Dim thamsoTB As New DataTable
            ' Untyped columns hold the format strings read in Load.
            thamsoTB.Columns.Add("FormatDate")
            thamsoTB.Columns.Add("FormatNumReport")

            thamso = thamsoTB.NewRow
            thamso.Item("FormatDate") = FormatDate
            thamso.Item("FormatNumReport") = formatNumReport
            thamsoTB.Rows.Add(thamso)
            thamsoTB.TableName = "ThamSo"

            DataSet.Tables.Add(dtCompany)
            DataSet.Tables.Add(dtInfo)
            DataSet.Tables.Add(dataFind)
            DataSet.Tables.Add(thamsoTB)
            'Khai bao bien cho bao cao
            Dim viewBaoCao As New POSReport.frmReport(DataSet, "S10F_BC_TongHopHangXuatTraTuKH", o, lg)
            ' The viewer opens modeless, so this form stays available.
            viewBaoCao.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
#End Region

End Class
