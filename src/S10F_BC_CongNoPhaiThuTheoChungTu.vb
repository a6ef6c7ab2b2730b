''' <summary>
''' A Windows form that reports customer receivables by voucher. Each constructor opens the criteria
''' dialog modally, and that dialog answers through the aaEventFinding event. With bFind 0 the
''' handler stores the criteria in fields, queries with GetList(0) and binds a copy of the result to
''' g. With bFind 1 it sets fClose, and Load then closes the form. F6 reopens the dialog without
''' blocking, F8 fills an Excel template from dtDuLieu, and F9 queries again with GetList(1) and
''' opens a report viewer; both exports use the last accepted criteria.
''' </summary>
Public Class S10F_BC_CongNoPhaiThuTheoChungTu

    ''' <summary>
    ''' Declared WithEvents so that when btnF6 assigns a new dialog here, the Handles clause
    ''' detaches from the old dialog and attaches to the new one.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_CongNoPhaiThuTheoChungTu
    Private sec As sg_Sercurity.sg_Sercurity
    ''' <summary>
    ''' These criteria are written only by the event handler and read by GetList, so the grid, print
    ''' and export all use the same last accepted values.
    ''' </summary>
    Private dTuNgay, dDenNgay As Date
    Private strMaKH, strSoPhieu, strSoHoaDon As String
    Private iHienthiHDdaTT As Integer

    ''' <summary>
    ''' Bound to g as a copy, so the Excel export reads the untouched dtDuLieu rather than the bound
    ''' table.
    ''' </summary>
    Private dtFind As DataTable
    ''' <summary>
    ''' Set while the constructor's ShowDialog is still open, before the form has a handle, so
    ''' closing has to wait until Load runs.
    ''' </summary>
    Private fClose As Boolean = False
    Private dtDuLieu As DataTable

    ''' <summary>
    ''' Stores column widths under the same key that FormatGrid passes to SetFormatGrid, so resized
    ''' columns come back on the next load.
    ''' </summary>
    Private Sub S10F_BC_CongNoPhaiThuTheoChungTu_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        'Luu lai dung luong cua cac cot neu co thay doi
        sys_Utility.sys_Utility.SaveFormatGrid(g, "S10F_BC_CongNoPhaiThuTheoChungTu.g")

    End Sub

    Private Sub S10F_BC_CongNoPhaiThuTheoChungTu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            sec = New sg_Sercurity.sg_Sercurity(o, mdlBaoCao.strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            If fClose = True Then
                Me.Close()
            End If

            'Lay tham so
            If dm2 Is Nothing Then
                dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            End If
            ' These formats are used later by the Excel exporter and passed to the report in the
            ' ThamSo table.
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")

        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Builds its own connection and security objects. ShowDialog blocks here, so the criteria
    ''' event fires before the form is ever shown.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_CongNoPhaiThuTheoChungTu(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        'Hien cac form dieu khien de lay cac tham so tra ve
        aaEventFinding = New S10F_BELTEVIK_CongNoPhaiThuTheoChungTu(o, sec, lg)
        aaEventFinding.ShowDialog()


    End Sub

    ''' <summary>
    ''' A shortcut key does nothing while its button is hidden or disabled, so the keys follow the
    ''' same access rules as the buttons.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F6 Then
            If btnF6.Enabled And btnF6.Visible Then
                btnF6_Click(Nothing, Nothing)
            End If
        End If
        If e.KeyCode = Keys.F8 Then
            If btnF8.Enabled And btnF8.Visible Then
                btnF8_Click(Nothing, Nothing)
            End If
        End If
        If e.KeyCode = Keys.F9 Then
            If btnF9.Enabled And btnF9.Visible Then
                btnF9_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub btnF8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' If no search has succeeded, dtDuLieu is Nothing and Copy throws; the outer Catch
            ' reports that error.
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            If dtExcel.Rows.Count = 0 Then Exit Sub

            Cursor = Cursors.WaitCursor

            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_CongNoPhaiThuTheoChungTu.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_CongNoPhaiThuTheoChungTu.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate)
            oExcel = New Excel.ApplicationClass
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)
            Dim r As Integer = 0

            ' Data rows start at sheet row index 7, below the header rows filled in further down.
            r = 7

            ' Inserts Count-2 rows at index r+1. For example, 5 data rows insert 3 rows at index
            ' 8, while 1 or 2 rows insert none.
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, r + 1, dtExcel.Rows.Count - 2)
            End If

            For j As Integer = 0 To dtExcel.Rows.Count - 1
                ' Column 0 holds a 1-based sequence number and the DataRow's values are written
                ' from column 1 onward.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (j + 1).ToString, r, 0)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(j), r, 1)
                r += 1
            Next

            ' The period line goes at row index 4, with dates formatted as dd/MM/yyyy regardless
            ' of FormatDate.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, -1, -1, , False, , 3)

            ' Company name, address and phone fill rows 0 to 2, and only when a company row
            ' exists.
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyName"), 0, 0, -1, -1, , , , 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyAddress"), 1, 0, -1, -1, , , , 2)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("Tel"), 2, 0, -1, -1, , , , 2)
            End If

            ' The workbook is released before the Data folder is emptied.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)

            ' Cleanup errors are ignored so that a locked file does not turn a finished export
            ' into an error message.
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try
            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    ''' <summary>
    ''' bFind 1 means the dialog was cancelled and 0 means it was accepted; any other value changes
    ''' nothing.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal SoPhieu As String, ByVal SoHoaDon As String, ByVal HienthiHDdaTT As Integer, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        If bFind = 1 Then
            fClose = True
        End If
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaKH = KhachHang
                strSoPhieu = SoPhieu
                strSoHoaDon = SoHoaDon
                iHienthiHDdaTT = HienthiHDdaTT

                ' TypeBC 0 requests the grid layout; PrintBC asks for 1.
                dtDuLieu = GetList(0)
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()
            Catch ex As Exception
                ' Once the form has a handle, as when F6 reopens the dialog, it can close
                ' directly. Inside the constructor it cannot, so fClose defers the close to Load.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' If KichHoatTieuChiDangMo returns True, no second dialog is created.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        aaEventFinding = New S10F_BELTEVIK_CongNoPhaiThuTheoChungTu(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub

#Region "Cac Ham Xu Ly Du Lieu"

    ''' <summary>
    ''' Every parameter comes from the fields set by the event handler, and dates are sent as
    ''' NVarChar text from DateForSQL. A failure is shown and then rethrown, so the event handler
    ''' can close the form.
    ''' </summary>
    Private Function GetList(ByVal TypeBC As Integer) As DataTable
        Try
            o.Add_NewCommand("S10S_BC_CongNoPhaiThu_TheoChungTu", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@SoPhieuNhap", SqlDbType.NVarChar, strSoPhieu)
            o.Add_MyParametersCommand("@SoHoaDon", SqlDbType.NVarChar, strSoHoaDon)
            o.Add_MyParametersCommand("@HienthiHDdaTT", SqlDbType.Int, iHienthiHDdaTT)
            o.Add_MyParametersCommand("@TypeBC", SqlDbType.Int, TypeBC)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)

            Dim dtF As DataTable
            dtF = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return dtF
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Throw ex
        End Try

    End Function

    Private Sub FormatGrid()
        Try
            sys_Utility.sys_Utility.SetFormatGrid(g, "S10F_BC_CongNoPhaiThuTheoChungTu.g", o, lg)

            ' Columns with a stored width from 0 to 2 are hidden, while width 3 stays visible and
            ' negative widths are left as they are. Column 0 is skipped.
            For j As Integer = 1 To g.Cols.Count - 1
                If g.Cols(j).Width >= 0 And g.Cols(j).Width < 3 Then
                    g.Cols(j).Visible = False
                End If
            Next

        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thông Báo")
        End Try
    End Sub

    Private Sub DoDLVaoLuoi()
        Try
            ' Redraw stays off during binding and formatting, and the Catch turns it back on so g
            ' is not left frozen.
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            If dtFind.Rows.Count > 0 Then
                ' Editing starts at cell (1,1) only when there are rows.
                g.StartEditing(1, 1)
            End If
        Catch ex As Exception
            g.Redraw = True
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try

    End Sub
    'Bao cao
    Private Sub PrintBC()
        Try
            Dim dtParameter As New DataTable
            Dim dtTS As DataTable
            Dim drlc, drTS As DataRow
            Dim dsF As New DataSet
            Dim dtFind As DataTable
            Dim dtCompany As DataTable

            dtCompany = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"
            dtFind = GetList(1)
            ' frmReport receives the query result as dtInfo, while the date parameters table below
            ' is the one named dtFind.
            dtFind.TableName = "dtInfo"


            ' A single row carrying the criteria period as DateTime values.
            dtParameter.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dtParameter.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            drlc = dtParameter.NewRow
            drlc("TuNgay") = dTuNgay
            drlc("DenNgay") = dDenNgay
            dtParameter.Rows.Add(drlc)
            dtParameter.TableName = "dtFind"

            ' Untyped columns, so the format settings reach the report as text.
            dtTS = New DataTable
            dtTS.Columns.Add("FormatDate")
            dtTS.Columns.Add("FormatNumReport")

            drTS = dtTS.NewRow
            drTS("FormatDate") = FormatDate
            drTS("FormatNumReport") = formatNumReport
            dtTS.Rows.Add(drTS)
            dtTS.TableName = "ThamSo"

            dsF.Tables.Add(dtCompany)
            dsF.Tables.Add(dtFind)
            dsF.Tables.Add(dtParameter)
            dsF.Tables.Add(dtTS)

            'Report
            Dim rpt As New POSReport.frmReport(dsF, "S10F_BC_CongNoPhaiThuTheoChungTu", o, lg)
            rpt.Show()

        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, , "Thong Bao")
        End Try
    End Sub
#End Region


End Class
