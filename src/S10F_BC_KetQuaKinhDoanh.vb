' Shows business results for a date range in a grid, and can export them to Excel or print them.
' Each constructor opens a criteria dialog modally, and that dialog reports back through
' aaEventFinding. A value of 1 marks the form for closing; a value of 0 stores the dates, runs the
' stored procedure and binds the grid. Load then applies permissions, closes the form if it was
' flagged and reads the format settings. F6, F8 and F9 reuse the shared dTuNgay, dDenNgay and
' dtDuLieu to search again, export and print.
Imports POSReport
Public Class S10F_BC_KetQuaKinhDoanh

#Region "khai bao bien"
    ''' <summary>
    ''' Criteria dialog; a new instance is created in each constructor and again in btnF6_Click, and
    ''' its event feeds the dates and the data into this form.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_KetQuaKinhDoanh
    Dim sec As sg_Sercurity.sg_Sercurity
    ''' <summary>
    ''' Date range of the last successful search, reused by the Excel header and by the printed
    ''' report.
    ''' </summary>
    Dim dTuNgay, dDenNgay As Date
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set when the dialog cancels or loading fails before the window handle exists, so Load closes
    ''' the form once it is shown.
    ''' </summary>
    Dim fClose As Boolean = False
    ''' <summary>
    ''' Raw result of the stored procedure; dtFind is a copy of it bound to the grid, and export and
    ''' print take their own copies.
    ''' </summary>
    Dim dtDuLieu As DataTable
#End Region

    ''' <summary>
    ''' Persists the current column layout under the same key that FormatGrid reads back.
    ''' </summary>
    Private Sub S10F_BC_KetQuaKinhDoanh_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.aaSaveFormatGrids
        sys_Utility.sys_Utility.SaveFormatGrid(g, "S10F_BC_KetQuaKinhDoanh.g")
    End Sub
    Private Sub S10F_BC_KetQuaKinhDoanh_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            ' Closing here still lets the rest of this handler run, because Close does not exit
            ' the method.
            If fClose = True Then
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
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity()
        ' The parameterless constructor builds its own connection and uses language "v" before
        ' asking for criteria.
        lg = "v"
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_KetQuaKinhDoanh(o, sec, lg)
        aaEventFinding.ShowDialog()
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        aaEventFinding = New S10F_BELTEVIK_KetQuaKinhDoanh(o, sec, lg)
        ' Blocks until the dialog closes; its event may fire during this call, before the form has
        ' a handle.
        aaEventFinding.ShowDialog()
    End Sub

    ''' <summary>
    ''' F6, F8 and F9 act as shortcuts for their buttons, and only when that button is both enabled
    ''' and visible.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F6 Then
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

    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            Dim i, t As Integer
            ' Fails with an exception, caught below, if no search has filled dtDuLieu yet.
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()

            ' An empty result ends the export before Excel is started, so no workbook is created.
            If dtExcel.Rows.Count = 0 Then Exit Sub 'Kg co du lieu de in thi thoat
            Me.Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_KetQuaKinhDoanh.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_KetQuaKinhDoanh.xls"

            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)
            t = 0

            ' Data rows start at row 7 of the template.
            t = 7
            ' The template holds two data rows, so extra rows are inserted from row 8. For
            ' example, 5 rows insert 3 rows; 2 or fewer insert none.
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, t + 1, dtExcel.Rows.Count - 2, 1)
            End If
            For i = 0 To dtExcel.Rows.Count - 1
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), t, 0, -1, -1, False, False, 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left, 0, False, 1)
                t = t + 1
            Next

            ' Writes the date range, formatted day/month/year, right-aligned into row 4.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, -1, -1, False, False, 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right, 0, False, 1)

            ' Company name, address and phone go into rows 0 to 2, and only when company info
            ' exists.
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, 0, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, 2, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center, , True)
            End If

            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try
                ' Failure to clear the temporary Data folder is ignored, because the export has
                ' already finished.
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception

            End Try
            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Releases Excel on error only if the exporter was created, because tmp may still be
            ' Nothing.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub
    ''' <summary>
    ''' bFind 1 means close the form and bFind 0 means search; any other value does nothing.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        If bFind = 1 Then
            fClose = True
        End If

        If bFind = 0 Then
            Try

                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()

            Catch ex As Exception
                ' When no window exists yet, for example during ShowDialog in the constructor,
                ' Close cannot run, so the flag defers the close to Load.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' Stops if KichHoatTieuChiDangMo returns True for the current dialog; otherwise a new
        ' criteria dialog opens without blocking.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        aaEventFinding = New S10F_BELTEVIK_KetQuaKinhDoanh(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub

    ''' <summary>
    ''' Dates are sent as NVarChar text from DateForSQL together with the language code. After
    ''' showing the message, the exception is rethrown, so the search handler's catch closes the
    ''' form.
    ''' </summary>
    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BC_KetQuaKinhDoanh", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Throw ex
        End Try
    End Function
    Private Sub FormatGrid()
        Try
            Dim i As Integer

            ' Restores the saved layout first, so the hiding and alignment below override it.
            sys_Utility.sys_Utility.SetFormatGrid(g, "S10F_BC_KetQuaKinhDoanh.g", o, lg)

            ' Columns with a saved width of 0 to 2 are hidden; negative widths stay visible.
            For i = 1 To g.Cols.Count - 1
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then
                    g.Cols(i).Visible = False
                End If
            Next
            g.Cols(0).Visible = False
            g.Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
            g.Cols(3).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    Private Sub DoDLVaoLuoi()

        Try
            ' Redraw is turned off while rebinding and formatting, and both paths turn it back on.
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()

            g.Redraw = True

        Catch ex As Exception
            g.Redraw = True
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    Private Sub PrintBC()
        Try
            ' Builds a DataSet with four named tables: company info, a copy of the data, the date
            ' range and the format settings. It passes them to the report viewer under the report
            ' key.
            Dim ds As New DataSet
            Dim dtCompany As DataTable = GetCompanyInfo() : dtCompany.TableName = "dtCompany"
            Dim dtInfo As DataTable = dtDuLieu.Copy : dtInfo.TableName = "dtInfo"
            Dim drs As DataRow

            ' A local table that hides the field of the same name; it carries the one-row date
            ' range.
            Dim dtFind As New DataTable
            dtFind.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dtFind.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            drs = dtFind.NewRow
            drs("TuNgay") = dTuNgay
            drs("DenNgay") = dDenNgay
            dtFind.Rows.Add(drs)
            dtFind.TableName = "dtFind"


            Dim dtThamSo As New DataTable
            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")
            drs = dtThamSo.NewRow
            drs("FormatDate") = FormatDate
            drs("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(drs)
            dtThamSo.TableName = "ThamSo"

            ds.Tables.Add(dtCompany)
            ds.Tables.Add(dtInfo)
            ds.Tables.Add(dtFind)
            ds.Tables.Add(dtThamSo)
            Dim rpt As New POSReport.frmReport(ds, "S10F_BC_KetQuaKinhDoanh", o, lg)
            rpt.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

End Class
