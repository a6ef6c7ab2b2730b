' Shows a period report in grid g from a date range and a HinhThuc code chosen in an
' S10F_BELTEVIK_SoQuyTienMat dialog, whose aaEventFinding event drives loading. The handler stores
' the criteria, fills dtDuLieu through stored procedure S10S_SoQuyTienMat, and DoDLVaoLuoi adds an
' opening balance, a totals row and the closing balance before binding the grid. dtDuLieu keeps
' the raw rows, while dtFind is a copy that also holds the totals row, so Excel export (F8) and
' printing (F9) read rows without the total. Both constructors open the dialog modally, so the
' first load runs during construction; F6 reopens it non-modally.
Imports sys_Utility.sys_Utility
Imports sys_ExportExcel
Imports sys_ExportExcel.sys_ExportExcel

Public Class S10F_BC_SoQuyTienMat
    ''' <summary>
    ''' Declared WithEvents so the handler stays attached to whichever dialog instance is assigned
    ''' here, including the one F6 creates.
    ''' </summary>
    Dim WithEvents aaEventFinding As S10F_BELTEVIK_SoQuyTienMat
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim dTuNgay, dDenNgay As Date
    Dim strHinhThuc, strTenHinhThuc As String
    Dim duCuoiKy As Double
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set when the dialog reports bFind = 1 or when the first load fails before the form has a
    ''' handle; Load reads it to close the form.
    ''' </summary>
    Dim fClose As Boolean = False
    Dim dtDuLieu As DataTable
    ''' <summary>
    ''' Saves the layout under the same key that FormatGrid loads with SetFormatGrid.
    ''' </summary>
    Private Sub S10F_BC_SoQuyTienMat_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.aaSaveFormatGrids
        SaveFormatGrid(CType(Me.g, C1.Win.C1FlexGrid.C1FlexGrid), "S10F_BC_SoQuyTienMat.g")
    End Sub
    Private Sub S10F_BC_SoQuyTienMat_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            sec = New sg_Sercurity.sg_Sercurity(strUser, "v")
            sec.aaSet_Control(Me, "v")
            sec.aaSetPermission(Me)
            ' Permissions are applied first, then a failed or refused construction-time load
            ' closes the form as soon as it is loaded.
            If fClose Then Me.Close()
            ' dm2 is created once and reused; the three system parameters read here are used later
            ' by the export and print routines.
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Builds its own connection with language "v"; strUser is not assigned on this path.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_SoQuyTienMat(o, sec, lg)
        ' ShowDialog blocks, so a criteria event raised here loads data before the form has a
        ' window handle.
        aaEventFinding.ShowDialog()
    End Sub
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        Me.InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        aaEventFinding = New S10F_BELTEVIK_SoQuyTienMat(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub
    ''' <summary>
    ''' F6, F8 and F9 reach the button handlers only while the matching button is enabled and
    ''' visible.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Windows.Forms.Keys.F6 Then
            If Me.btnF6.Enabled And Me.btnF6.Visible Then
                btnF6_Click(Nothing, Nothing)
            End If
        End If
        If e.KeyCode = Windows.Forms.Keys.F8 Then
            If Me.btnF8.Enabled And Me.btnF8.Visible Then
                btnF8_Click(Nothing, Nothing)
            End If
        End If
        If e.KeyCode = Windows.Forms.Keys.F9 Then
            If Me.btnF9.Enabled And Me.btnF9.Visible Then
                btnF9_Click(Nothing, Nothing)
            End If
        End If
    End Sub
    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' Exports a copy of dtDuLieu, so the totals row is not written; with no rows nothing
            ' is exported.
            dtExcel = dtDuLieu.Copy()
            dtCompany = GetCompanyInfo()
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            ' Works on a copy built from the template named after this form type; the Data folder
            ' is emptied afterwards.
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\" & Me.GetType.Name & ".xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\" & Me.GetType.Name & ".xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)
            Dim c1 As Integer = 0
            c1 = 8
            ' Data starts at row index 8 and InsertRow is called only beyond two rows, at c1 + 1
            ' with Count − 2; for 5 rows it inserts 3.
            If dtExcel.Rows.Count > 2 Then tmp.InsertRow(oExcel, wBook, wSheets, (c1 + 1), (dtExcel.Rows.Count - 2), 1)
            For j As Integer = 0 To dtExcel.Rows.Count - 1 Step 1
                ' Column 0 gets a 1-based sequence number and the DataRow's fields are written
                ' from column 1 on the same row.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (j + 1).ToString(), c1, 0, , , , , 10, isTextAlign.TextAlign_Center)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(j), c1, 1, , , , , 10, isTextAlign.TextAlign_Center)
                c1 = c1 + 1
            Next


            ' Header cells: the period at row 4, and at row 5, column 8, the opening balance
            ' exactly as txtTienDK shows it.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , , , 10, isTextAlign.TextAlign_Right)
            tmp.XuatDuLieu(oExcel, wBook, wSheets, txtTienDK.aaText, 5, 8, , , , , 10, isTextAlign.TextAlign_Right)

            ' Company name, address and phone go to rows 0 to 2 only when GetCompanyInfo returns a
            ' row.
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, _
                                 dtCompany.Rows(0)("CompanyName"), 0, 0, 0, 1, , , , isTextAlign.TextAlign_Center, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, _
                             dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, 1, , , , isTextAlign.TextAlignJustify, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, _
                           dtCompany.Rows(0)("Tel"), 2, 0, 2, 1, , , , isTextAlign.TextAlignJustify, , True)
            End If
            ' Releases the Excel objects on success; the Catch block does the same whenever tmp
            ' was already created.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            ' A failure while clearing the Data folder is ignored, so it cannot report an error
            ' after a finished export.
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex1 As Exception
            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbNewLine & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal HinhThuc As String, ByVal TenHinhThuc As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        ' Only 1 and 0 are handled; any other bFind value leaves the form unchanged.
        If bFind = 1 Then
            fClose = True
        End If
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strHinhThuc = HinhThuc
                strTenHinhThuc = TenHinhThuc
                dtDuLieu = GetList()
                ' Works on a copy so that the totals row DoDLVaoLuoi appends never reaches
                ' dtDuLieu.
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()
            Catch ex As Exception
                ' GetList and DoDLVaoLuoi have already shown their own messages, so a failed load
                ' just closes the form.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub
    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' When KichHoatTieuChiDangMo returns True for the current dialog, no new dialog is
        ' created.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' The non-modal dialog raises the same event, so a new search reloads the open grid in
        ' place.
        aaEventFinding = New S10F_BELTEVIK_SoQuyTienMat(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub
    Private Function GetList() As DataTable
        Try
            ' Dates go through DateForSQL and, like HinhThuc and the language, are sent as
            ' NVarChar parameters.
            o.Add_NewCommand("S10S_SoQuyTienMat", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@HinhThuc", SqlDbType.NVarChar, strHinhThuc)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' The message is shown here, then the exception is rethrown so the event handler
            ' closes the form.
            Throw ex
        End Try
    End Function
    Private Function LayTienDK() As Double
        Try
            ' Opening balance comes from scalar function S10F_TonTien_SoQuy for the start date and
            ' HinhThuc, with single quotes in HinhThuc doubled; no row gives 0.
            Dim str As String = "select dbo.S10F_TonTien_SoQuy('" & sys_Utility.DateForSQL(dTuNgay) & "','" & Replace(strHinhThuc, "'", "''") & "')"
            Dim dt As DataTable = o.ExecQuery_ReturnTable(str)
            If dt.Rows.Count > 0 Then
                Return dt.Rows(0)(0)
            Else : Return 0
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Sub FormatGrid()
        Try
            sys_Utility.SetFormatGrid(g, "S10F_BC_SoQuyTienMat.g", lg)
            ' After the saved layout loads, columns 1 onward with width 0 to 2 are hidden;
            ' negative widths stay visible.
            For j As Integer = 1 To Me.g.Cols.Count - 1 Step 1
                If g.Cols(j).Width >= 0 And g.Cols(j).Width < 3 Then g.Cols(j).Visible = False
            Next
            ' The last grid row is the totals row from DoDLVaoLuoi, styled bold red on moccasin;
            ' it exists only when data rows were returned.
            If dtFind.Rows.Count > 0 Then
                With g
                    Dim style As C1.Win.C1FlexGrid.CellStyle
                    style = .Styles.Add("st")
                    style.BackColor = Color.Moccasin
                    style.ForeColor = Color.Red
                    style.Font = New Font("Arial", 10, FontStyle.Bold)
                    For col As Integer = g.Cols.Fixed To g.Cols.Count - 1
                        .SetCellStyle(g.Rows.Count - 1, col, style)
                    Next
                End With
            End If

        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "Thông Báo")
        End Try
    End Sub
    Private Sub DoDLVaoLuoi()
        Try
            ' The opening balance is kept in txtTienDK and read back with CDec for the totals row,
            ' the closing balance and printing.
            txtTienDK.aaText = LayTienDK()
            Dim tsPSNo, tsPSCo As Double
            tsPSNo = 0
            If dtFind.Rows.Count > 0 Then
                Dim row As DataRow = dtFind.NewRow
                If lg.ToLower = "v".ToLower Then
                    row("SoCT") = "TỔNG CỘNG:"
                Else : row("SoCT") = "TOTAL:"
                End If
                ' Sums are taken before the new row is added, so the total does not count itself.
                row("PSNo") = sys_Utility.Sum_Col(dtFind, "PSNo")
                row("PSCo") = sys_Utility.Sum_Col(dtFind, "PSCo")
                ' Running total: opening 1,000 plus PSNo 500 minus PSCo 300 gives SoDu 1,200.
                row("SoDu") = CDec(txtTienDK.aaText) + row("PSNo") - row("PSCo")
                tsPSNo = row("PSNo")
                tsPSCo = row("PSCo")
                dtFind.Rows.Add(row)
            End If
            ' With no data rows both sums stay 0, so the closing balance equals the opening
            ' balance.
            duCuoiKy = Convert.ToDouble(CDec(txtTienDK.aaText)) + tsPSNo - tsPSCo
            ' Redraw is off while the grid is rebound and restyled, then turned back on.
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            ' Puts the cursor on the first data cell when there is at least one row.
            If dtFind.Rows.Count > 0 Then g.StartEditing(1, 1)
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' Rethrows so the event handler's Catch closes the form after this message.
            Throw
        End Try
    End Sub
    Private Sub PrintBC()
        Try
            Dim dataRowTuNgayDenNgay, dataRowThamSo As DataRow
            Dim dtCongTy As DataTable
            Dim dataSet As New DataSet
            Dim dtTuNgayDenNgay As New DataTable
            dtCongTy = GetCompanyInfo()
            dtCongTy.TableName = "dtCompany"
            ' The report gets rows without the totals row; opening and closing balances travel as
            ' TienDK and TienCK instead.
            Dim dtInfo As DataTable = dtDuLieu.Copy()
            dtInfo.TableName = "dtInfo"
            dtTuNgayDenNgay.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dtTuNgayDenNgay.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            dtTuNgayDenNgay.Columns.Add("TienDK", Type.GetType("System.Double"))
            dtTuNgayDenNgay.Columns.Add("TienCK", Type.GetType("System.Double"))

            dataRowTuNgayDenNgay = dtTuNgayDenNgay.NewRow()
            dataRowTuNgayDenNgay("TuNgay") = dTuNgay
            dataRowTuNgayDenNgay("DenNgay") = dDenNgay
            dataRowTuNgayDenNgay("TienDK") = CDec(txtTienDK.aaText)
            dataRowTuNgayDenNgay("TienCK") = duCuoiKy
            dtTuNgayDenNgay.Rows.Add(dataRowTuNgayDenNgay)
            ' This table holds the period and balances, not the grid rows, though it uses the name
            ' dtFind.
            dtTuNgayDenNgay.TableName = "dtFind"

            Dim dtThamSos As New DataTable
            dtThamSos.Columns.Add("FormatDate")
            dtThamSos.Columns.Add("FormatNumReport")
            dataRowThamSo = dtThamSos.NewRow
            dataRowThamSo("FormatDate") = FormatDate
            dataRowThamSo("FormatNumReport") = formatNumReport
            dtThamSos.Rows.Add(dataRowThamSo)
            dtThamSos.TableName = "ThamSo"

            dataSet.Tables.Add(dtCongTy)
            dataSet.Tables.Add(dtInfo)
            dataSet.Tables.Add(dtTuNgayDenNgay)
            dataSet.Tables.Add(dtThamSos)
            ' frmReport receives all four tables by their names together with the report key
            ' S10F_BC_SoQuyTienMat.
            Dim fReport As New POSReport.frmReport(dataSet, "S10F_BC_SoQuyTienMat", o, lg)
            fReport.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
End Class
