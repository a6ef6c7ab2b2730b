''' <summary>
''' Builds and shows a period cash ledger for one selected code. A criteria dialog supplies a date
''' range, a code and its name, and the stored procedure S10S_SoQuyTienNH returns the movement rows.
''' The form then adds an opening balance and a totals row before binding them to grid g.
''' Construction opens the dialog modally, so its aaEventFinding handler runs before Load and either
''' loads the data or sets fClose, which Load checks. dtDuLieu keeps the raw rows for printing (F9)
''' and Excel export (F8), dtFind is a copy with the totals row for the grid, and F6 reopens the
''' criteria window to refresh the same form.
''' </summary>
Public Class S10F_BC_SoQuyTienNH
    Inherits sys_InheritsForm.Template_4

    ''' <summary>
    ''' WithEvents keeps the aaEventFinding handler attached when F6 assigns a new dialog instance
    ''' to this field.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_SoQuyTienNH
    Private sec As sg_Sercurity.sg_Sercurity

    ''' <summary>
    ''' Stores the grid layout under the same key that FormatGrid reads with SetFormatGrid, so
    ''' column changes persist.
    ''' </summary>
    Private Sub S10F_BC_SoQuyTienNH_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        sys_Utility.sys_Utility.SaveFormatGrid(g, "S10F_BC_SoQuyTienNH.g")
    End Sub

    ''' <summary>
    ''' Applies permissions for the current user before reading display formats; any failure shows a
    ''' message and closes the form.
    ''' </summary>
    Private Sub S10F_BC_SoQuyTienNH_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            '---Phân quyền---
            sec = New sg_Sercurity.sg_Sercurity(strUser, "v")
            sec.aaSet_Control(Me, "v")
            sec.aaSetPermission(Me)
            ' fClose is set by the dialog during construction when it returns bFind = 1, or when
            ' loading data failed before the form had a handle.
            If fClose = True Then Me.Close()
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)

            ' These format settings are used by the Excel export and the print data set, not by
            ' the grid.
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Creates its own connection and uses language "v"; the modal dialog blocks until it raises
    ''' its result, so the data is loaded inside the constructor.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        sec = New sg_Sercurity.sg_Sercurity()
        lg = "v"

        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_SoQuyTienNH(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    ''' <summary>
    ''' o, sec and lg are assigned before the dialog is created because the dialog and the event
    ''' handler use them.
    ''' </summary>
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        InitializeComponent()
        '---Khai báo datasource chuẩn---
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        aaEventFinding = New S10F_BELTEVIK_SoQuyTienNH(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    ''' <summary>
    ''' The field initializer runs at the start of each constructor, before the dialog is shown, so
    ''' a flag set by the dialog is not reset afterwards.
    ''' </summary>
    Dim fClose As Boolean = False
    Private dTuNgay, dDenNgay As Date
    Private strHinhThuc, strTenHinhThuc As String
    Private duCuoiKy As Double
    Private dtFind As DataTable
    ''' <summary>
    ''' dtDuLieu holds the procedure's rows unchanged; dtFind is its copy with the appended totals
    ''' row and is the grid's data source.
    ''' </summary>
    Private dtDuLieu As DataTable
    ''' <summary>
    ''' Function keys run a button handler only when that button is enabled and visible, so
    ''' permission settings on the buttons also govern the shortcuts.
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
            ' Exports the raw rows, so the grid's totals row is not written.
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            ' With no rows the export stops here, before the wait cursor or Excel is started.
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor

            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_SoQuyTienNH.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_SoQuyTienNH.xls"

            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)

            Dim i, iCurentRow As Integer
            iCurentRow = 0
            ' Row 9 is the first data row, and rows are inserted only beyond two: 5 rows insert 3
            ' rows at row 10, so the data fills rows 9 to 13.
            iCurentRow = 9
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, iCurentRow + 1, dtExcel.Rows.Count - 2)
            End If
            For i = 0 To dtExcel.Rows.Count - 1
                ' Column 0 receives the 1-based sequence number and the whole DataRow is written
                ' from column 1.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (i + 1).ToString(), iCurentRow, 0, , , , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), iCurentRow, 1, , , , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left)

                iCurentRow = iCurentRow + 1
            Next

            ' Rows 4 and 5 carry the selected name and the period; rows 0 to 2 take the first
            ' company row's name, address and phone when one exists.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Ngân hàng: " & strTenHinhThuc, 4, 0, , , , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right)
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 5, 0, , , , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right)

            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, 0, 1, , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, 1, , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, 2, 1, , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center)

            End If
            ' Excel objects are released before the temporary files in the Data folder are
            ' deleted; a failed delete is ignored.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)

            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch exx As Exception
            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & Chr(13) & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub
    ''' <summary>
    ''' bFind = 1 marks the form for closing, and bFind = 0 stores the new criteria and reloads the
    ''' grid; other values change nothing.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal HinhThuc As String, ByVal TenHinhThuc As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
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
                ' GetList shows its own message and rethrows, so a failed load reaches the catch
                ' below.
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()
            Catch ex As Exception
                ' During construction there is no handle yet, so closing is deferred to Load
                ' through the flag; after F6 the form is closed directly.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub
    ''' <summary>
    ''' If the helper returns True, no second criteria window is made; otherwise a non-modal one is
    ''' shown and its result reaches the same handler.
    ''' </summary>
    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        aaEventFinding = New S10F_BELTEVIK_SoQuyTienNH(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub
    ''' <summary>
    ''' Dates are passed as text from DateForSQL, together with the code and language.
    ''' </summary>
    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_SoQuyTienNH", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@HinhThuc", SqlDbType.NVarChar, strHinhThuc)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dtTemp As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return dtTemp
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the opening balance from scalar function S10F_TonTien_SoQuy for the start date and
    ''' code, and returns 0 when no row comes back; single quotes in the code are doubled so the
    ''' literal stays intact.
    ''' </summary>
    Private Function LayTienDK() As Double
        Try
            Dim sSql As String = "select dbo.S10F_TonTien_SoQuy(" & _
                                          "'" & sys_Utility.sys_Utility.DateForSQL(dTuNgay) & "'" & _
                                          ",'" & Replace(strHinhThuc, "'", "''") & "'" & _
                                          ")"
            Dim dt As DataTable = o.ExecQuery_ReturnTable(sSql)

            If dt.Rows.Count > 0 Then
                Return CDbl(dt.Rows(0)(0))
            End If
            Return 0
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Columns after the first whose saved width is 0, 1 or 2 are hidden.
    ''' </summary>
    Private Sub FormatGrid()
        Try
            sys_Utility.sys_Utility.SetFormatGrid(Me.g, "S10F_BC_SoQuyTienNH.g", lg)
            Dim i As Integer
            For i = 1 To g.Cols.Count - 1
                If (g.Cols(i).Width >= 0) And (g.Cols(i).Width < 3) Then
                    g.Cols(i).Visible = False
                End If
            Next
            ' dtFind has rows here only after DoDLVaoLuoi added the totals row, so the last grid
            ' row is that row.
            If dtFind.Rows.Count > 0 Then
                Dim Style As C1.Win.C1FlexGrid.CellStyle
                Style = g.Styles.Add("st")
                Style.BackColor = Color.Moccasin
                Style.ForeColor = Color.Red
                Style.Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
                Dim j As Integer
                ' Starts at the first non-fixed column so the fixed columns keep their own style.
                For j = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, j, Style)
                Next
            End If
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thông Báo")
        End Try
    End Sub
    Private Sub DoDLVaoLuoi()
        Try
            ' The opening balance is set first because the totals row and the closing balance are
            ' computed from it.
            txtTienDK.aaText = LayTienDK()
            Dim PSNoTC, PsCoTC As Double
            PSNoTC = 0
            If dtFind.Rows.Count > 0 Then
                Dim dr As DataRow
                dr = dtFind.NewRow
                If lg.ToLower = "v" Then
                    dr("SoCT") = "TỔNG CỘNG:"
                Else
                    dr("SoCT") = "TOTAL:"
                End If

                ' Sums are taken before the totals row is added, so it is not counted in itself;
                ' for example, opening 1,000, PSNo 500 and PSCo 200 give SoDu 1,300.
                dr("PSNo") = sys_Utility.sys_Utility.Sum_Col(dtFind, "PSNo")
                dr("PSCo") = sys_Utility.sys_Utility.Sum_Col(dtFind, "PSCo")
                dr("SoDu") = CDec(txtTienDK.aaText) + dr("PSNo") - dr("PSCo")
                PSNoTC = dr("PSNo")
                PsCoTC = dr("PSCo")
                dtFind.Rows.Add(dr)
            End If
            ' With no rows no totals row exists and the closing balance equals the opening
            ' balance.
            duCuoiKy = CDec(txtTienDK.aaText) + PSNoTC - PsCoTC
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            If dtFind.Rows.Count > 0 Then
                ' Puts the editor on row 1, column 1, the first data cell, when rows exist.
                g.StartEditing(1, 1, ChrW(0))
            End If
            lblMaNH.Text = strHinhThuc
            lblTenNH.Text = strTenHinhThuc
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    ''' <summary>
    ''' Packs four named tables into one data set for report S10F_BC_SoQuyTienNH: company info, the
    ''' raw rows as dtInfo, one header row as dtFind and the format settings as ThamSo.
    ''' </summary>
    Private Sub PrintBC()
        Try
            Dim dtCT As New DataTable
            Dim dtS As New DataSet
            Dim dtCompany As DataTable
            'Lấy và đặt tên các bảng dữ liệu
            dtCompany = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"
            Dim dtTmp As DataTable = dtDuLieu.Copy
            dtTmp.TableName = "dtInfo"

            dtCT.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dtCT.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            dtCT.Columns.Add("TienDK", Type.GetType("System.Double"))
            dtCT.Columns.Add("TienCK", Type.GetType("System.Double"))
            dtCT.Columns.Add("MaNH")
            dtCT.Columns.Add("TenNH")

            Dim dr As DataRow
            dr = dtCT.NewRow
            dr("TuNgay") = dTuNgay
            dr("DenNgay") = dDenNgay
            ' Opening and closing balances come from the last DoDLVaoLuoi run, so the printout
            ' matches the criteria currently shown.
            dr("TienDK") = CDec(txtTienDK.aaText)
            dr("TienCK") = duCuoiKy
            dr("MaNH") = strHinhThuc
            dr("TenNH") = strTenHinhThuc
            dtCT.Rows.Add(dr)
            dtCT.TableName = "dtFind"

            Dim dtThamSo As New DataTable
            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")

            Dim dr1 As DataRow
            dr1 = dtThamSo.NewRow
            dr1("FormatDate") = FormatDate
            dr1("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(dr1)
            dtThamSo.TableName = "ThamSo"
            'đưa dữ liệu vào dataset
            dtS.Tables.Add(dtCompany)
            dtS.Tables.Add(dtTmp)
            dtS.Tables.Add(dtCT)
            dtS.Tables.Add(dtThamSo)
            Dim frmIn As New POSReport.frmReport(dtS, "S10F_BC_SoQuyTienNH", o, lg)
            frmIn.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

End Class
