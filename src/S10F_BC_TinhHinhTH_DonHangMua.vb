' Shows a purchase-order report: it collects search criteria, runs a stored procedure, and
' displays the rows in a grid with group subtotals and a grand total, with export to an Excel
' template and printing through a report form. Each constructor opens the criteria dialog modally,
' so its find event fires before Load. That event handler stores the criteria, calls GetList,
' copies the result into dtFind and fills the grid through DoDLVaoLuoi. The stored dates and
' dtDuLieu are reused by export and print. The fClose flag carries a cancel or failure from the
' dialog through to Load.
Imports S00_DanhMuc
Imports sys_Utility

Public Class S10F_BC_TinhHinhTH_DonHangMua
    ''' <summary>
    ''' Security object used in Load to set up control captions and permissions; the parameterless
    ''' constructor creates an empty one.
    ''' </summary>
    Dim sec As sg_Sercurity.sg_Sercurity
    ''' <summary>
    ''' Criteria from the last successful find, used by GetList, the Excel header and the printed
    ''' report.
    ''' </summary>
    Dim dTuNgay, dDenNgay As Date
    Dim strMaKH, strSoPhieu, strMaHang As String
    Dim dtFind As DataTable
    ''' <summary>
    ''' Declared WithEvents so the find handler stays attached to whichever dialog instance is
    ''' assigned, including the one btnF6 creates.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_TinhHinhTH_DonHangMua
    ''' <summary>
    ''' Set when the dialog reports bFind = 1 or the first query fails before the form has a handle;
    ''' Load checks it.
    ''' </summary>
    Dim fClose As Boolean = False
    ''' <summary>
    ''' Raw result of the last query, the source for Excel export and printing; dtFind is the copy
    ''' bound to the grid.
    ''' </summary>
    Dim dtDuLieu As DataTable

    ''' <summary>
    ''' Saves the grid layout under the same key that FormatGrid reads back.
    ''' </summary>
    Private Sub S10F_BC_TinhHinhTH_DonHangMua_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        sys_Utility.sys_Utility.SaveFormatGrid(Me.g, "S10F_BC_TinhHinhTH_DonHangMua.g")
    End Sub

    ''' <summary>
    ''' By the time Load runs, the modal dialog has already closed, so fClose already reflects the
    ''' user's choice. The system formats read here are used later by export and print.
    ''' </summary>
    Private Sub S10F_BC_TinhHinhTH_DonHangMua_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)

            If fClose = True Then Me.Close()

            ' The shared catalog object is created only if it does not already exist.
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            ' Truy xuất đến các tham số của hệ thống.
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Standalone entry point that defaults the language to "v" and opens a new connection before
    ''' showing the criteria dialog modally.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity()
        lg = "v"
        o = New sys_ConData.sys_ConData()
        Me.aaEventFinding = New S10F_BELTEVIK_TinhHinhTH_DonHangMua(o, sec, lg)
        Me.aaEventFinding.ShowDialog()
    End Sub

    ''' <summary>
    ''' Normal entry point that reuses the caller's connection, security object, language and user.
    ''' </summary>
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        Me.aaEventFinding = New S10F_BELTEVIK_TinhHinhTH_DonHangMua(o, sec, lg)
        Me.aaEventFinding.ShowDialog()
    End Sub

    ''' <summary>
    ''' The function keys run the button handlers only when the button is both enabled and visible,
    ''' so a key cannot trigger an action that permissions have hidden.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F6 Then
            If Me.btnF6.Enabled And Me.btnF6.Visible Then Me.btnF6_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.F8 Then
            If Me.btnF8.Enabled And Me.btnF8.Visible Then Me.btnF8_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.F9 Then
            If Me.btnF9.Enabled And Me.btnF9.Visible Then Me.btnF9_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Exports dtDuLieu into a copy of the form-named template, writing data from row 7 and the
    ''' header cells above it.
    ''' </summary>
    Private Sub btnF8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF8.Click

        Try
            Dim i, nRowFrom As Integer
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            ' With no rows, the sub exits before Excel is started.
            If Not dtExcel.Rows.Count > 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\" & Me.Name & ".xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\" & Me.Name & ".xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate)
            oExcel = New Excel.ApplicationClass
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)

            nRowFrom = 0
            ' Row 7 is the first data row of the template; the earlier 0 is overwritten.
            nRowFrom = 7
            ' Extra rows are inserted only beyond the first two. For example, 5 data rows insert 3
            ' rows starting at row 8, and 2 or fewer insert none.
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, nRowFrom + 1, dtExcel.Rows.Count - 2, 1)
            End If

            For i = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets the 1-based sequence number, and the whole DataRow is written from
                ' column 1.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, i + 1, nRowFrom, 0, , , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center, 0)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), nRowFrom, 1, , , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left, 0)
                nRowFrom = nRowFrom + 1
            Next
            ' The date range goes in row 4, right-aligned.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right, 0)

            ' Company name, address and phone fill rows 0 to 2 only when company info was
            ' returned.
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, 0, 1, , , , , 6)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, 1, , , , , 6)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, 2, 1, , , , , 6)
            End If

            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            ' Failures while cleaning the data folder are swallowed, so the export still finishes
            ' normally.
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Excel objects are released on error as well, but only if the exporter was created.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub
    ''' <summary>
    ''' bFind 1 marks the form for closing and bFind 0 runs the search; any other value does
    ''' nothing.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal SoPhieu As String, ByVal MaHang As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding

        If bFind = 1 Then
            fClose = True
        End If

        If bFind = 0 Then 'Nhấn Find
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaKH = KhachHang
                strSoPhieu = SoPhieu
                strMaHang = MaHang
                dtDuLieu = GetList() 'Lấy dữ liệu vào bảng dt
                dtFind = dtDuLieu.Copy()
                DoDLVaoLuoi()
            Catch ex As Exception
                ' GetList rethrows its errors, so a failed query lands here. If the form is
                ' already shown (a search from F6) it is closed; otherwise the flag lets Load
                ' close it.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try

        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' Nothing new opens when KichHoatTieuChiDangMo returns true for the current dialog.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' The new dialog is modeless; because the field is WithEvents, its find event reaches the
        ' same handler and refreshes the grid in place.
        aaEventFinding = New S10F_BELTEVIK_TinhHinhTH_DonHangMua(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub
    ''' <summary>
    ''' Runs the stored procedure with the stored criteria, passing the dates as text through
    ''' DateForSQL along with the language. Errors are shown and then rethrown so the find handler
    ''' can close the form.
    ''' </summary>
    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BC_TinhHinhTH_DonHangMua", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@MaDDH", SqlDbType.NVarChar, strSoPhieu)
            o.Add_MyParametersCommand("@MaHang", SqlDbType.NVarChar, strMaHang)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand())
            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Throw (ex)
        End Try
    End Function
    ''' <summary>
    ''' Applies the saved layout, hides near-zero-width columns, builds subtotals, enables merging
    ''' and fills the group header rows.
    ''' </summary>
    Private Sub FormatGrid()
        Try
            sys_Utility.sys_Utility.SetFormatGrid(Me.g, "S10F_BC_TinhHinhTH_DonHangMua.g", o, lg)
            Dim i As Integer
            For i = 1 To g.Cols.Count - 1
                ' A width from 0 to 2 counts as hidden: a saved width of 2 hides the column, while
                ' 3 or a negative default keeps it visible.
                If (g.Cols(i).Width >= 0 And g.Cols(i).Width < 3) Then
                    g.Cols(i).Visible = False
                End If
            Next
            DoSubtotals()
            ' RestrictCols merges equal adjacent cells only where the cells to their left are also
            ' merged, so groups do not bleed across different parents.
            g.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.RestrictCols
            For i = g.Cols.Fixed To g.Cols.Count - 1
                g.Cols(i).AllowMerging = True
            Next

            ' Each subtotal node row copies TenDDH into TenHang and copies NgayGiao, both from the
            ' row just below it, so the group header shows order details.
            For i = g.Rows.Fixed To g.Rows.Count - 1
                If g.Rows(i).IsNode Then
                    g(i, "TenHang") = g(i + 1, "TenDDH")
                    g(i, "NgayGiao") = g(i + 1, "NgayGiao")
                End If
            Next
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    ''' <summary>
    ''' Groups on column 1 and sums columns 6 to 9, with the tree drawn in column 3. Clear runs
    ''' first so repeated searches do not stack subtotal rows.
    ''' </summary>
    Private Sub DoSubtotals()
        With Me.g
            .Redraw = False
            .Tree.Column = 3
            .Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Complete
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Clear)
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 6, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 7, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 8, "{0}")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, 9, "{0}")
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal0).BackColor = System.Drawing.Color.Moccasin
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal0).ForeColor = System.Drawing.Color.Black
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal1).BackColor = System.Drawing.Color.Moccasin
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal1).ForeColor = System.Drawing.Color.Brown
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal1).Font = New System.Drawing.Font("Tahoma", 10, FontStyle.Bold)
            .Redraw = True
        End With
    End Sub
    ''' <summary>
    ''' Binds dtFind, formats the grid, then appends a grand total row when there is data.
    ''' </summary>
    Private Sub DoDLVaoLuoi()
        Try
            g.Redraw = False
            g.DataSource = dtFind

            FormatGrid()
            g.Redraw = True
            If dtFind.Rows.Count > 0 Then
                g.Rows.Insert(g.Rows.Count)
                ' Totals come from dtFind rather than the grid, so subtotal rows are not counted
                ' twice.
                g(g.Rows.Count - 1, "SLDat") = sys_Utility.sys_Utility.Sum_Col(dtFind, "SLDat")
                g(g.Rows.Count - 1, "TienDat") = sys_Utility.sys_Utility.Sum_Col(dtFind, "TienDat")
                g(g.Rows.Count - 1, "SLThucHien") = sys_Utility.sys_Utility.Sum_Col(dtFind, "SLThucHien")
                g(g.Rows.Count - 1, "TienThucHien") = sys_Utility.sys_Utility.Sum_Col(dtFind, "TienThucHien")
                ' The language check ignores case, so "v" and "V" both get the Vietnamese label.
                If lg.ToLower = "V".ToLower Then
                    g(g.Rows.Count - 1, "MaHang") = "TỔNG CỘNG:"
                Else
                    g(g.Rows.Count - 1, "MaHang") = "TOTAL:"
                End If
                Dim st As C1.Win.C1FlexGrid.CellStyle = g.Styles.Add("st")
                st.BackColor = Color.Moccasin
                st.ForeColor = Color.Red
                st.Font = New Font("Arial", 10, FontStyle.Bold)
                ' The total-row style is applied from the first non-fixed column to the last.
                For i As Integer = g.Cols.Fixed To g.Cols.Count - 1 'tổng
                    g.SetCellStyle(g.Rows.Count - 1, i, st)
                Next
                g.StartEditing(1, 1)
            End If
        Catch ex As Exception
            g.Redraw = True
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    ''' <summary>
    ''' Packs four named tables (dtCompany, dtInfo, dtFind, ThamSo) into one DataSet and passes them
    ''' to the report form under the form's name.
    ''' </summary>
    Private Sub PrintBC()
        Try
            Dim dt, dtInfo, dtCompany, dtThamSo As DataTable
            Dim dts As DataSet
            Dim Row, Row1 As DataRow
            dt = New DataTable()
            dts = New DataSet()

            dtCompany = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"
            dtInfo = dtDuLieu.Copy()
            dtInfo.TableName = "dtInfo"

            ' dtFind holds exactly one row with the criteria date range, typed as DateTime.
            dt.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dt.Columns.Add("DenNgay", Type.GetType("System.DateTime"))

            Row = dt.NewRow()
            Row.Item("TuNgay") = dTuNgay
            Row.Item("DenNgay") = dDenNgay

            dt.Rows.Add(Row)
            dt.TableName = "dtFind"

            ' Lấy thông tin tham số Format ngày/tháng/năm đang sử dụng
            '****************************************************************************************************
            dtThamSo = New DataTable()
            ' The ThamSo row carries the format strings read in Load, so the report uses the same
            ' date and number formats as the rest of the form.
            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")
            Row1 = dtThamSo.NewRow()
            Row1.Item("FormatDate") = FormatDate
            Row1.Item("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(Row1)
            dtThamSo.TableName = "ThamSo"
            '***************************************************************************************************
            dts.Tables.Add(dtCompany)
            dts.Tables.Add(dtInfo)
            dts.Tables.Add(dt)
            dts.Tables.Add(dtThamSo)

            Dim f As New POSReport.frmReport(dts, "S10F_BC_TinhHinhTH_DonHangMua", o, lg)
            f.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try

    End Sub
End Class
