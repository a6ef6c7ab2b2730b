' Runs a summary report from a stored procedure and shows it in a grid, with Excel export (F8),
' printing (F9) and re-filtering (F6). Each constructor opens a criteria dialog modally, and that
' dialog's aaEventFinding event stores the date range and codes, loads the rows through GetList
' and binds them with DoDLVaoLuoi. dtDuLieu keeps the raw rows, while dtFind is the grid copy with
' a total row appended. Export and print both copy dtDuLieu, so they only work after a successful
' search.
Imports System.Data.SqlClient

Public Class S10F_BC_TongHopHangXuatTraNCC

#Region "Init data"

    ''' <summary>
    ''' Criteria dialog whose aaEventFinding event drives every load; F6 replaces it with a new
    ''' non-modal instance.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_TongHopHangXuatTraNCC
    Private sec As sg_Sercurity.sg_Sercurity
    ''' <summary>
    ''' Filter values from the last search; GetList, the Excel header and the printed report all
    ''' read them.
    ''' </summary>
    Dim dTuNgay, dDenNgay As Date
    Dim strMaKH, strMaHang, strMaKho As String
    ''' <summary>
    ''' Grid copy of dtDuLieu that gains one extra total row, so dtDuLieu itself stays free of
    ''' totals for export and print.
    ''' </summary>
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set when the dialog reports a cancel, or when loading fails before the window handle exists,
    ''' so Load can close the form.
    ''' </summary>
    Dim fClose As Boolean = False
    Dim dtDuLieu As DataTable
#End Region

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Creates its own connection and uses language "v"; strUser is not set on this path before
    ''' Load uses it.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        sec = New sg_Sercurity.sg_Sercurity

        'Add any initialization after the InitializeComponent() call

        lg = "v"
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_TongHopHangXuatTraNCC(o, sec, lg)
        ' ShowDialog blocks, so the search handler runs inside the constructor, before Load and
        ' before the form is visible.
        aaEventFinding.ShowDialog()

    End Sub

    ''' <summary>
    ''' Same flow as the parameterless constructor, but uses the caller's connection, security
    ''' object, language and user.
    ''' </summary>
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, _
                   ByVal strLang As String, ByVal User As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        sec = objSec
        lg = strLang
        o = objData
        strUser = User

        aaEventFinding = New S10F_BELTEVIK_TongHopHangXuatTraNCC(o, sec, lg)
        aaEventFinding.ShowDialog()

    End Sub

#End Region

#Region "Init Form"

    Private Sub S10F_BC_TongHopHangXuatTraNCC_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.aaSaveFormatGrids
        sys_Utility.sys_Utility.SaveFormatGrid(g, "S10F_BC_TongHopHangXuatTraNCC.g")
    End Sub


    Private Sub S10F_BC_TongHopHangXuatTraNCC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Rebuilds the security object with the connection, user and language, replacing the
            ' one passed in or created earlier.
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)

            ' Closes the form when the dialog was cancelled or the initial load failed.
            If fClose = True Then
                Me.Close()
            End If
            ' dm2 is created only when it does not yet exist; the system parameters read from it
            ' below are later used by export and print.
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

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Shortcuts act only while the matching button is both enabled and visible.
        If e.KeyCode = Keys.F6 AndAlso (btnF6.Enabled = True And btnF6.Visible = True) Then btnF6_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F8 AndAlso (btnF8.Enabled = True And btnF8.Visible = True) Then btnF8_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F9 AndAlso (btnF9.Enabled = True And btnF9.Visible = True) Then btnF9_Click(Nothing, Nothing)
    End Sub

    Private Sub btnF8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' Copies dtDuLieu rather than dtFind, so the grid's total row is not exported; if no
            ' search has loaded data yet, this throws and the catch shows the message.
            dtExcel = dtDuLieu.Copy

            dtCompany = GetCompanyInfo()

            ' An empty result exports nothing; the cursor has not been changed yet, so it needs no
            ' reset.
            If dtExcel.Rows.Count = 0 Then
                Exit Sub
            End If

            Cursor = Cursors.WaitCursor

            ' The template is copied to the Data folder file, and the workbook is built there.
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_TongHopHangXuatTraNCC.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_TongHopHangXuatTraNCC.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)

            'Dong dau tien tren template
            Dim iRowStart As Integer = 0

            ' Data starts at row index 7. Count - 2 rows are inserted below it, so the template is
            ' taken to already hold two data rows; for example, 5 records insert 3 rows starting
            ' at index 8.
            iRowStart = 7
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, iRowStart + 1, dtExcel.Rows.Count - 2, 1)
            End If
            For i As Integer = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets a running number starting at 1, and the row's fields fill from
                ' column 1 onward.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (i + 1).ToString, iRowStart, 0, -1, -1, False, False, 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_General, 0, False, 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), iRowStart, 1, -1, -1, False, False, 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_General, 0, False, 1)
                iRowStart = iRowStart + 1
            Next

            'In ra cac thong tin: Tu ngay, den ngay
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, -1, -1, False, False, 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center, 0, False, 1)

            ' The company name, address and phone go to the first three rows only when company
            ' info exists.
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyName"), 0, 0, _
                   0, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_General, , True)

                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyAddress"), 1, 0, _
                              1, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left, , True)

                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("Tel"), 2, 0, _
                              2, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left, , True)

            End If


            ' Excel objects are released before the Data folder is cleared; any failure while
            ' deleting files is ignored.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)

            Try
                tmp.DeleteAllFileExcel(Application.StartupPath + "\BaoCao\Excels\Data\")
            Catch ex As Exception

            End Try
            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            ' On error, Excel is released only if the exporter was already created.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

#End Region

#Region "Event"

    ''' <summary>
    ''' bFind 1 marks the form for closing, 0 runs a search, and any other value does nothing.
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

                ' GetList shows its own message and rethrows. During a constructor call the handle
                ' does not exist yet, so only fClose is set and Load closes the form.
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy

                DoDLVaoLuoi()
            Catch ex As Exception
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' Reuses an already open criteria dialog when KichHoatTieuChiDangMo reports one; otherwise
        ' it shows a new non-modal dialog with mode 2, whose event reloads this form's grid.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        aaEventFinding = New S10F_BELTEVIK_TongHopHangXuatTraNCC(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub

#End Region

#Region "Get Data"

    ''' <summary>
    ''' Builds the stored procedure call; dates are sent as NVarChar strings from DateForSQL, and
    ''' the codes are passed exactly as received.
    ''' </summary>
    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BC_TongHopHangXuatTraNCC", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@MaKho", SqlDbType.NVarChar, strMaKho)
            o.Add_MyParametersCommand("@MaHang", SqlDbType.NVarChar, strMaHang)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)

            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)

            Return dt

        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Throw ex
        End Try

    End Function
#End Region

#Region "Display Data"
    ''' <summary>
    ''' Applies the saved grid layout, hides marker columns and styles the last row as the total row
    ''' appended by DoDLVaoLuoi.
    ''' </summary>
    Private Sub FormatGrid()
        Try
            ' 1. Set format grid
            sys_Utility.sys_Utility.SetFormatGrid(g, "S10F_BC_TongHopHangXuatTraNCC.g", o, lg)
            ' 2. Hide column
            For i As Integer = 1 To g.Cols.Count - 1
                ' A width from 0 to 2 marks a column to hide; column 0 is never checked.
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then 'Hide
                    g.Cols(i).Visible = False
                End If
            Next

            If dtFind.Rows.Count > 0 Then

                Dim csAmount As C1.Win.C1FlexGrid.CellStyle
                csAmount = g.Styles.Add("st")
                csAmount.BackColor = Color.Moccasin
                csAmount.ForeColor = Color.Red
                csAmount.Font = New Font("Arial", 10, FontStyle.Bold)

                ' Styles the last grid row, which is the total row whenever dtFind has data.
                For c As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, c, csAmount)
                Next

            End If

        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, , "Thông Báo")
        End Try
    End Sub

    Private Sub DoDLVaoLuoi()
        Try
            ' Totals are summed before the total row is added, so they are not counted twice; for
            ' example, SoLuong values 3 and 5 give 8.
            If dtFind.Rows.Count > 0 Then
                Dim r As DataRow = dtFind.NewRow
                ' The label depends on language: "v" in any case gives the Vietnamese text, and
                ' anything else gives TOTAL.
                If lg.ToLower = "v".ToLower Then
                    r.Item("MaHang") = "TỔNG CỘNG:"
                Else
                    r.Item("MaHang") = "TOTAL:"
                End If

                r.Item("SoLuong") = sys_Utility.sys_Utility.Sum_Col(dtFind, "SoLuong")
                r.Item("ThanhTien") = sys_Utility.sys_Utility.Sum_Col(dtFind, "ThanhTien")
                dtFind.Rows.Add(r)
            End If

            ' Drawing stays off while binding and formatting, so the grid repaints once.
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            If dtFind.Rows.Count > 0 Then
                ' Puts the cursor on the first data cell.
                g.StartEditing(1, 1)
            End If
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, , "Thong Bao")
        End Try
    End Sub

#End Region

#Region "Print"
    ''' <summary>
    ''' Packs four tables into a DataSet for the report viewer: company info as dtCompany, the data
    ''' rows as dtInfo, the date range as dtFind and the format parameters as ThamSo.
    ''' </summary>
    Private Sub PrintBC()
        Try
            Dim dtNgay As New DataTable
            Dim dr As DataRow

            Dim ds As New DataSet
            Dim dtInfo As DataTable = Nothing

            dtInfo = GetCompanyInfo()
            dtInfo.TableName = "dtCompany"
            Dim dtExc As DataTable
            ' Uses dtDuLieu, so the printed data has no grid total row.
            dtExc = dtDuLieu.Copy

            dtExc.TableName = "dtInfo"
            dtNgay.Columns.Add("TuNgay", System.Type.GetType("System.DateTime"))
            dtNgay.Columns.Add("DenNgay", System.Type.GetType("System.DateTime"))
            dr = dtNgay.NewRow
            dr("TuNgay") = dTuNgay
            dr("DenNgay") = dDenNgay
            dtNgay.Rows.Add(dr)
            dtNgay.TableName = "dtFind"


            Dim dtThamSo As New DataTable
            Dim drThamSo As DataRow

            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")


            drThamSo = dtThamSo.NewRow
            drThamSo("FormatDate") = FormatDate
            drThamSo("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(drThamSo)

            dtThamSo.TableName = "ThamSo"

            ds.Tables.Add(dtInfo)
            ds.Tables.Add(dtExc)

            ds.Tables.Add(dtNgay)
            ds.Tables.Add(dtThamSo)

            Dim frm As New POSReport.frmReport(ds, "S10F_BC_TongHopHangXuatTraNCC", o, lg)
            frm.Show()

        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, , "Thong Bao")
        End Try
    End Sub

#End Region

End Class
