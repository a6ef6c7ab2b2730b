' Shows a grid of records for a date range and a MaPhi code, with Excel export (F8), a printed
' report (F9) and a way to reopen the criteria form (F6). Each constructor opens
' S10F_BELTEVIK_BKChungTuTheoMaPhi modally, and that form raises aaEventFinding with the chosen
' values. The handler loads rows through a stored procedure into dtDuLieu, copies them to dtFind
' and binds the grid. Export and print both read dtDuLieu. If the criteria form is cancelled or
' loading fails before the form has a window, fClose is set and Load closes the form.
Imports sys_ConData
Imports sg_Sercurity
Imports sg_Controls
Imports sys_Utility
Imports sys_InheritsForm
Imports C1.Win.C1FlexGrid


Public Class S10F_BC_BKChungTuTheoMaPhi
    Inherits Template_4
    ''' <summary>
    ''' Declared WithEvents, so assigning a new criteria form here in btnF6_Click moves the
    ''' aaEventFinding handler onto that new instance.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_BKChungTuTheoMaPhi
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim dTuNgay, dDenNgay As DateTime
    Dim strMaPhi As String
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set when the criteria form reports bFind = 1 or loading fails before the window exists. Load
    ''' reads it and closes the form.
    ''' </summary>
    Dim fClose As Boolean = False
    ''' <summary>
    ''' The raw query result, which export and print copy. dtFind is a second copy that is bound to
    ''' the grid, so the grid's totals row never reaches dtDuLieu.
    ''' </summary>
    Dim dtDuLieu As DataTable

    Private Sub S10F_BC_BKChungTuTheoMaPhi_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.aaSaveFormatGrids
        SaveFormatGrid(g, "S10F_BC_BKChungTuTheoMaPhi.g")
    End Sub

    ''' <summary>
    ''' The security object is rebuilt here with strUser, which the default constructor never sets,
    ''' before permissions are applied. The three format values are then read from system parameters
    ''' for the export and the report.
    ''' </summary>
    Private Sub S10F_BC_BKChungTuTheoMaPhi_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            ' Checked only after permissions are applied. It closes a form whose criteria form was
            ' cancelled or whose data failed to load during the constructor.
            If fClose Then Close()
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            MsgBox("Lỗi: " & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
            Exit Sub

        End Try
    End Sub

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        sec = New sg_Sercurity.sg_Sercurity
        ' This parameterless path fixes the language to "v" and creates its own connection object,
        ' so only the second constructor carries a user name.
        lg = "v"
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_BKChungTuTheoMaPhi(o, sec, lg)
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
        ' ShowDialog blocks inside the constructor. The aaEventFinding handler therefore runs
        ' before the form has a window handle.
        aaEventFinding = New S10F_BELTEVIK_BKChungTuTheoMaPhi(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    ''' <summary>
    ''' Shortcut keys act only when the matching button is enabled and visible, so hidden or
    ''' disabled buttons also block their keys.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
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
            dtExcel = dtDuLieu.Copy

            dtCompany = GetCompanyInfo()

            ' With no rows, nothing is written and no Excel instance is started.
            If dtExcel.Rows.Count = 0 Then Exit Sub

            Cursor = Cursors.WaitCursor

            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_BKChungTuTheoMaPhi.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_BKChungTuTheoMaPhi.xls"

            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.ApplicationClass

            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)

            Dim d As Integer = 0

            ' Data starts at sheet row offset 8. When there are more than two rows, Count - 2
            ' extra rows are inserted below offset 9. For example, 5 rows insert 3 rows, which
            ' suggests the template already holds two data rows.
            d = 8
            Dim r As Integer
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, d + 1, dtExcel.Rows.Count - 2, 1)
            End If

            ' For each record, the sequence number r + 1 is written first and then the record's
            ' values, and d moves down one row.
            For r = 0 To dtExcel.Rows.Count - 1
                tmp.XuatDuLieu(oExcel, wBook, wSheets, r + 1, d, 0, , , , , 10, 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(r), d, 1, , , , , 10, 1)
                d += 1
            Next

            ' The date range line goes at offset 4 in dd/MM/yyyy form. The company name, address
            ' and phone fill offsets 0 to 2 only when company info exists.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , , , 10, 3)

            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, 0, 1, , , , 1, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, 1, , , , 2, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, 2, 1, , , , 2, , True)
            End If
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            ' Failures while clearing the temporary Data folder are swallowed, so a locked file
            ' does not turn a finished export into an error.
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception

            End Try

            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            ' Releases Excel objects left open by a failure partway through the export.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            System.Windows.Forms.MessageBox.Show("Lỗi: " & vbNewLine & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    ''' <summary>
    ''' bFind = 1 means the criteria form was closed without a search. bFind = 0 runs the search.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As System.DateTime, ByVal DenNgay As System.DateTime, _
    ByVal MaPhi As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding

        If bFind = 1 Then fClose = True
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaPhi = MaPhi
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()
            Catch ex As Exception
                ' During the constructor the form has no window yet, so Close cannot be used.
                ' Setting fClose defers the close to Load.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
                Exit Sub
            End Try
        End If

    End Sub

    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' When KichHoatTieuChiDangMo returns True the handler stops. Otherwise a new criteria form
        ' opens modelessly, built with 2 as an extra first argument.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        aaEventFinding = New S10F_BELTEVIK_BKChungTuTheoMaPhi(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub

    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BC_BKChungTuTheoMaPhi", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            ' Both dates are sent as NVarChar text built by DateForSQL rather than as date
            ' parameters.
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaPhi", SqlDbType.NVarChar, strMaPhi)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)

            Return o.ExecCommand_ReturnTable(o.Get_NewCommand)
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' Rethrows after showing the message, so the aaEventFinding handler also closes the
            ' form.
            Throw ex
        End Try
    End Function

    Private Sub FormatGrid()
        Try

            SetFormatGrid(g, "S10F_BC_BKChungTuTheoMaPhi.g", o, lg)
            Dim ic As Integer

            ' Column 0 is skipped. A column with a saved width of 0 to 2 is hidden, while a
            ' negative width does not satisfy the test and stays visible.
            For ic = 1 To g.Cols.Count - 1
                If g.Cols(ic).Width >= 0 And g.Cols(ic).Width < 3 Then g.Cols(ic).Visible = False
            Next

        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    Private Sub DoDLVaoLuoi()
        Try
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()

            g.Redraw = True
            ' A totals row is added only when there is data. It holds the sum of TongTien over
            ' dtFind and a label in the SoCT column.
            If dtFind.Rows.Count > 0 Then
                g.Rows.Insert(g.Rows.Count)
                g(g.Rows.Count - 1, "TongTien") = Sum_Col(dtFind, "TongTien")

                ' Compares case-insensitively, so both "v" and "V" give the Vietnamese label.
                If lg.ToLower = "V".ToLower Then
                    g(g.Rows.Count - 1, "SoCT") = "TỔNG CỘNG:"

                Else
                    g(g.Rows.Count - 1, "SoCT") = "TOTAL:"

                End If

                Dim ss As CellStyle = g.Styles.Add("st")
                ss.BackColor = Color.Moccasin
                ss.ForeColor = Color.Red
                ss.Font = New Font("Arial", 10, FontStyle.Bold)
                Dim i As Integer
                ' The highlight style is applied from the first non-fixed column to the last,
                ' covering every data cell of the totals row.
                For i = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, i, ss)
                Next i
                g.StartEditing(1, 1)
            End If
        Catch ex As Exception
            g.Redraw = True
            MsgBox("Không hiển thị được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")

        End Try
    End Sub

    ''' <summary>
    ''' Builds a DataSet of company info, a copy of dtDuLieu, the date range and the format
    ''' settings, then passes it to POSReport.frmReport under the report name
    ''' S10F_BC_BKChungTuTheoMaPhi.
    ''' </summary>
    Private Sub PrintBC()
        Try

            Dim dtFilter, dtDataReport, dtCompany As DataTable
            Dim dsReport As DataSet
            dtFilter = New DataTable

            Dim dr, dr1 As DataRow


            dsReport = New DataSet

            dtCompany = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"

            ' A copy is added so that dtDuLieu itself never joins dsReport. In ADO.NET a DataTable
            ' can belong to only one DataSet.
            dtDataReport = dtDuLieu.Copy
            dtDataReport.TableName = "dtInfo"

            dtFilter.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dtFilter.Columns.Add("DenNgay", Type.GetType("System.DateTime"))

            dr = dtFilter.NewRow

            dr("TuNgay") = dTuNgay
            dr("DenNgay") = dDenNgay

            dtFilter.Rows.Add(dr)

            dtFilter.TableName = "dtFind"

            Dim dtFormat As New DataTable
            dtFormat.Columns.Add("FormatDate")
            dtFormat.Columns.Add("FormatNumReport")

            dr1 = dtFormat.NewRow


            dr1("FormatDate") = FormatDate
            dr1("FormatNumReport") = formatNumReport

            dtFormat.Rows.Add(dr1)
            dtFormat.TableName = "ThamSo"

            ' The tables are added under the names set above (dtCompany, dtInfo, dtFind, ThamSo),
            ' and inside dsReport they are told apart by those names.
            dsReport.Tables.Add(dtCompany)
            dsReport.Tables.Add(dtDataReport)
            dsReport.Tables.Add(dtFilter)
            dsReport.Tables.Add(dtFormat)

            Dim fShowReports As New POSReport.frmReport(dsReport, "S10F_BC_BKChungTuTheoMaPhi", o, lg)
            fShowReports.Show()
        Catch ex As Exception
            MsgBox("Không in được báo cáo." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")

        End Try
    End Sub
End Class
