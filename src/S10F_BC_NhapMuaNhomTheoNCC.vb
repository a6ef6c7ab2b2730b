' Runs the stored procedure S10S_BC_NhapMuaNhomTheoNCC for a date range and the MaKH, MaKho and
' MaHang filters, then shows the rows with grouped sums. The rows can also be exported to an Excel
' template or passed to POSReport.frmReport. Criteria come from an
' S10F_BELTEVIK_NhapMuaNhomTheoNCC finder, opened in each constructor and again on F6; its
' aaEventFinding event stores them in fields and reloads. The fetched table dtDuLieu feeds Excel
' and printing, while its copy dtFind is bound to g. fClose carries a cancel or a load failure
' from that event to Load, which then closes the form.
Imports sys_Utility.sys_Utility
Imports sys_InheritsForm
Imports System.Data.SqlClient
Imports sg_Sercurity
Imports POSReport
Imports sys_ConData
Imports sg_Controls
Imports System.Math
Imports sys_ExportExcel
Imports sys_ExportExcel.sys_ExportExcel


Public Class S10F_BC_NhapMuaNhomTheoNCC
    ''' <summary>
    ''' Declared WithEvents so the finder's aaEventFinding event is handled below; assigning a new
    ''' instance in F6 moves the handler to the new finder.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_NhapMuaNhomTheoNCC
    Private sec As sg_Sercurity.sg_Sercurity
    Private dTuNgay As Date
    Private dDenNgay As Date
    Private strMaKH As String
    Private strMaHang As String
    Private strMaKho As String
    Private dtFind As DataTable
    ''' <summary>
    ''' Set when the finder reports bFind = 1, or when loading fails before the form has a handle;
    ''' Load checks it after permissions are applied.
    ''' </summary>
    Private fClose As Boolean = False
    ''' <summary>
    ''' Holds the unaltered result of GetList; exports and printing copy from it, so rows added to g
    ''' for subtotals or the total never reach them.
    ''' </summary>
    Private dtDuLieu As DataTable
#Region " Init MyForm "
    ''' <summary>
    ''' The key must match the one FormatGrid passes to SetFormatGrid, or a saved layout is not
    ''' reloaded.
    ''' </summary>
    Private Sub S10F_BC_NhapMuaNhomTheoNCC_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.aaSaveFormatGrids
        SaveFormatGrid(g, "S10F_BC_NhapMuaNhomTheoNCC.g")
    End Sub
    Private Sub S10F_BC_NhapMuaNhomTheoNCC_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            ' Closing here covers a finder that was cancelled, or a GetList that failed while the
            ' constructor was still running.
            If fClose = True Then Me.Close()

            ' dm2 is created only if not already set; the three format parameters it returns are
            ' used later by Excel export and printing.
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")

        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub
#End Region
#Region "Find Form"
    ''' <summary>
    ''' Builds its own sg_Sercurity and sys_ConData with lg "v", then blocks on the finder dialog
    ''' before Load runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_NhapMuaNhomTheoNCC(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub
    ''' <summary>
    ''' Uses the caller's objects; because of ShowDialog, the criteria event can arrive before the
    ''' form is shown.
    ''' </summary>
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        MyBase.New()
        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User

        aaEventFinding = New S10F_BELTEVIK_NhapMuaNhomTheoNCC(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    ''' <summary>
    ''' Each shortcut runs the button's handler only when that button is both enabled and visible.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F6 Then
            If btnF6.Enabled And btnF6.Visible Then btnF6_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.F8 Then
            If btnF8.Enabled And btnF8.Visible Then btnF8_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.F9 Then
            If btnF9.Enabled And btnF9.Visible Then btnF9_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' Works on a copy of dtDuLieu; if no data has loaded yet, dtDuLieu is Nothing and the
            ' Catch reports the error.
            dtExcel = dtDuLieu.Copy()
            dtCompany = GetCompanyInfo()
            If dtExcel.Rows.Count = 0 Then Exit Sub 'Khồng có đữ liệu
            '--------------------------------------
            Me.Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_NhapMuaNhomTheoNCC.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_NhapMuaNhomTheoNCC.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)
            Dim intRow As Integer
            intRow = 0
            '========================================================================================

            intRow = 7
            ' Extra rows are inserted only beyond the first two data rows. For example, 5 result
            ' rows insert 3 rows from row 8, so rows 7 to 11 receive data.
            If dtExcel.Rows.Count > 2 Then tmp.InsertRow(oExcel, wBook, wSheets, intRow + 1, dtExcel.Rows.Count - 2, 1)
            For i As Integer = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets the 1-based row number and the DataRow is written from column 1,
                ' so the column order of the procedure's result decides the sheet layout.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (i + 1).ToString, intRow, 0, , , , , 10, isTextAlign.TextAlign_Left, 0, , 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), intRow, 1, , , , , 10, isTextAlign.TextAlign_Left, 0, , 1)
                intRow += 1
            Next
            '========================================================================================
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , , , 10, isTextAlign.TextAlign_Right, 0, , 1)
            ' The date range has already gone to row 4; rows 0 to 2 get the company name, address
            ' and Tel only when GetCompanyInfo returned a row.
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, 0, 1, , , , isTextAlign.TextAlign_Left, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, 1, , , , isTextAlign.TextAlign_Center, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, 2, 1, , , , isTextAlign.TextAlign_Center, , True)
            End If
            ' The Excel objects are released before the Data folder is cleared, and a failure
            ' while deleting files is swallowed so it does not turn the export into an error.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try : tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\") : Catch ex As Exception : End Try
            Me.Cursor = Cursors.Default
            '------------------------------------------------------------------------------------------
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Releases the Excel objects on the failure path too, but only when the exporter was
            ' created.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    ''' <summary>
    ''' bFind = 1 only sets fClose; bFind = 0 stores the criteria, refetches and rebinds; any other
    ''' value does nothing.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As System.DateTime, ByVal DenNgay As System.DateTime, ByVal KhachHang As String, ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        If bFind = 1 Then fClose = True
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaKH = KhachHang
                strMaHang = MaHang
                strMaKho = MaKho
                ' GetList shows its own message and rethrows, so a failed fetch lands in the Catch
                ' below.
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy()
                DoDLVaoLuoi()
            Catch ex As Exception
                ' When the form has no handle yet, for example during the constructor's dialog,
                ' closing is deferred to Load through fClose.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnF6.Click
        ' When KichHoatTieuChiDangMo returns True for the current finder, no second finder is
        ' created.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' This overload takes 2 as its first argument and is shown modelessly, so the report stays
        ' usable while new criteria are chosen.
        aaEventFinding = New S10F_BELTEVIK_NhapMuaNhomTheoNCC(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub

    ''' <summary>
    ''' Both dates go through DateForSQL and are sent as NVarChar, along with the three code filters
    ''' and lg; the result table is returned unchanged.
    ''' </summary>
    Private Function GetList() As Data.DataTable
        Try
            o.Add_NewCommand("S10S_BC_NhapMuaNhomTheoNCC", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@MaKho", SqlDbType.NVarChar, strMaKho)
            o.Add_MyParametersCommand("@MaHang", SqlDbType.NVarChar, strMaHang)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dtReturn As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand())
            Return dtReturn
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' Rethrowing lets the criteria handler close the form instead of binding a missing
            ' result.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Order matters: the saved layout is applied first, then narrow columns are hidden, subtotal
    ''' rows inserted, and finally node rows get their label.
    ''' </summary>
    Private Sub FormatGrid()
        Try
            SetFormatGrid(g, "S10F_BC_NhapMuaNhomTheoNCC.g", o, lg)
            'Ẩn các cột
            Dim c As Integer
            ' Starts at column 1, so column 0 is never hidden here; a width of 0, 1 or 2 hides a
            ' column, while a negative width leaves it visible.
            For c = 1 To g.Cols.Count - 1
                If (g.Cols(c).Width >= 0 And g.Cols(c).Width < 3) Then g.Cols(c).Visible = False
            Next
            DoSubtotals()
            g.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.RestrictCols
            For c = g.Cols.Fixed To g.Cols.Count - 1
                g.Cols(c).AllowMerging = True
            Next
            Dim r As Integer
            For r = g.Rows.Fixed To g.Rows.Count - 1
                ' The row after a node is the first data row of its group, so TenHang on the node
                ' shows that group's TenKH.
                If g.Rows(r).IsNode = True Then
                    g(r, "TenHang") = g(r + 1, "TenKH")
                End If
            Next
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    Private Sub DoSubtotals()
        With g
            .Redraw = False
            .Tree.Column = 3
            .Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Simple
            ' Clearing first removes subtotal rows from an earlier pass, so reloading does not
            ' stack them.
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Clear)
            ' Groups on column 1 at level 1 and sums column 6, then column 8, into the same group
            ' rows; "{0}" makes each caption the group's value.
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 6, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 8, "{0}")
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
            If dtFind.Rows.Count > 0 Then
                g.Rows.Insert(g.Rows.Count)
                ' Totals are taken from dtFind with Sum_Col rather than from the displayed rows,
                ' so subtotal rows are not counted twice.
                g(g.Rows.Count - 1, "SoLuong") = Sum_Col(dtFind, "SoLuong")
                g(g.Rows.Count - 1, "ThanhTien") = Sum_Col(dtFind, "ThanhTien")
                ' The comparison ignores case, so "v" and "V" both give the Vietnamese label; any
                ' other lg gives "TOTAL:".
                If lg.ToLower = "V".ToLower Then
                    g(g.Rows.Count - 1, "MaHang") = "TỔNG CỘNG:"
                Else
                    g(g.Rows.Count - 1, "MaHang") = "TOTAL:"
                End If
                Dim s As C1.Win.C1FlexGrid.CellStyle
                s = g.Styles.Add("st")
                s.BackColor = Color.Moccasin
                s.ForeColor = Color.Red
                s.Font = New Font("Arial", 10, FontStyle.Bold)
                ' The red bold style goes only on the appended total row, across every non-fixed
                ' column.
                For i As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, i, s)
                Next
                g.StartEditing(1, 1)
            End If
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    ''' <summary>
    ''' Packs four tables into one DataSet for the report S10F_BC_NhapMuaNhomTheoNCC: company info,
    ''' the fetched rows, the date range and the format parameters.
    ''' </summary>
    Private Sub PrintBC()
        Try
            Dim r As DataRow
            Dim dataSetI As New DataSet
            Dim dtCompanyI As DataTable = GetCompanyInfo()
            ' Each table is named before it is added, so the DataSet holds dtCompany, dtInfo,
            ' dtFind and ThamSo; changing a name changes what frmReport receives.
            dtCompanyI.TableName = "dtCompany"

            Dim dtSource As DataTable = dtDuLieu.Copy()
            dtSource.TableName = "dtInfo"

            'Chuẩn bị dữ liệu báo biểu
            Dim dtFindI As New DataTable
            dtFindI.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dtFindI.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            r = dtFindI.NewRow
            r("TuNgay") = dTuNgay
            r("DenNgay") = dDenNgay
            dtFindI.Rows.Add(r)
            dtFindI.TableName = "dtFind"

            Dim dtThamSoI As New DataTable
            dtThamSoI.Columns.Add("FormatDate")
            dtThamSoI.Columns.Add("FormatNumReport")
            r = dtThamSoI.NewRow
            ' Both values were read from the system parameters in Load.
            r("FormatDate") = FormatDate
            r("FormatNumReport") = formatNumReport
            dtThamSoI.Rows.Add(r)
            dtThamSoI.TableName = "ThamSo"

            'Gán giá trị vào dataSet
            dataSetI.Tables.Add(dtCompanyI)
            dataSetI.Tables.Add(dtSource)
            dataSetI.Tables.Add(dtFindI)
            dataSetI.Tables.Add(dtThamSoI)

            'Gọi báo biểu
            Dim fReport As New POSReport.frmReport(dataSetI, "S10F_BC_NhapMuaNhomTheoNCC", o, lg)
            fReport.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
#End Region
End Class
