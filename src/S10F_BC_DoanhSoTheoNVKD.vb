''' <summary>
''' Shows per-employee figures for a date range, which the user can view in a grid, export to an
''' Excel template or send to a report viewer. Each constructor opens the criteria dialog modally,
''' and its aaEventFinding event stores the dates and employee code, runs GetList and binds the rows
''' through DoDLVaoLuoi. dtDuLieu keeps the raw query rows for export and printing, while dtFind is
''' a copy that gets an extra totals row for display. fClose carries a cancel or a load failure from
''' the dialog to Load, which closes the form after permissions are applied.
''' </summary>
Public Class S10F_BC_DoanhSoTheoNVKD

    ' Declare
    Dim sec As sg_Sercurity.sg_Sercurity

    Dim dTuNgay As Date
    Dim dDenNgay As Date
    Dim strMaNV As String
    Dim strSoPhieu As String
    Dim strSoHoaDon As String
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set when the criteria dialog reports a cancel or loading fails before the window exists, so
    ''' that Load can close the form.
    ''' </summary>
    Dim fClose As Boolean = False
    Dim dtDuLieu As DataTable

    Private WithEvents aaEventFinding As S10F_BELTEVIK_DoanhSoTheoNVKD
    ' Event Format Grid
    Private Sub S10F_BC_DoanhSoTheoNVKD_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.aaSaveFormatGrids
        ' Saves the grid layout under the same key that FormatGrid reads back with SetFormatGrid.
        sys_Utility.sys_Utility.SaveFormatGrid(g, "S10F_BC_DoanhSoTheoNVKD.g")
    End Sub

    ' Load Form
    Private Sub S10F_BC_DoanhSoTheoNVKD_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try  ' Set Permision
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            ' Checked after permissions are set, so a form whose criteria dialog was cancelled
            ' during construction closes here instead of showing.
            If fClose Then Me.Close()
            ' dm2 is created only on first use and is then reused for the three system parameters
            ' read below.
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()

        End Try
    End Sub

    Sub New()
        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity()
        ' Without arguments the form runs with language "v", a fresh connection object and no user
        ' name assigned.
        lg = "v"
        o = New sys_ConData.sys_ConData()
        aaEventFinding = New S10F_BELTEVIK_DoanhSoTheoNVKD(o, sec, lg)
        ' ShowDialog blocks until the criteria dialog closes, so any aaEventFinding raised
        ' meanwhile runs before this form's window handle exists.
        aaEventFinding.ShowDialog()
    End Sub

    Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        InitializeComponent()

        ' Create Instance 

        sec = objSec
        lg = strLang
        o = objData
        strUser = User

        aaEventFinding = New S10F_BELTEVIK_DoanhSoTheoNVKD(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    ' Handle KeyDown
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Each function key runs its button's handler only while that button is enabled and
        ' visible, so a permission that disables or hides a button also blocks its shortcut.
        If e.KeyCode = Keys.F6 Then
            If btnF6.Enabled = True And btnF6.Visible = True Then btnF6_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.F8 Then
            If btnF8.Enabled = True And btnF8.Visible = True Then btnF8_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.F9 Then
            If btnF9.Enabled = True And btnF9.Visible = True Then btnF9_Click(Nothing, Nothing)
        End If
    End Sub

    ' Add Event Click Function Button
    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Dim iRow, i As Integer
        Try
            ' Works on a copy of dtDuLieu, which holds the raw rows without the totals row that
            ' DoDLVaoLuoi adds to dtFind.
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            ' An empty result exports nothing and leaves the cursor unchanged.
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_DoanhSoTheoNVKD.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_DoanhSoTheoNVKD.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.ApplicationClass
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)
            iRow = 0
            iRow = 7
            ' Rows are inserted only beyond two, as count minus two after row 8; for 5 rows, 3
            ' rows are inserted and the data fills sheet rows 7 to 11.
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, iRow + 1, dtExcel.Rows.Count - 2, 1)
            End If
            For i = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets a 1-based sequence number, and the DataRow fills the columns from
                ' 1 onward.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (i + 1).ToString, iRow, 0, -1, -1, False, False, 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left, 0, False, 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), iRow, 1, -1, -1, False, False, 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left, 0, False, 1)
                iRow = iRow + 1
            Next
            ' The date range goes to row 4, right aligned, in a fixed day/month/year format rather
            ' than FormatDate.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, -1, -1, False, False, 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right, 0, False, 1)
            ' Company name, address and phone fill rows 0 to 2 only when the company info has a
            ' row.
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, 0, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, 2, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center, , True)
            End If
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            ' Clearing the Data folder is best effort, and a failure here is ignored so the export
            ' still finishes normally.
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Releases the Excel objects on failure, but only if an exporter object exists.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnF9.Click
        Call PrintBC()
    End Sub

    ''' <summary>
    ''' A bFind of 1 marks the form to close and 0 loads data, while any other value does nothing.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal NhanVien As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        If bFind = 1 Then
            fClose = True
        End If
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaNV = NhanVien
                dtDuLieu = GetList()
                ' dtFind is a separate copy, so the totals row added for the grid never reaches
                ' dtDuLieu, which export and print use.
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()
            Catch ex As Exception
                ' While the handle does not exist yet, as during the constructor's modal dialog,
                ' the form only records fClose for Load to act on.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    ' Find
    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' The reopened criteria dialog is modeless and raises the same event, so a new search
        ' replaces the grid contents.
        aaEventFinding = New S10F_BELTEVIK_DoanhSoTheoNVKD(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub

    ' Xu ly du lieu
    Private Function GetList() As System.Data.DataTable
        Try
            o.Add_NewCommand("S10S_BC_DoanhSoTheoNVKD", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            ' Dates are sent as NVarChar strings built by DateForSQL, not as date parameters.
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaNV", SqlDbType.NVarChar, strMaNV)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand())
            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' Rethrown after the message so that the event handler's catch can close the form.
            Throw ex
        End Try
    End Function

    Private Sub FormatGrid()
        Try
            sys_Utility.sys_Utility.SetFormatGrid(g, "S10F_BC_DoanhSoTheoNVKD.g", o, lg)
            For i As Integer = 1 To g.Cols.Count - 1
                ' Columns whose saved width is 0 to 2 are hidden, and column 0 is never checked.
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then
                    g.Cols(i).Visible = False
                End If
            Next

            ' Styles the last grid row as the totals row, which relies on DoDLVaoLuoi having
            ' appended it last to dtFind.
            If dtFind.Rows.Count > 0 Then
                Dim st As C1.Win.C1FlexGrid.CellStyle = g.Styles.Add("st")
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

            ' No totals row is added for an empty result, so FormatGrid then skips the highlight
            ' as well.
            If dtFind.Rows.Count > 0 Then
                Dim dr As DataRow
                dr = dtFind.NewRow()
                ' "v" in any letter case gives the Vietnamese label, and any other language gives
                ' the English one.
                If lg.ToLower = "v".ToLower Then
                    dr("MaNV") = "TỔNG CỘNG:"
                Else
                    dr("MaNV") = "TOTAL:"
                End If
                ' Sums are taken before the totals row is added, so that row is not counted in its
                ' own totals.
                dr("ChiTieu") = sys_Utility.sys_Utility.Sum_Col(dtFind, "ChiTieu")
                dr("DoanhSoBan") = sys_Utility.sys_Utility.Sum_Col(dtFind, "DoanhSoBan")
                dr("DoanhSoThuc") = sys_Utility.sys_Utility.Sum_Col(dtFind, "DoanhSoThuc")
                dr("GiamTru") = sys_Utility.sys_Utility.Sum_Col(dtFind, "GiamTru")
                dr("TongCong") = sys_Utility.sys_Utility.Sum_Col(dtFind, "TongCong")
                dtFind.Rows.Add(dr)
            End If
            ' Redraw is turned off during binding and formatting, and the catch turns it back on
            ' so the grid never stays frozen after an error.
            g.Redraw = False
            g.DataSource = dtFind
            Call FormatGrid()
            g.Redraw = True
            If dtFind.Rows.Count > 0 Then g.StartEditing(1, 1)

        Catch ex As Exception
            g.Redraw = True
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    Private Sub PrintBC()
        Try ' Truyen du lieu
            Dim dr, dtNewRow As DataRow
            Dim ds As System.Data.DataSet
            Dim dtinfo, dtFind_Temp, dtThamSo As DataTable
            Dim dtCopy As DataTable
            dtFind_Temp = New DataTable
            ds = New DataSet
            dtinfo = mdlBaoCao.GetCompanyInfo
            dtinfo.TableName = "dtCompany"
            ' The report gets dtDuLieu's rows, without the grid's totals row.
            dtCopy = dtDuLieu.Copy
            dtCopy.TableName = "dtInfo"

            ' A single-row table carries the searched date range to the report.
            dtFind_Temp.Columns.Add("TuNgay", System.Type.GetType("System.DateTime"))
            dtFind_Temp.Columns.Add("DenNgay", System.Type.GetType("System.DateTime"))
           
            ''Đưa dữ liệu từ biến public vào các table tạm để truyền đi
            dr = dtFind_Temp.NewRow()
            dr("TuNgay") = dTuNgay
            dr("DenNgay") = dDenNgay
            dtFind_Temp.Rows.Add(dr)
            dtFind_Temp.TableName = "dtFind"

            ' The format settings read in Load travel to the report as one row.
            dtThamSo = New DataTable
            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")
            dtNewRow = dtThamSo.NewRow()
            dtNewRow("FormatDate") = FormatDate
            dtNewRow("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(dtNewRow)
            dtThamSo.TableName = "ThamSo"
            ' The report receives four tables, named dtCompany, dtInfo, dtFind and ThamSo.
            ds.Tables.Add(dtinfo)
            ds.Tables.Add(dtCopy)
            ds.Tables.Add(dtFind_Temp)
            ds.Tables.Add(dtThamSo)

            ' Shown modelessly, so the grid form stays usable while the report is open.
            Dim frm As New POSReport.frmReport(ds, "S10F_BC_DoanhSoTheoNVKD", o, lg)
            frm.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
End Class
