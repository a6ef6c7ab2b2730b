' Loads revenue grouped by day for a chosen date range, shows it in a grid with a totals row, and
' can export it to an Excel template or open it in a report viewer. F6 runs GetList, which calls
' stored procedure S10S_BCDoanhThuNhomTheoNgay and keeps the result in dtDuLieu; a copy goes to
' dtFind, which DoDLVaoLuoi binds to the grid. F8 (Excel) and F9 (print) both read dtDuLieu and
' the dates saved by GetList, so F6 must run first. The connection o, language lg and user strUser
' are set by the constructors and used by the security setup, the data load and the report viewer.
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports S10_BaoCao.mdlBaoCao

Public Class S10F_BCDoanhThuNhomTheoNgay

    Dim sec As sg_Sercurity.sg_Sercurity
    ''' <summary>
    ''' Date range captured when data was last loaded, so the Excel and print headers match the
    ''' loaded rows even if the pickers were changed afterwards.
    ''' </summary>
    Private dTuNgay, dDenNgay As DateTime
    ''' <summary>
    ''' Grid data source, kept as a copy so the grid's table is separate from dtDuLieu.
    ''' </summary>
    Dim dtFind As DataTable
    Dim fClose As Boolean = False
    ''' <summary>
    ''' Last result of GetList. It stays Nothing until F6 runs, so F8 or F9 before that raise an
    ''' exception that their own handlers catch and report.
    ''' </summary>
    Dim dtDuLieu As DataTable

    ''' <summary>
    ''' Saves the grid layout under the same key that FormatGrid reads back with SetFormatGrid.
    ''' </summary>
    Private Sub S10F_BCDoanhThuNhomTheoNgay_aaSaveFormatGrids(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.aaSaveFormatGrids
        sys_Utility.sys_Utility.SaveFormatGrid(g, "S10F_BCDoanhThuNhomTheoNgay.g")
    End Sub

    Private Sub S10F_BCDoanhThuNhomTheoNgay_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Rebuilds the security object with the connection, user and language, then applies it
            ' to this form's controls and permissions.
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            If fClose = True Then
                Me.Close()
            End If

            ' dm2 is created only once and reused. It supplies the system parameters for the date
            ' and number formats used by the export and print.
            If dm2 Is Nothing Then
                dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            End If
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")

            ' Defaults the range to the current month so far; on 15 March this gives 1 March to 15
            ' March.
            dtpTuNgay.aaValue = New Date(Date.Now.Year, Date.Now.Month, 1)
            dtpDenNgay.aaValue = Date.Now
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try

    End Sub


    ''' <summary>
    ''' Parameterless constructor: language "v" and a new connection object, with no user assigned.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        ' Add any initialization after the InitializeComponent() call.
        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
    End Sub
    ''' <summary>
    ''' Constructor for a host that supplies its own connection, security object, language and user.
    ''' </summary>
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Each shortcut runs only while its button is both enabled and visible, so hiding a button
        ' through permissions also blocks its key.
        If e.KeyCode = Keys.F6 AndAlso btnF6.Enabled And btnF6.Visible Then btnF6_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F8 AndAlso btnF8.Enabled And btnF8.Visible Then btnF8_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F9 AndAlso btnF9.Enabled And btnF9.Visible Then btnF9_Click(Nothing, Nothing)
    End Sub

    Private Sub btnF8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            'bat dau export theo bao bieu
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            ' An empty result exits before Excel is started, so no file is created and the cursor
            ' is not changed.
            If dtExcel.Rows.Count = 0 Then
                Exit Sub
            End If

            Me.Cursor = Cursors.WaitCursor

            'tao file va template
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BCDoanhThuNhomTheoNgay.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BCDoanhThuNhomTheoNgay.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate)
            oExcel = New Excel.Application
            ' Prepares the workbook from the template and output paths; oExcel, wBook and wSheets
            ' stay open until CreateTemplate_Destroy.
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)
            Dim row As Integer = 0
            'chen vao 2 dong
            row = 7
            ' Detail rows start at row 7, and the template provides two of them. For larger
            ' results, count minus two rows are inserted at row 8; with 5 records, that is 3 extra
            ' rows.
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, row + 1, dtExcel.Rows.Count - 2, 1)
            End If

            Dim j As Integer
            For j = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets the 1-based sequence number, and the whole DataRow is written
                ' starting at column 1; row then moves down one line per record.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, j + 1, row, 0, , , , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(j), row, 1, , , , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left)
                row += 1
            Next

            ' Period header on row 4, built from the dates saved by GetList, not from the pickers.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center)
            ' Company name, address and phone go on rows 0 to 2, and only if company info came
            ' back.
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, 0, , , , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, , , , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, 2, , , , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left)
            End If
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            ' xoa file vua export
            Try
                ' Errors while deleting the Data folder's files are ignored, so a failed cleanup
                ' does not report the export as failed.
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception

            End Try
            'kết thúc export theo bao bieu

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' On any error, releases the Excel objects if an exporter exists, then shows the
            ' message.
            If tmp IsNot Nothing Then
                tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            End If
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    Private Sub btnF6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF6.Click
        Try
            dtDuLieu = GetList()
            ' The grid gets its own copy, while dtDuLieu stays as loaded for export and print.
            dtFind = dtDuLieu.Copy
            DoDLVaoLuoi()
        Catch ex As Exception
            MessageBox.Show("Lỗi:" & ex.Message, "RalneTix", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Function GetList() As DataTable
        Try
            dTuNgay = dtpTuNgay.aaValue
            dDenNgay = dtpDenNgay.aaValue

            o.Add_NewCommand("S10S_BCDoanhThuNhomTheoNgay", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            ' Both dates are sent as NVarChar strings formatted by DateForSQL, not as DateTime
            ' parameters.
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dDenNgay))
            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' The message is shown here, and then the exception is rethrown, so btnF6_Click also
            ' shows its own message and skips DoDLVaoLuoi.
            Throw ex
        End Try
    End Function

    Private Sub FormatGrid()
        Try
            ' If no saved layout can be applied, the grid keeps its default columns.
            Try
                sys_Utility.sys_Utility.SetFormatGrid(g, "S10F_BCDoanhThuNhomTheoNgay.g", o, lg)
            Catch ex As Exception

            End Try

            Dim j As Integer
            ' Starts at 1 to skip the fixed column. Any column saved with a width from 0 to 2 is
            ' hidden, while a negative (default) width stays visible.
            For j = 1 To g.Cols.Count - 1
                If g.Cols(j).Width >= 0 And g.Cols(j).Width < 3 Then
                    g.Cols(j).Visible = False
                End If
            Next
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    Private Sub DoDLVaoLuoi()
        Try
            ' Redraw is turned off while binding and formatting, then turned back on before the
            ' totals row is added.
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True

            ' The totals row is added only when there is data. Sum_Col totals the five money
            ' columns of dtFind, so the procedure's result must contain those column names.
            If dtFind.Rows.Count > 0 Then
                g.Rows.Insert(g.Rows.Count)
                g(g.Rows.Count - 1, "TienHang") = sys_Utility.sys_Utility.Sum_Col(dtFind, "TienHang")
                g(g.Rows.Count - 1, "TienThue") = sys_Utility.sys_Utility.Sum_Col(dtFind, "TienThue")
                g(g.Rows.Count - 1, "TienCK") = sys_Utility.sys_Utility.Sum_Col(dtFind, "TienCK")
                g(g.Rows.Count - 1, "PhiPhucVu") = sys_Utility.sys_Utility.Sum_Col(dtFind, "PhiPhucVu")
                g(g.Rows.Count - 1, "TongTien") = sys_Utility.sys_Utility.Sum_Col(dtFind, "TongTien")

                ' Highlight style applied to every non-fixed cell of the totals row.
                Dim stBold As CellStyle = g.Styles.Add("st")
                stBold.BackColor = Color.Moccasin
                stBold.ForeColor = Color.Red
                stBold.Font = New Font("Arial", 10, FontStyle.Bold)
                Dim j As Integer
                For j = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, j, stBold)
                Next
                ' Places the editor in the first data cell.
                g.StartEditing(1, 1)
            End If
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "RalneTix")
        End Try
    End Sub

    Private Sub PrintBC()
        Try
            Dim dtCompany As DataTable
            ' This local table shadows the field and holds a single row with the loaded period for
            ' the report.
            Dim dtFind As New DataTable
            'tạo 1 dataset chứa dữ liệu và truyền sang form báo biểu
            ' mọi dữ liệu muốn truy xuất báo biểu phải được thêm vào đây
            Dim ds As New DataSet

            'lấy thông tin công ty
            dtCompany = GetCompanyInfo()
            ' The report looks up tables by name: dtCompany, dtInfo, dtFind and ThamSo.
            dtCompany.TableName = "dtCompany"

            'chuẩn bị dữ liệu cho báo biểu
            Dim dtInfo As DataTable = dtDuLieu.Copy
            dtInfo.TableName = "dtInfo"
            dtFind.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dtFind.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            Dim row As DataRow
            row = dtFind.NewRow
            row("TuNgay") = dTuNgay
            row("DenNgay") = dDenNgay
            dtFind.Rows.Add(row)
            dtFind.TableName = "dtFind"

            'thong so hien thi
            Dim dtSetup As New DataTable
            dtSetup.Columns.Add("FormatDate")
            dtSetup.Columns.Add("FormatNumReport")
            Dim rowCT As DataRow
            rowCT = dtSetup.NewRow
            rowCT("FormatDate") = FormatDate
            rowCT("FormatNumReport") = formatNumReport
            dtSetup.Rows.Add(rowCT)
            dtSetup.TableName = "ThamSo"

            ds.Tables.Add(dtCompany)
            ds.Tables.Add(dtInfo)
            ds.Tables.Add(dtFind)
            ds.Tables.Add(dtSetup)
            ' Opens the viewer non-modally with the report key and the four-table dataset.
            Dim prt As New POSReport.frmReport(ds, "S10F_BCDoanhThuNhomTheoNgay", o, lg)
            prt.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

End Class
