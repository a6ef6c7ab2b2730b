' Shows a grid of rows returned by a stored procedure for a date range, with an appended totals
' row, and lets the user export or print them. Both constructors open the criteria dialog modally,
' and its aaEventFinding event fires before Load: it either runs the search and binds the grid or
' sets fClose so Load closes the form. F6 reopens the dialog modelessly to search again, F8 saves
' the grid as an Excel file, and F9 sends the raw rows plus the date range to a report viewer.
Imports C1.Win.C1FlexGrid
Imports sys_Utility.sys_Utility
Imports sg_Controls.sg_Controls
Imports sys_ConData.sys_ConData
Public Class S10F_BCDoanhThuNgay
    ''' <summary>
    ''' Declared WithEvents so that whichever dialog instance is assigned here, including one
    ''' created by F6, raises its search event into this form.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_BCDoanhThuNgay
    Private sec As sg_Sercurity.sg_Sercurity
    ''' <summary>
    ''' Date range of the last successful search, reused by GetList and by PrintBC.
    ''' </summary>
    Dim dTuNgay, dDenNgay As Date
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set while the constructor is still running, when the form has no handle and Close cannot
    ''' work yet, so Load performs the close.
    ''' </summary>
    Dim fClose As Boolean = False

    Private Sub S10F_BCDoanhThuNgay_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        ' The key matches the one FormatGrid passes to SetFormatGrid, so a saved layout is
        ' reloaded on the next bind.
        SaveFormatGrid(g, "S10F_BCDoanhThuNgay.g")
    End Sub

    Private Sub S10F_BCDoanhThuNgay_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            ' Security is applied first, then the deferred close from the search handler takes
            ' effect.
            If fClose = True Then Me.Close()

            ' dm2 is created only once and then reused to read the date and number format
            ' settings.
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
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
        'Khai bao doi tuong Sercurity
        sec = New sg_Sercurity.sg_Sercurity
        'Khai bao ngon ngu soan thao
        lg = "v"
        'Khai bao doi tuong ket noi Data
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_BCDoanhThuNgay(o, sec, lg)
        ' ShowDialog blocks this constructor until the dialog closes, so the grid is already
        ' filled, or fClose set, before Load runs.
        aaEventFinding.ShowDialog()
    End Sub

    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        'Khai bao doi tuong Sercurity
        sec = objSec
        'Khai bao ngon ngu soan thao
        lg = strLang
        'Khai bao doi tuong ket noi Data
        o = objData
        strUser = User
        ' Same flow as the parameterless constructor, but with the caller's connection, security
        ' object, language and user.
        aaEventFinding = New S10F_BELTEVIK_BCDoanhThuNgay(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F6 Then
            ' The handler is run only when the button is enabled and visible, so a button hidden
            ' by permissions also blocks its key.
            If btnF6.Enabled And btnF6.Visible Then btnF6_Click(Nothing, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.F8 Then
            If btnF8.Enabled And btnF8.Visible Then btnF8_Click(Nothing, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.F9 Then
            If btnF9.Enabled And btnF9.Visible Then btnF9_Click(Nothing, Nothing)
            Exit Sub
        End If
    End Sub

   Private Sub btnF8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Dim dt As New DataTable

        Try
            ' The data source is dtFind, so the exported file includes the totals row.
            dt = g.DataSource
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                Exit Sub
            End If
            Dim sf As New System.Windows.Forms.SaveFileDialog
            sf.FilterIndex = 1
            sf.Filter = "File Excel Excel|*.xls"
            sf.DefaultExt = "xls"
            If sf.ShowDialog = DialogResult.Cancel Then Exit Sub


            Me.Cursor = Cursors.WaitCursor
            ' IncludeFixedCells also writes the fixed header cells.
            g.SaveExcel(sf.FileName, "sgData", FileFlags.IncludeFixedCells)
            MessageBox.Show("Đã xuất excel ra đường dẫn:" & sf.FileName)
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show("Lỗi:" & ex.Message)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub


    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        ' Value 1 asks for the form to close, and 0 runs the search; any other value is ignored.
        If bFind = 1 Then fClose = True
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                dtDuLieu = GetList()
                ' dtDuLieu keeps the raw rows for printing, while the copy receives the totals row
                ' for display.
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()
            Catch ex As Exception
                ' When this runs from the constructor, the form has no handle yet, so the flag
                ' defers the close to Load.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' Nothing more is done when the helper reports True.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' Shown modelessly so the grid stays usable, and assigning the WithEvents field connects
        ' its event to the handler above.
        aaEventFinding = New S10F_BELTEVIK_BCDoanhThuNgay(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub
    Dim dtDuLieu As DataTable
    Private Function GetList() As DataTable
        Try
            ' The command is built on the shared connection object: the procedure name, then the
            ' parameters, then execution. The dates go as nvarchar text produced by DateForSQL.
            o.Add_NewCommand("S10S_BC_DoanhThuTheoNgay ", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' The error is rethrown after the message, so the search handler's catch closes the
            ' form.
            Throw ex
        End Try
    End Function

    Private Sub FormatGrid()
        Dim i As Integer
        Dim cs As CellStyle

        Try
            ' dinh dang luoi
            Call SetFormatGrid(g, "S10F_BCDoanhThuNgay.g", o, lg)

            'CHANH DO RONG CUA COT
            For i = 1 To g.Cols.Count - 1
                ' Columns whose saved width is between 0 and 2 are hidden, and negative widths
                ' stay visible.
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then
                    g.Cols(i).Visible = False
                End If

            Next

            'Format dong cuoi
            If dtFind.Rows.Count > 0 Then
                'Create new style.
                cs = g.Styles.Add("st")
                cs.BackColor = Color.Moccasin
                cs.ForeColor = Color.Red
                cs.Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)

                'duyet tung cot
                For i = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, i, cs)
                Next
            End If
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    Private Sub DoDLVaoLuoi()
        Dim i As Integer
        Dim nr As DataRow

        Try
            ' do du lieu vao luoi
            If dtFind.Rows.Count > 0 Then
                ' The totals row is added only when the search returned rows.
                nr = dtFind.NewRow
                If lg.ToLower = "v".ToLower Then
                    nr("NoiDung") = "TỔNG CỘNG:"
                Else
                    nr("NoiDung") = "TOTAL:"
                End If

                Try
                    For i = 0 To dtFind.Columns.Count - 1
                        ' The names are compared case-insensitively, and every column except STTu
                        ' and NoiDung gets Sum_Col's result.
                        If dtFind.Columns(i).ColumnName.ToLower <> "STTu".ToLower And dtFind.Columns(i).ColumnName.ToLower <> "NoiDung".ToLower Then
                            nr(i) = Sum_Col(dtFind, i)
                        End If
                    Next
                Catch ex As Exception
                End Try
                dtFind.Rows.Add(nr)
            End If

            ' Redraw is turned off during binding and formatting, and it is turned back on in the
            ' catch as well.
            g.Redraw = False
            g.DataSource = dtFind

            Call FormatGrid()
            g.Redraw = True
            If dtFind.Rows.Count > 0 Then g.StartEditing(1, 1, ChrW(0))
        Catch ex As Exception
            g.Redraw = True
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    Private Sub PrintBC()
        Try
            Dim dta As New DataTable
            Dim r As DataRow
            Dim ds As DataSet = New DataSet
            Dim dtCompany As DataTable
            dtCompany = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"
            ' The copy comes from dtDuLieu, not dtFind, so the report receives no totals row.
            Dim dtInfo As DataTable = dtDuLieu.Copy()
            dtInfo.TableName = "dtInfo"

            ' A one-row table carries the searched date range to the report.
            dta.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dta.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            r = dta.NewRow
            r("TuNgay") = dTuNgay
            r("DenNgay") = dDenNgay
            dta.Rows.Add(r)
            dta.TableName = "dtFind"

            ds.Tables.Add(dtCompany)
            ds.Tables.Add(dtInfo)
            ds.Tables.Add(dta)

            ' The report gets three tables, named dtCompany, dtInfo and dtFind.
            Dim frm As POSReport.frmReport = New POSReport.frmReport(ds, "S10F_BC_CongNoPhaiTraChoNCC", o, lg)
            frm.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try

    End Sub

End Class
