' Shows a per-item stock ledger for a date range, warehouse and item chosen in a criteria dialog,
' with a grid, Excel export (F8) and printing (F9). Each constructor opens the criteria dialog
' modally before the form loads. The dialog's aaEventFinding event either loads data through a
' stored procedure into dtDuLieu, or sets fClose, which Load then acts on by closing the form. The
' grid shows dtFind, a copy of dtDuLieu with an appended total row, while export and print both
' copy dtDuLieu and so never contain that row. F6 reopens the criteria dialog non-modally to
' reload the same form.
Imports sys_Utility.sys_Utility
Imports System.Data.SqlClient
Imports sys_ConData.sys_ConData
Imports sys_ExportExcel.sys_ExportExcel

Public Class S10F_BC_SoChiTietHangHoa
    ''' <summary>
    ''' Declared WithEvents so its aaEventFinding event reaches the handler below, including after
    ''' F6 assigns a new dialog instance.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_SoChiTietHangHoa
    Private sec As sg_Sercurity.sg_Sercurity
    Dim dTuNgay As Date, dDenNgay As Date
    Dim strMaHang As String, strMaKho As String
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set when the dialog reports bFind = 1 or when loading fails; Load reads it to close the
    ''' form.
    ''' </summary>
    Dim fClose As Boolean = False
    ''' <summary>
    ''' Raw stored procedure result for the current criteria, kept free of the total row that the
    ''' grid's dtFind receives.
    ''' </summary>
    Dim dtDuLieu As DataTable

    Private Sub S10F_BC_SoChiTietHangHoa_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        SaveFormatGrid(Me.g, "S10F_BC_SoChiTietHangHoa.g")
    End Sub

    Private Sub S10F_BC_SoChiTietHangHoa_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            ' The criteria dialog already ran modally in the constructor, so a cancel or a failed
            ' load is known here and the form closes before it is shown.
            If fClose = True Then
                Me.Close()
            End If
            If dm2 Is Nothing Then
                dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            End If

            ' System parameters are read on each load and reused by the Excel export and the
            ' printed report.
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub

    Public Sub New()
        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_SoChiTietHangHoa(o, sec, lg)
        ' ShowDialog blocks until the dialog closes, so any data load in the aaEventFinding
        ' handler finishes before Load runs.
        aaEventFinding.ShowDialog()
    End Sub
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        aaEventFinding = New S10F_BELTEVIK_SoChiTietHangHoa(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Shortcuts act only when the matching button is both enabled and visible, so a key press
        ' cannot reach a disabled or hidden action.
        If e.KeyCode = Keys.F6 Then If Me.btnF6.Enabled And Me.btnF6.Visible Then btnF6_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F8 Then If Me.btnF8.Enabled And Me.btnF8.Visible Then btnF8_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F9 Then If Me.btnF9.Enabled And Me.btnF9.Visible Then btnF9_Click(Nothing, Nothing)
    End Sub

    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' Works on a copy of dtDuLieu, so the grid's total row is not exported; an empty
            ' result exits before Excel is started.
            dtExcel = dtDuLieu.Copy()
            dtCompany = GetCompanyInfo()
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_SoChiTietHangHoa.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_SoChiTietHangHoa.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.ApplicationClass
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)
            Dim i As Integer
            Dim Rowindex As Integer = 0
            Rowindex = 7
            ' Only count - 2 rows are inserted, at index 8, so the template rows from index 7 plus
            ' the inserted ones cover the data; for example, 5 rows insert 3 and the data fills
            ' rows 7 to 11.
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, Rowindex + 1, dtExcel.Rows.Count - 2)
            End If

            For i = 0 To dtExcel.Rows.Count - 1 Step 1
                ' Column 0 gets a 1-based sequence number, and the DataRow's fields are written
                ' from column 1 onward.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, CStr(i + 1), Rowindex, 0, isNhayDoiMau:=False, SetRowHeight:=False, iFont:=10, isTextAlign:=isTextAlign.TextAlign_Center, autoROWHEIGHT:=False, newFormat:=True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), Rowindex, 1, isNhayDoiMau:=False, SetRowHeight:=False, iFont:=10, isTextAlign:=isTextAlign.TextAlign_Left, autoROWHEIGHT:=False, newFormat:=True)
                Rowindex += 1
            Next
            ' Header cells sit at fixed positions: the date range goes in row 4, and the company
            ' name, address and phone go in rows 0 to 2 of column 0.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, isNhayDoiMau:=False, SetRowHeight:=False, iFont:=10, isTextAlign:=isTextAlign.TextAlign_Right, autoROWHEIGHT:=False, newFormat:=True)
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, isNhayDoiMau:=False, SetRowHeight:=False, iFont:=11, isTextAlign:=isTextAlign.TextAlign_Left, autoROWHEIGHT:=False, newFormat:=True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, isNhayDoiMau:=True, SetRowHeight:=False, iFont:=11, isTextAlign:=isTextAlign.TextAlign_Left, autoROWHEIGHT:=False, newFormat:=True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, isNhayDoiMau:=True, SetRowHeight:=False, iFont:=11, isTextAlign:=isTextAlign.TextAlign_Left, autoROWHEIGHT:=False, newFormat:=True)
            End If
            ' Excel is released before the Data folder is cleared; a failed deletion is ignored so
            ' it cannot turn a finished export into an error.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try '------Kill file excel
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' The exporter is destroyed only when one exists, so Excel is not left open after a
            ' failure partway through.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        ' A value of 1 only sets the flag; the form is closed through Load as described above.
        If bFind = 1 Then fClose = True
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaHang = MaHang
                strMaKho = MaKho
                ' GetList rethrows on failure and lands in the catch below. While still inside the
                ' constructor the form is not visible yet, so the closing is left to Load through
                ' fClose.
                dtDuLieu = GetList()

                ' Copied so the total row that DoDLVaoLuoi appends never enters dtDuLieu.
                dtFind = dtDuLieu.Copy()
                DoDLVaoLuoi()
            Catch ex As Exception
                fClose = True
                If Me.Visible Then Me.Close()
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' Does nothing if the criteria dialog is already open; otherwise a new non-modal dialog is
        ' shown and its event reloads this form.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        aaEventFinding = New S10F_BELTEVIK_SoChiTietHangHoa(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub
    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BC_SoChiTietHangHoa", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            ' Dates are passed as text produced by DateForSQL, and lg is passed as @lang.
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKho", SqlDbType.NVarChar, strMaKho)
            o.Add_MyParametersCommand("@MaHang", SqlDbType.NVarChar, strMaHang)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' The message is shown here, then the exception is rethrown so the event handler can
            ' close the form.
            Throw ex
        End Try
    End Function
    Private Sub FormatGrid()
        Try
            SetFormatGrid(g, "S10F_BC_SoChiTietHangHoa.g", o, lg) ' Load Format Grid
            For i As Integer = 1 To g.Cols.Count - 1
                ' Column 0 is skipped; any column whose saved width is from 0 up to 2 is hidden.
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then g.Cols(i).Visible = False
            Next
            ' When data exists, DoDLVaoLuoi has appended the total row, which is therefore the
            ' grid's last row and gets the bold red on moccasin style across all non-fixed
            ' columns.
            If dtFind.Rows.Count > 0 Then
                Dim st As C1.Win.C1FlexGrid.CellStyle
                st = g.Styles.Add("st")
                st.BackColor = Color.Moccasin
                st.ForeColor = Color.Red
                st.Font = New Font("Arial", 10, FontStyle.Bold)
                For c As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, c, st)
                Next
            End If
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    Private Sub DoDLVaoLuoi()
        Try
            ' A total row is added only when there is data. Its label goes in MaHang and depends
            ' on whether lg is "v", compared case-insensitively.
            If dtFind.Rows.Count > 0 Then
                Dim r As DataRow = dtFind.NewRow
                If lg.ToLower = "v".ToLower Then
                    r("MaHang") = "TỔNG CỘNG:"
                Else
                    r("MaHang") = "TOTAL:"
                End If
                ' The sums are computed before the row is added, so the total row is not counted
                ' into itself.
                r("SLDK") = Sum_Col(dtFind, "SLDK")
                r("TienDK") = Sum_Col(dtFind, "TienDK")
                r("SLNhap") = Sum_Col(dtFind, "SLNhap")
                r("TienNhap") = Sum_Col(dtFind, "TienNhap")
                r("SLXuat") = Sum_Col(dtFind, "SLXuat")
                r("TienXuat") = Sum_Col(dtFind, "TienXuat")
                r("SLTon") = Sum_Col(dtFind, "SLTon")
                r("TienTon") = Sum_Col(dtFind, "TienTon")
                dtFind.Rows.Add(r)
            End If
            ' Redraw stays off while binding and formatting; the catch turns it back on so the
            ' grid is not left frozen after an error.
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            ' Puts the grid editor on row 1, column 1 once rows exist.
            If dtFind.Rows.Count > 0 Then g.StartEditing(1, 1, ControlChars.NullChar)
        Catch ex As Exception
            g.Redraw = True
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a DataSet of four named tables: the company info, a copy of dtDuLieu without the
    ''' total row, a one-row date range, and the date and number formats. It then opens the shared
    ''' report form with the report name.
    ''' </summary>
    Private Sub PrintBC()
        Try
            Dim myTB As New DataTable
            Dim myDs As New DataSet
            Dim myRow As DataRow
            Dim myThamSo As DataRow
            Dim dtCom As DataTable = GetCompanyInfo()
            dtCom.TableName = "dtCompany"
            Dim dtDuLieuIn As DataTable = dtDuLieu.Copy
            dtDuLieuIn.TableName = "dtInfo"
            myTB.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            myTB.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            myRow = myTB.NewRow()
            myRow("TuNgay") = dTuNgay
            myRow("DenNgay") = dDenNgay
            myTB.Rows.Add(myRow)
            ' Table names are set before the tables are added, so the DataSet holds them under
            ' these names.
            myTB.TableName = "dtFind"

            Dim dt As New DataTable
            dt.Columns.Add("FormatDate")
            dt.Columns.Add("FormatNumReport")
            myThamSo = dt.NewRow()
            myThamSo("FormatDate") = FormatDate
            myThamSo("FormatNumReport") = formatNumReport
            dt.Rows.Add(myThamSo)
            dt.TableName = "ThamSo"

            myDs.Tables.Add(dtCom)
            myDs.Tables.Add(dtDuLieuIn)
            myDs.Tables.Add(myTB)
            myDs.Tables.Add(dt)

            Dim f As POSReport.frmReport
            f = New POSReport.frmReport(myDs, "S10F_BC_SoChiTietHangHoa", o, lg)
            f.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

End Class
