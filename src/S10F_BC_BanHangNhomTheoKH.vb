' Shows a sales report grouped by customer group and customer for criteria chosen in a separate
' criteria dialog. The constructor opens that dialog modally. The dialog's aaEventFinding event
' stores the date range and codes in fields, runs the stored procedure and fills the grid with two
' subtotal levels and a grand-total row. dtDuLieu keeps the raw result, which the F8 Excel export
' and the F9 printed report both read. dtDuLieu is only set by that event, so data must be loaded
' before either export runs. F6 reopens the dialog without blocking, and its event reloads the
' grid in place.
Imports C1.Win.C1FlexGrid
Imports SC = System.Convert
Imports ST = System.Type
Imports Microsoft.VisualBasic
Imports sys_ConData.sys_ConData
Imports sys_Utility.sys_Utility
Imports sg_Sercurity.sg_Sercurity
Imports S00_DanhMuc

Public Class S10F_BC_BanHangNhomTheoKH
    Inherits sys_InheritsForm.Template_4

#Region "Khai báo biến"
    ''' <summary>
    ''' Set when the dialog reports bFind = 1, or when loading fails before the form has a handle.
    ''' Load checks it and closes the form at once.
    ''' </summary>
    Dim fClose As Boolean = False
    Dim sec As sg_Sercurity.sg_Sercurity
    ''' <summary>
    ''' The criteria fields below are written only by the criteria handler and read by GetList, the
    ''' Excel header and PrintBC.
    ''' </summary>
    Dim dTuNgay, dDenNgay As DateTime
    Dim strNhomKH, strMaKH, strMaHang, strMaKho As String
    ''' <summary>
    ''' dtFind is the copy bound to the grid. dtDuLieu stays untouched for the Excel export and the
    ''' printed report.
    ''' </summary>
    Dim dtFind As DataTable
    Dim dtDuLieu As DataTable
#End Region

#Region "Controls"
#Region "Controls variables "

    ''' <summary>
    ''' Declared WithEvents so the handler below stays attached when F6 assigns a new dialog
    ''' instance.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_BanHangNhomTheoKH

#End Region
#End Region

#Region "Controls events"

    ''' <summary>
    ''' Saves the grid layout under the same key that FormatGrid reads back.
    ''' </summary>
    Private Sub S10F_BC_BanHangNhomTheoKH_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        sys_Utility.sys_Utility.SaveFormatGrid(g, "S10F_BC_BanHangNhomTheoKH.g")
    End Sub

    ''' <summary>
    ''' Applies security to controls and permissions, then closes the form if the dialog already
    ''' asked to cancel. It also loads the date and number formats used by the export and the
    ''' report.
    ''' </summary>
    Private Sub S10F_BC_BanHangNhomTheoKH_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Sercurity
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            If fClose = True Then Me.Close()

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
    ''' The dialog's event fires during ShowDialog, so the grid is filled, or fClose is set, before
    ''' Load runs.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData()
        aaEventFinding = New S10F_BELTEVIK_BanHangNhomTheoKH(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    ''' <summary>
    ''' Same flow as the parameterless constructor, but it uses the caller's connection, security
    ''' object, language and user instead of new defaults.
    ''' </summary>
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        sec = objSec
        lg = strLang : o = objData : strUser = User
        aaEventFinding = New S10F_BELTEVIK_BanHangNhomTheoKH(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    ''' <summary>
    ''' The keys call the button handlers only when the button is enabled and visible, so
    ''' permissions applied to the buttons also govern the shortcuts.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F6 Then If btnF6.Enabled And btnF6.Visible Then btnF6_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F8 Then If btnF8.Enabled And btnF8.Visible Then btnF8_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F9 Then If btnF9.Enabled And btnF9.Visible Then btnF9_Click(Nothing, Nothing)
    End Sub

    Private Sub btnF8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            ' Returns before the wait cursor is set and before Excel starts, so an empty result
            ' leaves nothing to clean up.
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor

            ' strFile is the working copy written into the Data folder. strTemplate is the layout
            ' it is created from, and sheet 1 is the target.
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_BanHangNhomTheoKH.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_BanHangNhomTheoKH.xls"

            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)

            Dim row As Integer = 0
            ' Data starts at row 7. Rows are inserted only beyond the first two, so with 5 records
            ' 3 rows go in at row 8 and rows 7–11 receive data.
            row = 7

            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, row + 1, dtExcel.Rows.Count - 2, 1)
            End If

            For i As Integer = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets a running number from 1, and the whole record is written from
                ' column 1 onward.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, CStr(i + 1), row, 0, , , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center, , , 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), row, 1, , , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center, , , 1)
                row = row + 1
            Next


            'Tieu de bao cao
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , , , 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right, , , 1)

            ' Rows 0–2 receive company name, address and phone only when company info exists.
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyName"), 0, 0, 0, , 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyAddress"), 1, 0, 1, , 2)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("Tel"), 2, 0, 2, , 2)
            End If

            ' Closes and releases Excel first, then clears every file in the Data folder. Failures
            ' of the cleanup are ignored so they cannot mask a successful export.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)

            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Releases Excel on failure as well, so no Excel process is left running.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    ''' <summary>
    ''' bFind = 1 means cancel, and bFind = 0 means load. On a load failure, a form that is already
    ''' shown closes itself. During the constructor no handle exists yet, so fClose is set for Load
    ''' to act on.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal MaKho As String, ByVal MaHang As String, ByVal NhomKH As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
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
                strNhomKH = NhomKH
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()
            Catch ex As Exception
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' If the helper reports the open dialog as active, nothing new is opened. Otherwise a new
    ''' dialog is created with the extra argument 2 and shown without blocking.
    ''' </summary>
    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        aaEventFinding = New S10F_BELTEVIK_BanHangNhomTheoKH(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub
#End Region

#Region "methodist"
    ''' <summary>
    ''' Runs the stored procedure with both dates converted by DateForSQL and sent as NVarChar, plus
    ''' the four codes and the language. Errors are shown and then rethrown so the criteria handler
    ''' decides whether to close.
    ''' </summary>
    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BC_BanHangNhomTheoKH", cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))

            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@MaKho", SqlDbType.NVarChar, strMaKho)
            o.Add_MyParametersCommand("@MaHang", SqlDbType.NVarChar, strMaHang)
            o.Add_MyParametersCommand("@MaNhom", SqlDbType.NVarChar, strNhomKH)

            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)

            Dim dtB As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return dtB

        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Applies the saved layout, where a missing or invalid layout is ignored. It then hides
    ''' near-zero-width columns, builds subtotals, enables merging and labels the subtotal rows.
    ''' </summary>
    Private Sub FormatGrid()
        Try
            Try
                sys_Utility.sys_Utility.SetFormatGrid(g, "S10F_BC_BanHangNhomTheoKH.g", o, lg)
            Catch ex As Exception
            End Try
            For i As Integer = 1 To g.Cols.Count - 1
                ' Widths 0–2 count as hidden, while -1, the default width, stays visible.
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then
                    g.Cols(i).Visible = False
                End If
            Next
            DoSubtotals()
            g.AllowMerging = AllowMergingEnum.RestrictCols
            For i As Integer = g.Cols.Fixed To g.Cols.Count - 1
                g.Cols(i).AllowMerging = True
            Next i
            ' A node row followed by another node row is a group node, which takes TenNhom from
            ' two rows down. Example: group node row 3, customer node row 4, detail row 5 gives
            ' row 3 the group name and row 4 the customer name, both read from row 5.
            For i As Integer = g.Rows.Fixed To g.Rows.Count - 1
                If g.Rows(i).IsNode Then
                    If g.Rows(i + 1).IsNode Then
                        g(i, "TenHang") = g(i + 2, "TenNhom")
                    Else
                        g(i, "TenHang") = g(i + 1, "TenKH")
                    End If
                End If
            Next i
            ' Columns 1–4 are hidden after grouping because their values now appear in the node
            ' rows.
            g.Cols(1).Visible = False
            g.Cols(2).Visible = False
            g.Cols(3).Visible = False
            g.Cols(4).Visible = False
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    ''' <summary>
    ''' Level 1 groups on column 1 and level 2 on column 3, both summing columns 8 and 10. The
    ''' caption "{0}" shows the group value, and the tree is drawn in column 5.
    ''' </summary>
    Private Sub DoSubtotals()
        With g
            .Redraw = False
            .Tree.Column = 5
            .Tree.Style = TreeStyleFlags.Simple
            ' Clears earlier subtotals so a reload does not stack new node rows on old ones.
            .Subtotal(AggregateEnum.Clear)
            .Subtotal(AggregateEnum.Sum, 1, 1, 8, "{0}")
            .Subtotal(AggregateEnum.Sum, 1, 1, 10, "{0}")
            .Subtotal(AggregateEnum.Sum, 2, 3, 8, "{0}")
            .Subtotal(AggregateEnum.Sum, 2, 3, 10, "{0}")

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

    ''' <summary>
    ''' Binds the copy, formats it, and for a non-empty result appends a grand-total row. The total
    ''' is summed over dtFind, so subtotal rows in the grid are not counted twice.
    ''' </summary>
    Private Sub DoDLVaoLuoi()
        Try
            'Them du lieu vao luoi
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True

            If dtFind.Rows.Count > 0 Then
                g.Rows.Insert(g.Rows.Count)
                g(g.Rows.Count - 1, "SoLuong") = Sum_Col(dtFind, "SoLuong")
                g(g.Rows.Count - 1, "ThanhTien") = Sum_Col(dtFind, "ThanhTien")
                ' The case-insensitive check lets both "v" and "V" select the Vietnamese label.
                If lg.ToLower = "V".ToLower Then
                    g(g.Rows.Count - 1, "MaHang") = "TỔNG CỘNG:"
                Else
                    g(g.Rows.Count - 1, "MaHang") = "TOTAL:"
                End If

                Dim cst As CellStyle = g.Styles.Add("st")
                cst.BackColor = Color.Moccasin
                cst.ForeColor = Color.Red
                cst.Font = New Font("Arial", 10, FontStyle.Bold)

                ' Styles every non-fixed cell of the total row with the red bold "st" style.
                For i As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, i, cst)
                Next
                g.StartEditing(1, 1)
            End If

        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try

    End Sub

    ''' <summary>
    ''' Packs four named tables into one DataSet for the report viewer: company info, a copy of the
    ''' raw result, a one-row period table and a one-row format table. The viewer receives them
    ''' together with the report name.
    ''' </summary>
    Private Sub PrintBC()
        Try
            Dim dt As New DataTable
            Dim dataSet As New DataSet
            Dim dtCompany As DataTable = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"
            Dim dtInfo As DataTable = dtDuLieu.Copy
            dtInfo.TableName = "dtInfo"
            Dim row As DataRow
            dt.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dt.Columns.Add("DenNgay", Type.GetType("System.DateTime"))

            row = dt.NewRow
            row("TuNgay") = dTuNgay
            row("DenNgay") = dDenNgay
            dt.Rows.Add(row)
            dt.TableName = "dtFind"

            Dim dtsothapphan As New DataTable
            dtsothapphan.Columns.Add("FormatDate")
            dtsothapphan.Columns.Add("FormatNumReport")
            Dim row2 As DataRow
            row2 = dtsothapphan.NewRow
            row2("FormatDate") = FormatDate
            row2("FormatNumReport") = formatNumReport
            dtsothapphan.Rows.Add(row2)
            dtsothapphan.TableName = "ThamSo"

            dataSet.Tables.Add(dtCompany)
            dataSet.Tables.Add(dtInfo)
            dataSet.Tables.Add(dt)
            dataSet.Tables.Add(dtsothapphan)
            Dim strPath As String = "S10F_BC_BanHangNhomTheoKH"
            Dim fBaocao As New POSReport.frmReport(dataSet, strPath, o, lg)
            fBaocao.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
#End Region


End Class
