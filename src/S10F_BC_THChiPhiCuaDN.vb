' Shows a fee summary for a date range and a fee code (MaPhi). It fills a grid, and it can export
' the data to an Excel template or pass it to a report viewer. Each constructor opens the criteria
' dialog modally before the form loads. That dialog raises aaEventFinding, and the handler either
' loads the data or sets fClose so that Load closes the form. GetList calls a stored procedure,
' and its result is kept in dtDuLieu. The grid is bound to a copy, dtFind, and gets a total row
' added on top. Export (F8) and print (F9) both read dtDuLieu.
Imports sys_ConData
Imports sys_Utility
Imports sys_ExportExcel

Public Class S10F_BC_THChiPhiCuaDN
    Inherits sys_InheritsForm.Template_4
    ''' <summary>
    ''' Criteria dialog whose event drives every data load. F6 replaces it with a new instance.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_THChiPhiCuaDN
    Dim sec As sg_Sercurity.sg_Sercurity
    ''' <summary>
    ''' Set by the criteria event, then used as procedure parameters and in the period line of the
    ''' Excel export and the printed report.
    ''' </summary>
    Dim dTuNgay, dDenNgay As Date
    Dim strMaPhi As String
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set when the dialog reports bFind = 1, or when loading fails before the window handle
    ''' exists. Load checks it and closes the form.
    ''' </summary>
    Dim fClose As Boolean = False
    Dim dtDuLieu As DataTable

#Region "Saved Format Grids"
    ''' <summary>
    ''' Saves the grid layout under the same key that FormatGrid passes to SetFormatGrid, so saved
    ''' layouts are restored on the next load.
    ''' </summary>
    Private Sub S10F_BC_THChiPhiCuaDN_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        SaveFormatGrid(g, "S10F_BC_THChiPhiCuaDN.g")
    End Sub
#End Region

#Region "Form Level"

#Region "New & Dispose"
    ''' <summary>
    ''' Builds its own connection and security objects with language "v". The modal dialog runs, and
    ''' may already have loaded data, before Load fires.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity()
        lg = "v"
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_THChiPhiCuaDN(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    ''' <summary>
    ''' Reuses the caller's connection and language. The user name is kept because Load rebuilds the
    ''' security object with it.
    ''' </summary>
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        MyBase.New()
        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        aaEventFinding = New S10F_BELTEVIK_THChiPhiCuaDN(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

#End Region

#Region "/*------------------------------------ Sự kiện Form--------------------------------*/"

    Private Sub S10F_BC_THChiPhiCuaDN_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Replaces the security object from the constructor with one built from the
            ' connection, user and language, then applies captions and permissions to the
            ' controls.
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            If fClose Then
                Close()
            End If
            ' dm2 is created only if it does not exist yet. It supplies the date and number
            ' formats that the export and print steps use.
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

#Region "/*---------------------------------------------SỰ KIỆN NÚT NHẤN-----------------------------*/"

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Each F-key runs its button handler only while that button is both enabled and visible.
        If e.KeyCode = Keys.F6 AndAlso btnF6.Enabled = True And btnF6.Visible = True Then btnF6_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F8 AndAlso btnF8.Enabled = True And btnF8.Visible = True Then btnF8_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F9 AndAlso btnF9.Enabled = True And btnF9.Visible = True Then btnF9_Click(Nothing, Nothing)
    End Sub

    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Dim i As Integer
        Try
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo
            ' An empty result stops here, before any Excel instance is started.
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\" & "S10F_BC_THChiPhiCuaDN.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\" & "S10F_BC_THChiPhiCuaDN.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)
            Dim m As Integer = 0
            ' Data rows start at sheet row 7, and the template provides room for two rows. The
            ' code inserts Count - 2 extra rows below row 8. For example, 5 rows inserts 3, and 1
            ' or 2 rows insert none.
            m = 7
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, m + 1, dtExcel.Rows.Count - 2, 1)
            End If
            For i = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets a 1-based sequence number, and the DataRow's values are written
                ' starting at column 1.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (i + 1).ToString, m, 0)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), m, 1)

                m = m + 1
            Next
            ' Row 4 holds the centred period. Rows 0 to 2 get the company name, address and phone,
            ' but only if company info is found.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center)
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyName"), 0, 0, 0, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_General, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyAddress"), 1, 0, 1, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("Tel"), 2, 0, 2, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left, , True)
            End If
            ' Tears down the template, then empties the Data folder. Errors from the cleanup are
            ' ignored so a finished export is not reported as failed.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try
            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            ' Releases the Excel objects on failure, but only if the exporter was created.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbNewLine & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        Call PrintBC()
    End Sub

    ''' <summary>
    ''' bFind = 1 means close, bFind = 0 means load, and any other value does nothing. On failure,
    ''' the form closes at once if its window exists; otherwise fClose defers the close to Load.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal MaPhi As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        If bFind = 1 Then
            fClose = True
        End If
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaPhi = MaPhi
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy()
                'call function download and fortmat
                DoDLVaoLuoi()
            Catch ex As Exception
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' If KichHoatTieuChiDangMo returns True for the current dialog, no new one is created.
        ' Otherwise a modeless dialog is opened with mode 2, and its event later reloads the grid.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        aaEventFinding = New S10F_BELTEVIK_THChiPhiCuaDN(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub


#End Region

#Region "/*---------------------------------------Function and Sub---------------------------------------------------------*/"

    Private Function GetList() As DataTable
        Try
            ' Dates are sent as NVarChar strings produced by DateForSQL, and the language code
            ' goes along with the fee code. After the message box the error is rethrown, so the
            ' criteria handler's catch block decides whether to close the form.
            o.Add_NewCommand("S10S_BC_THChiPhiCuaDN", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaPhi", SqlDbType.NVarChar, strMaPhi)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dtResult As DataTable
            dtResult = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return dtResult
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Throw ex
        End Try
    End Function

    Private Sub FormatGrid()
        Try
            SetFormatGrid(g, "S10F_BC_THChiPhiCuaDN.g", o, lg)
            Dim i As Integer
            'Ẩn cột có width nhỏ hơn 3
            For i = 1 To g.Cols.Count - 1
                ' The loop starts at column 1, leaving column 0 untouched. Widths 0 to 2 are
                ' hidden; for example, width 2 is hidden, while width -1 or 3 stays visible.
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then g.Cols(i).Visible = False
            Next
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    Private Sub DoDLVaoLuoi()
        Try
            ' do du lieu vao luoi
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            ' The total row is added only when data exists. It is appended last, with the
            ' ThanhTien sum and a label in the MaPhi column: Vietnamese when the language is "v"
            ' in any case, otherwise "TOTAL:".
            If dtFind.Rows.Count > 0 Then
                g.Rows.Insert(g.Rows.Count)
                g(g.Rows.Count - 1, "ThanhTien") = Sum_Col(dtFind, "ThanhTien")
                If lg.ToLower = "V".ToLower Then
                    g(g.Rows.Count - 1, "MaPhi") = "TỔNG CỘNG:"
                Else
                    g(g.Rows.Count - 1, "MaPhi") = "TOTAL:"
                End If
                Dim cs As C1.Win.C1FlexGrid.CellStyle
                cs = g.Styles.Add("st")
                cs.BackColor = Color.Moccasin
                cs.ForeColor = Color.Red
                cs.Font = New Font("Arial", 10, FontStyle.Bold)
                ' The style is applied from the first non-fixed column to the last, so fixed
                ' header columns keep their look.
                For i As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, i, cs)
                Next

                ' Puts the editor on the first data cell after loading.
                g.StartEditing(Row:=1, Col:=1)
            End If
        Catch ex As Exception
            MsgBox("Không đổ được dữ liệu vào lưới." & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    Private Sub PrintBC()
        Try
            ' Builds a DataSet of four named tables: company info as dtCompany, a copy of the
            ' results as dtInfo, a one-row period table as dtFind, and a one-row format table as
            ' ThamSo. The viewer receives them under these names.
            Dim dt As New DataTable
            Dim ds As New DataSet
            Dim dtCompany As DataTable = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"
            Dim tmpdtDuLieu As DataTable = dtDuLieu.Copy
            tmpdtDuLieu.TableName = "dtInfo"
            dt.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dt.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            Dim dr As DataRow
            dr = dt.NewRow
            dr("TuNgay") = dTuNgay
            dr("DenNgay") = dDenNgay
            dt.Rows.Add(dr)
            dt.TableName = "dtFind"

            Dim dtThamSo As New DataTable
            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")

            Dim drThamSo As DataRow
            drThamSo = dtThamSo.NewRow
            drThamSo("FormatDate") = FormatDate
            drThamSo("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(drThamSo)
            dtThamSo.TableName = "ThamSo"

            ds.Tables.Add(dtCompany)
            ds.Tables.Add(tmpdtDuLieu)
            ds.Tables.Add(dt)
            ds.Tables.Add(dtThamSo)

            ' The viewer is shown modeless with the report name, connection and language, so the
            ' summary form stays usable.
            Dim frm As New POSReport.frmReport(ds, "S10F_BC_THChiPhiCuaDN", o, lg)
            frm.Show()
        Catch ex As Exception
            MessageBox.Show("Lỗi: " & vbNewLine & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#End Region

End Class
