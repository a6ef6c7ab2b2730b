' Builds a sales-detail report grouped by item group and lets the user export it to Excel or print
' it. Each constructor opens the criteria dialog modally. The dialog raises aaEventFinding with a
' date range, customer, warehouse, item and a flag. On flag 0 the handler stores the criteria and
' fetches the rows through GetList. DoDLVaoLuoi then shows them in a tree grid with subtotals and
' a grand-total row. On flag 1, fClose makes Load close the form. Export (F8) and print (F9) both
' read dtDuLieu, so they depend on a search having filled it.
Imports C1.Win.C1FlexGrid

Public Class S10F_BCChiTietHangBanTheoNhomHang
#Region "khai bao bien"
    ''' <summary>
    ''' Criteria dialog. It is declared WithEvents so that its aaEventFinding event reaches the
    ''' handler below. btnF6_Click replaces it with a modeless instance.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_BCChiTietHangBanTheoNhomHang
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim dTuNgay As Date
    Dim dDenNgay As Date
    Dim strMaKH As String
    Dim strMaHang As String
    Dim strMaKho As String
    ''' <summary>
    ''' Copy of dtDuLieu bound to the grid. Because it is a separate table, grid edits and inserted
    ''' rows never reach the table used for export and print.
    ''' </summary>
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set when the dialog cancels (flag 1) or when loading fails before the form has a window
    ''' handle. Load checks it and closes the form.
    ''' </summary>
    Dim fClose As Boolean = False

    'don vi tinh
    Dim dtDuLieu As DataTable
#End Region

#Region "Formating grid"
    'Don vi tinh
    Private Sub S10F_BCChiTietHangBanTheoNhomHang_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        ' Stores the current grid layout under the same key that FormatGrid reads back through
        ' SetFormatGrid.
        sys_Utility.sys_Utility.SaveFormatGrid(g, "S10F_BCChiTietHangBanTheoNhomHang.g")
    End Sub
#End Region

    ''' <summary>
    ''' Runs after the constructor's modal dialog has returned, so the first search (or cancel) has
    ''' already been handled by the time this executes.
    ''' </summary>
    Private Sub S10F_BCChiTietHangBanTheoNhomHang_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Replaces the security object from the constructor with one built from the
            ' connection, user and language. The earlier object was used only to open the criteria
            ' dialog.
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)

            ' fClose can only have been set during the constructor's dialog. Closing here stops an
            ' empty report from being shown.
            If fClose Then
                Me.Close()
            End If

            ' The catalogue helper is created only when it does not already exist.
            If dm2 Is Nothing Then
                dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            End If
            ' These format strings are read once here and are later used by the Excel helper and
            ' the print parameter table.
            formatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub

#Region "Contructors"
    ''' <summary>
    ''' Parameterless constructor for standalone use. It creates its own connection and defaults the
    ''' language to "v". ShowDialog blocks until the criteria dialog closes, so the data is loaded
    ''' before the form appears.
    ''' </summary>
    Sub New()
        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity()
        lg = "v"
        o = New sys_ConData.sys_ConData()

        aaEventFinding = New S10F_BELTEVIK_BCChiTietHangBanTheoNhomHang(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    ''' <summary>
    ''' Constructor that takes the caller's connection, security object, language and user.
    ''' </summary>
    Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User

        aaEventFinding = New S10F_BELTEVIK_BCChiTietHangBanTheoNhomHang(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub
#End Region

#Region "Buttons Events"
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Each shortcut fires only if its button is enabled and visible. A button hidden or
        ' disabled by permissions therefore cannot be reached from the keyboard.
        If e.KeyCode = Keys.F6 And Me.btnF6.Enabled And Me.btnF6.Visible Then
            btnF6_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.F8 And Me.btnF8.Enabled And Me.btnF8.Visible Then
            btnF8_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.F9 And Me.btnF9.Enabled And Me.btnF9.Visible Then
            btnF9_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' If no search has filled dtDuLieu, Copy throws and the Catch below reports the error.
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()

            ' With no rows, the method returns before the cursor changes or Excel is started.
            If dtExcel.Rows.Count = 0 Then
                Return
            End If

            Me.Cursor = Cursors.WaitCursor


            ' strFile is the working copy under Data; strTemplate is the layout it is created
            ' from.
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\" & "S10F_BCChiTietHangBanTheoNhomHang.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\" & "S10F_BCChiTietHangBanTheoNhomHang.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, formatDate)
            oExcel = New Excel.Application

            ' Creates the working workbook from the template in a new Excel instance, using sheet
            ' 1.
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)
            Dim irow As Integer = 0


            ' Data rows start at sheet row 7. Inserting Count - 2 rows implies the template
            ' already has two data rows; for example, 5 rows inserts 3 new rows from row 8.
            irow = 7
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, irow + 1, dtExcel.Rows.Count - 2)
            End If

            For i = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets a running number starting at 1, and the row's fields are written
                ' from column 1 onward.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, CStr(i + 1), irow, 0)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), irow, 1)
                irow += 1
            Next
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , , , , 3)

            ' The company header is written only when company info exists.
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyName"), 0, 0, 0, 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyAddress"), 1, 0, 1, 1, , , , 2)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("Tel"), 2, 0, 2, 1, , , , 2)
            End If

            ' Releases the Excel objects once writing is finished.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)

            Try
                ' Cleanup failures are swallowed so that a locked file does not turn a finished
                ' export into an error.
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Excel is released here only if the helper was created before the failure.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    ''' <summary>
    ''' bFind 1 means the dialog was cancelled. bFind 0 means a search should run with the supplied
    ''' criteria.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        If bFind = 1 Then
            fClose = True
        End If

        If bFind = 0 Then
            Try
                fClose = False

                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaKH = KhachHang
                strMaHang = MaHang
                strMaKho = MaKho

                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()
            Catch ex As Exception
                ' GetList has already shown a message. If the form is already on screen it closes
                ' now; otherwise fClose makes Load close it.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' Returns without opening a second dialog when KichHoatTieuChiDangMo reports true for the
        ' current one.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' Opens the dialog modelessly (first argument 2), so a new search arrives through the
        ' event while the report stays open.
        aaEventFinding = New S10F_BELTEVIK_BCChiTietHangBanTheoNhomHang(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub
#End Region

#Region "Local Method"
    Private Function GetList() As DataTable
        Try
            With o
                .Add_NewCommand("S10S_BC_ChiTietHangBanTheoNhomHang", sys_ConData.sys_ConData.cmdType.StoredProcedure)
                .Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dTuNgay))
                .Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dDenNgay))
                .Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
                .Add_MyParametersCommand("@MaKho", SqlDbType.NVarChar, strMaKho)
                .Add_MyParametersCommand("@MaHang", SqlDbType.NVarChar, strMaHang)
                .Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
                Dim dt As DataTable = .ExecCommand_ReturnTable(.Get_NewCommand)
                Return dt
            End With
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Throw ex
        End Try
    End Function

    Private Sub FormatGrid()
        Try
            sys_Utility.sys_Utility.SetFormatGrid(g, "S10F_BCChiTietHangBanTheoNhomHang.g", o, lg)
            ' Hides columns whose saved width is 0 to 2. For example, width 2 is hidden and width
            ' 3 stays visible; a negative width is left visible.
            For i As Integer = 1 To g.Cols.Count - 1
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then g.Cols(i).Visible = False
            Next

            ' Subtotals must exist before the loop below, because the loop looks for node rows.
            DoSubtotals()
            g.AllowMerging = AllowMergingEnum.RestrictCols
            For r As Integer = g.Cols.Fixed To g.Cols.Count - 1
                g.Cols(r).AllowMerging = True
            Next

            ' Subtotal node rows sit above their group's rows. If the next row is also a node,
            ' this row is a level-1 header and takes TenNhomCha from the data row two below.
            ' Otherwise it takes TenNhom from the row directly below. For the sequence node, node,
            ' data, the first node gets the parent group name and the second gets the group name.
            For r As Integer = g.Rows.Fixed To g.Rows.Count - 1
                If g.Rows(r).IsNode Then
                    If g.Rows(r + 1).IsNode Then
                        g.Item(r, "TenHang") = g.Item(r + 2, "TenNhomCha")
                    Else
                        g.Item(r, "TenHang") = g.Item(r + 1, "TenNhom")
                    End If
                End If
            Next

            ' Columns 1 to 4 hold the grouping keys and are always hidden, whatever width was
            ' saved.
            g.Cols(1).Visible = False
            g.Cols(2).Visible = False
            g.Cols(3).Visible = False
            g.Cols(4).Visible = False
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thông Báo")
        End Try
    End Sub

    Private Sub DoSubtotals()
        With Me.g
            .Redraw = False
            ' The outline tree is drawn in column 5.
            .Tree.Column = 5
            .Tree.Style = TreeStyleFlags.Simple
            ' Clears earlier subtotals so repeated searches do not stack extra node rows.
            .Subtotal(AggregateEnum.Clear)

            ' Level 1 groups on column 1 and sums the six amount columns.
            .Subtotal(AggregateEnum.Sum, 1, 1, g.Cols("SoLuong").Index, "{0}")
            .Subtotal(AggregateEnum.Sum, 1, 1, g.Cols("DoanhThu").Index, "{0}")
            .Subtotal(AggregateEnum.Sum, 1, 1, g.Cols("ChietKhau").Index, "{0}")
            .Subtotal(AggregateEnum.Sum, 1, 1, g.Cols("ChietKhau2").Index, "{0}")
            .Subtotal(AggregateEnum.Sum, 1, 1, g.Cols("ThueGTGT").Index, "{0}")
            .Subtotal(AggregateEnum.Sum, 1, 1, g.Cols("TongTien").Index, "{0}")

            ' Level 2 groups on columns 2 through 3 and sums the same six columns.
            .Subtotal(AggregateEnum.Sum, 2, 3, g.Cols("SoLuong").Index, "{0}")
            .Subtotal(AggregateEnum.Sum, 2, 3, g.Cols("DoanhThu").Index, "{0}")
            .Subtotal(AggregateEnum.Sum, 2, 3, g.Cols("ChietKhau").Index, "{0}")
            .Subtotal(AggregateEnum.Sum, 2, 3, g.Cols("ChietKhau2").Index, "{0}")
            .Subtotal(AggregateEnum.Sum, 2, 3, g.Cols("ThueGTGT").Index, "{0}")
            .Subtotal(AggregateEnum.Sum, 2, 3, g.Cols("TongTien").Index, "{0}")

            ' Subtotal0 is styled as well, although only levels 1 and 2 are created here.
            .Styles(CellStyleEnum.Subtotal0).BackColor = Color.Moccasin
            .Styles(CellStyleEnum.Subtotal0).ForeColor = Color.Black
            .Styles(CellStyleEnum.Subtotal1).BackColor = Color.Moccasin
            .Styles(CellStyleEnum.Subtotal1).ForeColor = Color.Brown
            .Styles(CellStyleEnum.Subtotal1).Font = New Font("Tahoma", 10, FontStyle.Bold)
            .Styles(CellStyleEnum.Subtotal2).BackColor = Color.Moccasin
            .Styles(CellStyleEnum.Subtotal2).ForeColor = Color.Brown
            .Styles(CellStyleEnum.Subtotal2).Font = New Font("Tahoma", 10, FontStyle.Bold)

            .Redraw = True
        End With

    End Sub
    Private Sub DoDLVaoLuoi()
        Try
            g.Redraw = False
            ' Binding first lets FormatGrid find the columns by name.
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True

            ' The grand-total row is appended after the subtotals. Its sums come from dtFind
            ' rather than from the grid, so subtotal rows are not counted twice. TienVon is
            ' totalled here even though it has no subtotals.
            If dtFind.Rows.Count > 0 Then
                g.Rows.Insert(g.Rows.Count)
                g.Item(g.Rows.Count - 1, "SoLuong") = sys_Utility.sys_Utility.Sum_Col(dtFind, "SoLuong")
                g.Item(g.Rows.Count - 1, "DoanhThu") = sys_Utility.sys_Utility.Sum_Col(dtFind, "DoanhThu")
                g.Item(g.Rows.Count - 1, "ChietKhau") = sys_Utility.sys_Utility.Sum_Col(dtFind, "ChietKhau")
                g.Item(g.Rows.Count - 1, "ChietKhau2") = sys_Utility.sys_Utility.Sum_Col(dtFind, "ChietKhau2")
                g.Item(g.Rows.Count - 1, "ThueGTGT") = sys_Utility.sys_Utility.Sum_Col(dtFind, "ThueGTGT")
                g.Item(g.Rows.Count - 1, "TienVon") = sys_Utility.sys_Utility.Sum_Col(dtFind, "TienVon")
                g.Item(g.Rows.Count - 1, "TongTien") = sys_Utility.sys_Utility.Sum_Col(dtFind, "TongTien")

                ' The total label follows the language code, compared without regard to case.
                If lg.ToLower = "V".ToLower Then
                    g.Item(g.Rows.Count - 1, "MaHang") = "TỔNG CỘNG:"
                Else
                    g.Item(g.Rows.Count - 1, "MaHang") = "TOTAL:"
                End If

                ' The red bold style marks the total row across every non-fixed column.
                Dim ccs As CellStyle = g.Styles.Add("st")
                ccs.BackColor = Color.Moccasin
                ccs.ForeColor = Color.Red
                ccs.Font = New Font("Arial", 10, FontStyle.Bold)
                For j As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, j, ccs)
                Next

                ' set input focus to next editable cell
                g.StartEditing(1, 1)
            End If


            If dtFind.Rows.Count > 0 Then

                ' set input focus to next editable cell
                g.StartEditing(1, 1)
            End If
        Catch ex As Exception
            MsgBox("Không hiển thị được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thông Báo")
        End Try
    End Sub
#End Region

#Region "Local Method - Print"
    ''' <summary>
    ''' Builds a DataSet for the report form with four named tables: company info (dtCompany), the
    ''' report rows (dtInfo), a single row holding the date range (dtFind), and the format
    ''' parameters (ThamSo).
    ''' </summary>
    Private Sub PrintBC()
        Try
            Dim tbled, r As DataRow
            Dim dtTNgay As New DataTable
            Dim ds As New DataSet
            'Table: Company
            Dim dtCompany As DataTable = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"

            ' A DataTable can belong to only one DataSet, so a copy is added instead of dtDuLieu
            ' itself. This lets printing be repeated.
            Dim dtTmp As DataTable = dtDuLieu.Copy
            dtTmp.TableName = "dtInfo"
            'Table: Tu ngay - den ngay
            dtTNgay.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dtTNgay.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            tbled = dtTNgay.NewRow
            tbled.Item("TuNgay") = dTuNgay
            tbled.Item("DenNgay") = dDenNgay
            dtTNgay.Rows.Add(tbled)
            dtTNgay.TableName = "dtFind"

            'Table: Format ngay thang
            Dim dtFormat As New DataTable
            dtFormat.Columns.Add("FormatDate")
            dtFormat.Columns.Add("FormatNumReport")
            r = dtFormat.NewRow
            r.Item("FormatDate") = formatDate
            r.Item("FormatNumReport") = formatNumReport

            dtFormat.Rows.Add(r)
            dtFormat.TableName = "ThamSo"
            ds.Tables.Add(dtCompany)
            ds.Tables.Add(dtTmp)
            ds.Tables.Add(dtTNgay)
            ds.Tables.Add(dtFormat)

            ' The DataSet and the report name are handed to the viewer, which is shown modelessly.
            Dim v As New POSReport.frmReport(ds, "S10F_BCChiTietHangBanTheoNhomHang", o, lg)
            v.Show()
        Catch ex As Exception
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
#End Region
End Class
