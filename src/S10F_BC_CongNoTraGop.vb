' Shows a debt report for a date range and a customer code in a grouped grid, and can export it to
' an Excel template or print it through the report form. Each constructor opens the criteria
' dialog modally. The dialog raises aaEventFinding. A bFind of 0 loads data through GetList, binds
' it in DoDLVaoLuoi and formats it in FormatGrid, while a bFind of 1 sets fClose so that Load
' closes the form. dtDuLieu holds the stored-procedure result that export and print read, and
' dtFind is the copy bound to the grid. F6 reopens the criteria dialog without blocking, and its
' events go through the same handler to reload the grid.
Imports sys_ConData.sys_ConData
Imports sg_Sercurity.sg_Sercurity
Imports sys_Utility.sys_Utility
Public Class S10F_BC_CongNoTraGop
    Private WithEvents aaEventFinding As S10F_BELTEVIK_CongNoTraGop
    Private sec As sg_Sercurity.sg_Sercurity
    ''' <summary>
    ''' dTuNgay, dDenNgay and strMaKH keep the last criteria received from the dialog, and GetList,
    ''' the Excel header and the print parameters all read them.
    ''' </summary>
    Private dTuNgay As Date
    Private dDenNgay As Date
    Private strMaKH As String
    Private dtFind As DataTable
    ''' <summary>
    ''' Set when the dialog was cancelled or loading failed before the window had a handle, so that
    ''' Load can close the form once it exists.
    ''' </summary>
    Private fClose As Boolean = False
    Private dtDuLieu As DataTable

    ''' <summary>
    ''' Saves the grid layout under the same key that FormatGrid passes to SetFormatGrid, so the
    ''' saved widths are reused on the next load.
    ''' </summary>
    Private Sub S10F_BC_CongNoTraGop_aaSaveFormatGrids(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        '//CALL ROUTINE Save Format Grid
        SaveFormatGrid(Me.g, "S10F_BC_CongNoTraGop.g")
    End Sub
    Private Sub S10F_BC_CongNoTraGop_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            '//Sercurity
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            '/Check permission to open form
            If fClose Then
                Me.Close()
            End If
            '//Gan gia tri cho format userformat
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            ' These system parameters fill the shared format fields that the Excel export and
            ' PrintBC use later.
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
        ' Add any initialization after the InitializeComponent() call.
        sec = New sg_Sercurity.sg_Sercurity
        ' Without arguments, the form runs with language "v" and a new connection object, and
        ' strUser is left unset.
        lg = "v"
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10_BaoCao.S10F_BELTEVIK_CongNoTraGop(o, sec, lg)
        ' Modal, so aaEventFinding_aaEventFinding runs and the grid is filled before the
        ' constructor returns and before Load.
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
        aaEventFinding = New S10_BaoCao.S10F_BELTEVIK_CongNoTraGop(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles Me.KeyDown
        ' Each shortcut fires only while its button is both enabled and visible, so a hidden or
        ' disabled button also blocks its key.
        If (e.KeyCode = Keys.F6) AndAlso (btnF6.Enabled And btnF6.Visible) Then btnF6_Click(Nothing, Nothing)
        If (e.KeyCode = Keys.F8) AndAlso (btnF8.Enabled And btnF8.Visible) Then btnF8_Click(Nothing, Nothing)
        If (e.KeyCode = Keys.F9) AndAlso (btnF9.Enabled And btnF9.Visible) Then btnF9_Click(Nothing, Nothing)
    End Sub
    Private Sub btnF8_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' Exports dtDuLieu, the unformatted query result, so grid subtotal rows and the total
            ' row are not written to the sheet.
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_CongNoTraGop.xls" 'Duong dan luu tam file Excel trong may cua user
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_CongNoTraGop.xls" 'Duong dan file mau
            '//CREATE TEMPLATE =========================================================
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)

            Dim Index As Integer
            Dim r As Integer = 0

            '##########################################################################
            'XUAT DU LIEU BAO CAO THUONG
            r = 7
            'Xuat du lieu bao cao
            If dtExcel.Rows.Count > 2 Then tmp.InsertRow(oExcel, wBook, wSheets, r + 1, dtExcel.Rows.Count - 2, 1)
            For Index = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets a 1-based sequence number and the DataRow is written from column
                ' 1, on the same sheet row r.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (Index + 1).ToString, r, 0, -1, -1, False, False, 10, 1, 0, False, 1)
                'Xuat du lieu bao cao
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(Index), r, 1, -1, -1, False, False, 10, 1, 0, False, 1)
                r += 1
            Next
            ' Writes the date range line on sheet row 4 in dd/MM/yyyy.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, -1, -1, False, False, 10, 3, 0, False, 1)
            '-------------------------------------------------------------------
            'TEN CONG TY
            If dtCompany.Rows.Count > 0 Then
                ' Company name, address and phone go on rows 0, 1 and 2, and only when a company
                ' row was returned.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyName"), 0, 0, 0, 1, , , , 1, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyAddress"), 1, 0, 1, 1, , , , 2, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("Tel"), 2, 0, 2, 1, , , , 2, , True)
            End If

            '##########################################################################
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            'xoa file Excel vua tao neu tao file khong thanh cong
            Try
                ' Runs after every export that got this far and clears the whole Data folder. Any
                ' error here is ignored so that the export still finishes.
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try
            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            ' Only releases the Excel objects if the export helper was already created when the
            ' error happened.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub btnF9_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles btnF9.Click
        Call PrintBC()
    End Sub
    ''' <summary>
    ''' bFind 1 only marks the form to close. bFind 0 stores the criteria, queries, and rebinds the
    ''' grid. Other values change nothing.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        If bFind = 1 Then
            fClose = True
        End If
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaKH = KhachHang
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy
                Call DoDLVaoLuoi()
            Catch ex As Exception
                ' Close works only once the window handle exists. During the constructor's
                ' ShowDialog it does not exist yet, so fClose defers closing to Load.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub
    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' When this call returns True the handler stops there and opens no new dialog.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' This overload is shown non-modally, and its aaEventFinding events reach the same handler
        ' through the WithEvents field.
        aaEventFinding = New S10F_BELTEVIK_CongNoTraGop(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub

#Region "FUNCTION NAY DUNG DE DO DU LIEU VAO LUOI"
    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BC_CongNoTraGop", cmdType.StoredProcedure)
            ' Both dates are sent as NVarChar text produced by DateForSQL, not as SQL date
            ' parameters.
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Return (o.ExecCommand_ReturnTable(o.Get_NewCommand))
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' Shows the message and rethrows, so the event handler's Catch still closes the form
            ' or sets fClose.
            Throw (ex)
        End Try
    End Function
    Private Sub FormatGrid()
        Try
            SetFormatGrid(Me.g, "S10F_BC_CongNoTraGop.g", o, lg)
            Dim Col As Integer
            '//hide cot co chieu rong = 0 --> cot trang thai
            For Col = 1 To g.Cols.Count - 1
                ' Hides columns whose saved width is 0, 1 or 2. A width of -1, the grid's default,
                ' fails the >= 0 test and stays visible.
                If g.Cols(Col).Width >= 0 And g.Cols(Col).Width < 3 Then
                    g.Cols(Col).Visible = False
                End If
            Next
            ' Subtotals must exist before the loop below, because that loop fills TenKH and ConLai
            ' only on the node rows they create.
            Call DoSubtotals()
            g.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.RestrictCols
            For Col = g.Cols.Fixed To g.Cols.Count - 1
                g.Cols(Col).AllowMerging = True
            Next
            Dim r As Integer
            Dim ConLai As Double

            For r = g.Rows.Fixed To g.Rows.Count - 1
                If g.Rows(r).IsNode Then
                    ' A node row has no TenKH of its own, so it takes the name from the row below,
                    ' which is the first detail row of its group.
                    g(r, "TenKH") = g(r + 1, "TenKH")
                    ' For a group with NoDK 100, PSTang 50, TienCoc 20, Lan1 30 and every other
                    ' Lan 0, ConLai is 100 + 50 - 20 - 30 = 100.
                    ConLai = g(r, "NoDK") + g(r, "PSTang") - g(r, "TienCoc") - g(r, "Lan1") - g(r, "Lan2") - g(r, "Lan3") - g(r, "Lan4") - g(r, "Lan5") - g(r, "Lan6") - g(r, "Lan7") - g(r, "Lan8") - g(r, "Lan9") - g(r, "Lan10") - g(r, "Lan11") - g(r, "Lan12")
                    g(r, "ConLai") = ConLai
                End If
            Next

        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, Buttons:=MsgBoxStyle.OkOnly, Title:="Thong Bao")
        End Try

    End Sub
    Private Sub DoSubtotals()
        With g
            .Redraw = False
            .Tree.Column = 1
            .Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Simple
            ' Clears earlier subtotal rows first, so a reload after F6 does not stack a second set
            ' of node rows.
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Clear)

            ' Groups on column 1 (level 1) and sums columns 7, 8, 9 and 12 through 23. These are
            ' fixed positions, so reordering the query's columns changes what gets summed.
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 7, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 8, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 9, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 12, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 13, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 14, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 15, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 16, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 17, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 18, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 19, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 20, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 21, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 22, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 23, "{0}")
            ' Set outline node appearance
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal0).BackColor = System.Drawing.Color.Moccasin
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal0).ForeColor = System.Drawing.Color.Black
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal1).BackColor = System.Drawing.Color.Moccasin
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal1).ForeColor = System.Drawing.Color.Brown
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal1).Font = New System.Drawing.Font("Tahoma", 10, FontStyle.Bold)

            .Redraw = True
        End With
    End Sub
    Private Sub DoDLVaoLuoi()
        Try
            g.Redraw = False
            ' Rebinding replaces all grid rows, including any earlier total row, before FormatGrid
            ' adds the subtotals again.
            g.DataSource = dtFind
            Call FormatGrid()
            g.Redraw = True
            ' An empty result gets no total row.
            If dtFind.Rows.Count > 0 Then
                g.Rows.Insert(g.Rows.Count)
                ' Totals come from dtFind, not from the grid, so the subtotal node rows are not
                ' counted twice.
                g(g.Rows.Count - 1, "NoDK") = Sum_Col(dtFind, "NoDK")
                g(g.Rows.Count - 1, "PSTang") = Sum_Col(dtFind, "PSTang")
                g(g.Rows.Count - 1, "TienCoc") = Sum_Col(dtFind, "TienCoc")
                g(g.Rows.Count - 1, "Lan1") = Sum_Col(dtFind, "Lan1")
                g(g.Rows.Count - 1, "Lan2") = Sum_Col(dtFind, "Lan2")
                g(g.Rows.Count - 1, "Lan3") = Sum_Col(dtFind, "Lan3")
                g(g.Rows.Count - 1, "Lan4") = Sum_Col(dtFind, "Lan4")
                g(g.Rows.Count - 1, "Lan5") = Sum_Col(dtFind, "Lan5")
                g(g.Rows.Count - 1, "Lan6") = Sum_Col(dtFind, "Lan6")
                g(g.Rows.Count - 1, "Lan7") = Sum_Col(dtFind, "Lan7")
                g(g.Rows.Count - 1, "Lan8") = Sum_Col(dtFind, "Lan8")
                g(g.Rows.Count - 1, "Lan9") = Sum_Col(dtFind, "Lan9")
                g(g.Rows.Count - 1, "Lan10") = Sum_Col(dtFind, "Lan10")
                g(g.Rows.Count - 1, "Lan11") = Sum_Col(dtFind, "Lan11")
                g(g.Rows.Count - 1, "Lan12") = Sum_Col(dtFind, "Lan12")
                Dim ConLai As Double = g(g.Rows.Count - 1, "NoDK") + g(g.Rows.Count - 1, "PSTang") - g(g.Rows.Count - 1, "TienCoc") - g(g.Rows.Count - 1, "Lan1") - g(g.Rows.Count - 1, "Lan2") - g(g.Rows.Count - 1, "Lan3") - g(g.Rows.Count - 1, "Lan4") - g(g.Rows.Count - 1, "Lan5") - g(g.Rows.Count - 1, "Lan6") - g(g.Rows.Count - 1, "Lan7") - g(g.Rows.Count - 1, "Lan8") - g(g.Rows.Count - 1, "Lan9") - g(g.Rows.Count - 1, "Lan10") - g(g.Rows.Count - 1, "Lan11") - g(g.Rows.Count - 1, "Lan12")
                g(g.Rows.Count - 1, "ConLai") = ConLai
                ' Compares lg with "v" ignoring case to choose the language of the total label.
                If lg.ToLower = "V".ToLower Then
                    g(g.Rows.Count - 1, "MaKH") = "TỔNG CỘNG:"
                Else
                    g(g.Rows.Count - 1, "MaKH") = "TOTAL:"
                End If

                ' Every cell of the total row gets this style, set apart from the grid's subtotal
                ' styles by its red bold font.
                Dim CS As C1.Win.C1FlexGrid.CellStyle = g.Styles.Add("st")
                CS.BackColor = Color.Moccasin
                CS.ForeColor = Color.Red
                CS.Font = New Font("Arial", 10, FontStyle.Bold)
                Dim Col As Integer
                For Col = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, Col, CS)
                Next
                g.StartEditing(1, 1, "")
            End If
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    Private Sub PrintBC()
        Try
            Dim r As DataRow
            Dim r1 As DataRow
            Dim ds As New DataSet
            ' The report receives four tables named dtCompany, dtInfo, dtFind and ThamSo. A layout
            ' that reads the tables by name depends on these names.
            Dim dtCompany As DataTable = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"
            Dim dtInfo As DataTable = dtDuLieu.Copy
            dtInfo.TableName = "dtInfo"
            '-------------------------------------------
            Dim dtFind As New DataTable
            dtFind.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dtFind.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            r = dtFind.NewRow
            r("TuNgay") = Me.dTuNgay
            r("DenNgay") = Me.dDenNgay
            dtFind.Rows.Add(r)
            dtFind.TableName = "dtFind"
            Dim dtThamSo As New DataTable
            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")
            r1 = dtThamSo.NewRow
            r1("FormatDate") = FormatDate
            r1("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(r1)
            dtThamSo.TableName = "ThamSo"
            '-------------------------------------------
            ds.Tables.Add(dtCompany)
            ds.Tables.Add(dtInfo)
            ds.Tables.Add(dtFind)
            ds.Tables.Add(dtThamSo)

            Dim frm As New POSReport.frmReport(ds, "S10F_BC_CongNoTraGop", o, lg)
            frm.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
#End Region

End Class
