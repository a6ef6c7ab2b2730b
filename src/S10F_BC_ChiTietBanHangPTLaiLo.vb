' Shows a sales detail report with profit and loss figures, driven by a criteria dialog created
' and shown modally in each constructor, before Load runs. The dialog raises aaEventFinding with a
' date range, customer, warehouse and item code; the handler stores them, runs a stored procedure
' through GetList and binds the result, plus an appended totals row, to grid g. F8 fills an Excel
' template and F9 builds a DataSet for the report viewer, both from the unsummed dtDuLieu. fClose
' carries a cancel from the constructor-time dialog to Load, which then closes the form.
Imports System.Data.SqlClient
Imports sys_Utility.sys_Utility
Imports sg_Controls.sg_Grid
Imports sg_Sercurity.sg_Sercurity
Imports sys_ConData.sys_ConData
Imports System.IO
Imports C1.Win.C1FlexGrid
Imports sys_InheritsForm.Template_4
Imports sys_ExportExcel.sys_ExportExcel
Imports S10_BaoCao.mdlBaoCao
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports S00_DanhMuc.S00C_DanhMuc
Imports POSReport.mdlReport
Imports Excel = Microsoft.Office.Interop.Excel
Public Class S10F_BC_ChiTietBanHangPTLaiLo
    Inherits Template_4
    ''' <summary>
    ''' Declared WithEvents so the dialog's aaEventFinding event reaches the handler below; btnF6
    ''' replaces it with a new modeless instance.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_ChiTietBanHangPTLaiLo
    Private sec As sg_Sercurity.sg_Sercurity
    ''' <summary>
    ''' Last accepted criteria, reused by GetList, the Excel header and the printed report.
    ''' </summary>
    Private dTuNgay, dDenNgay As Date
    Private strMaKH, strMaHang, strMaKho As String
    ''' <summary>
    ''' Grid copy of dtDuLieu that gains a totals row; dtDuLieu itself stays without it, so export
    ''' and print never include the totals.
    ''' </summary>
    Private dtFind As DataTable
    ''' <summary>
    ''' Set when the dialog is cancelled or the search fails before the form has a window handle,
    ''' then acted on in Load.
    ''' </summary>
    Private fClose As Boolean = False

    Private dtDuLieu As DataTable
    ''' <summary>
    ''' Saves the grid layout under the same key that FormatGrid reads back.
    ''' </summary>
    Private Sub S10F_BC_ChiTietBanHangPTLaiLo_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        sys_Utility.sys_Utility.SaveFormatGrid(g, "S10F_BC_ChiTietBanHangPTLaiLo.g")
    End Sub
    Private Sub S10F_BC_ChiTietBanHangPTLaiLo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            ' Closes the form when the constructor-time dialog was cancelled or its search failed.
            If fClose Then Me.Close()
            ' dm2 is created only if not already set, then supplies the date and number formats
            ' used by export and print.
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Uses a default connection and Vietnamese language; strUser is not assigned here.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity()

        lg = "v"
        o = New sys_ConData.sys_ConData()
        aaEventFinding = New S10F_BELTEVIK_ChiTietBanHangPTLaiLo(o, sec, lg)
        ' ShowDialog blocks the constructor, so the search handler runs before Load and possibly
        ' before a window handle exists.
        aaEventFinding.ShowDialog()

    End Sub
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        aaEventFinding = New S10F_BELTEVIK_ChiTietBanHangPTLaiLo(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Each function key only triggers its button when that button is both enabled and visible.
        If e.KeyCode = Keys.F6 AndAlso btnF6.Enabled And btnF6.Visible Then btnF6_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F8 AndAlso btnF8.Enabled And btnF8.Visible Then btnF8_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F9 AndAlso btnF9.Enabled And btnF9.Visible Then btnF9_Click(Nothing, Nothing)
    End Sub

    Private Sub btnF8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' Exports dtDuLieu rather than dtFind, so the grid's totals row is not written to
            ' Excel.
            dtExcel = dtDuLieu.Copy()
            dtCompany = GetCompanyInfo()
            ' An empty result exits before any Excel instance is started.
            If dtExcel.Rows.Count = 0 Then Exit Sub Else Cursor = Cursors.WaitCursor


            '1 Mở file báo cáo
            strFile = Application.StartupPath + "\BaoCao\Excels\Data\S10F_BC_ChiTietBanHangPTLaiLo.xls"
            strTemplate = Application.StartupPath + "\BaoCao\Excels\S10F_BC_ChiTietBanHangPTLaiLo.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.Application
            ' Copies the template into the Data folder and opens it on sheet 1.
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)
            '2. Điền dữ liệu
            Dim row_start As Integer = 0
            Dim i As Integer
            ' Row 7 is the first data row; column 0 gets a running number and the DataRow fills
            ' from column 1.
            row_start = 7

            '2.1 Chèn hàng
            If dtExcel.Rows.Count > 2 Then tmp.InsertRow(oExcel, wBook, wSheets, row_start + 1, dtExcel.Rows.Count - 2, 1)

            For i = 0 To dtExcel.Rows.Count - 1
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (i + 1).ToString(), row_start, 0, -1, -1, False, False, 10, isTextAlign.TextAlign_Left)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), row_start, 1)

                row_start += 1
            Next
            ' Writes the date range caption into row 4, right aligned.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , , , 10, isTextAlign.TextAlign_Right)
            'Xuat tieu de cho bao cao
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyName"), 0, 0, 0, 1, , , , isTextAlign.TextAlign_Left, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyAddress"), 1, 0, 1, 1, , , , isTextAlign.TextAlign_Center, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("Tel"), 2, 0, 2, 1, , , , isTextAlign.TextAlign_Center, , True)
            End If
            '3. Lưu file và thoát
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)

            Try
                ' Clears generated files from the Data folder; any failure here is ignored.
                tmp.DeleteAllFileExcel(Application.StartupPath + "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try

            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            ' Releases the Excel objects on error so no instance is left open.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)

            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, _
                        MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        '0. Đóng from
        If bFind = sys_Utility.sys_Utility.Button_Click.Huy_Bo Then fClose = True
        '1. Lấy giá trị tìm kiếm
        If bFind = sys_Utility.sys_Utility.Button_Click.Tiep_Tuc_Tim_Kiem Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaKH = KhachHang
                strMaHang = MaHang
                strMaKho = MaKho
                ' GetList rethrows after its own message, so a failed search lands in the Catch
                ' below.
                dtDuLieu = GetList()
                ' A copy, so the totals row added later does not alter dtDuLieu.
                dtFind = dtDuLieu.Copy()
                DoDLVaoLuoi()
            Catch ex As Exception
                ' Without a handle the form cannot be closed yet, so the flag defers closing to
                ' Load.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' When the helper returns True no new dialog is opened.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' This instance is shown modeless; its event is handled by the same handler because the
        ' field is WithEvents.
        aaEventFinding = New S10F_BELTEVIK_ChiTietBanHangPTLaiLo(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub
    Private Function GetList() As DataTable
        Try
            ' Both dates go as NVarChar strings from DateForSQL; the language code is passed as
            ' well.
            o.Add_NewCommand("S10S_BC_ChiTietBanHangPTLaiLo", cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@MaKho", SqlDbType.NVarChar, strMaKho)
            o.Add_MyParametersCommand("@MaHang", SqlDbType.NVarChar, strMaHang)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)

            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand())
            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' Rethrown so the caller can close or flag the form.
            Throw ex
        End Try

    End Function
    Private Sub FormatGrid()
        Try
            ' Applies the saved layout before the rules below adjust it.
            sys_Utility.sys_Utility.SetFormatGrid(g, "S10F_BC_ChiTietBanHangPTLaiLo.g", o, lg)
            'Định dạng lưới

            Dim i As Integer
            ' Columns narrower than 3 pixels are hidden, column 0 is skipped and negative widths
            ' remain visible.
            For i = 1 To g.Cols.Count - 1
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then
                    g.Cols(i).Visible = False
                End If
            Next
            ' The last grid row is the totals row from DoDLVaoLuoi, highlighted bold red on
            ' Moccasin across all non-fixed columns.
            If dtFind.Rows.Count > 0 Then
                Dim st As CellStyle = g.Styles.Add("st")
                st.BackColor = Color.Moccasin
                st.ForeColor = Color.Red
                st.Font = New Font("Arial", 10, FontStyle.Bold)
                Dim j As Integer
                For j = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, j, st)
                Next
            End If
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    Private Sub DoDLVaoLuoi()
        Try
            ' Totals row is added only when data exists; the label goes into MaHang and Sum_Col
            ' totals SoLuong, DoanhThu, LaiGop and TienVon.
            If dtFind.Rows.Count > 0 Then
                Dim r As DataRow = dtFind.NewRow
                ' Any language other than "v", compared case-insensitively, gets the English
                ' label.
                If lg.ToLower = "v".ToLower Then
                    r.Item("MaHang") = "TỔNG CỘNG:"
                Else
                    r.Item("MaHang") = "TOTAL:"
                End If
                r.Item("SoLuong") = Sum_Col(dtFind, "SoLuong")
                r.Item("DoanhThu") = Sum_Col(dtFind, "DoanhThu")
                r.Item("LaiGop") = Sum_Col(dtFind, "LaiGop")
                r.Item("TienVon") = Sum_Col(dtFind, "TienVon")

                dtFind.Rows.Add(r)
            End If

            ' Redraw is suspended during rebinding and formatting and restored in both paths.
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            ' Starts editing at row 1, column 1, the first data cell below the fixed row.
            If dtFind.Rows.Count > 0 Then g.StartEditing(1, 1)
        Catch ex As Exception
            g.Redraw = True
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Builds four named tables into one DataSet for the viewer: company info, detail rows,
    ''' criteria dates and format settings.
    ''' </summary>
    Private Sub PrintBC()
        Try


            'bảng thông tin chung
            Dim dtCompany As DataTable = GetCompanyInfo() 'Hàm này ở bên module
            dtCompany.TableName = "dtCompany"


            'bảng thông tin chi tiết
            Dim dtInfo As DataTable = dtDuLieu.Copy()
            dtInfo.TableName = "dtInfo"

            'bảng thông tin tham số truyền
            Dim dtFind As New DataTable
            dtFind.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dtFind.Columns.Add("DenNgay", Type.GetType("System.DateTime"))

            Dim drFind As DataRow
            drFind = dtFind.NewRow
            drFind.Item("TuNgay") = dTuNgay
            drFind.Item("DenNgay") = dDenNgay

            dtFind.Rows.Add(drFind)
            dtFind.TableName = "dtFind"


            'bảng thông tin tham số hệthống
            Dim dtThamSo As New DataTable
            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")
            Dim drThamSo As DataRow
            drThamSo = dtThamSo.NewRow
            drThamSo.Item("FormatDate") = FormatDate
            drThamSo.Item("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(drThamSo)
            dtThamSo.TableName = "ThamSo"

            Dim dsData As New DataSet
            dsData.Tables.Add(dtCompany)
            dsData.Tables.Add(dtInfo)
            dsData.Tables.Add(dtFind)
            dsData.Tables.Add(dtThamSo)

            ' The report is selected by the same name used for the grid key and Excel template.
            Dim rpt As New POSReport.frmReport(dsData, "S10F_BC_ChiTietBanHangPTLaiLo", o, lg)
            rpt.Show()
        Catch ex As Exception
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

End Class
