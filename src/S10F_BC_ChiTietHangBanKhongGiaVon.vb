' Builds a sales-detail report without cost of goods from criteria chosen in a companion dialog,
' then shows it in a grid, exports it to an Excel template or hands it to a print report. Each
' constructor opens the dialog modally. Its aaEventFinding event either sets fClose or stores the
' dates and codes, runs GetList and binds the result through DoDLVaoLuoi. Load then applies
' permissions and closes the form if fClose was set. The criteria fields and dtDuLieu are filled
' by the event handler and read later by GetList, export and print.
Imports sys_Utility.sys_Utility
Imports C1.Win.C1FlexGrid

Public Class S10F_BC_ChiTietHangBanKhongGiaVon

#Region " Khai bao su dung "
    ''' <summary>
    ''' Declared WithEvents so the handler stays attached when btnF6_Click assigns a new dialog
    ''' instance.
    ''' </summary>
    Private WithEvents aaEventFinding As S10F_BELTEVIK_ChiTietHangBanKhongGiaVon
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim dTuNgay, dDenNgay As Date
    Dim strMaKH As String
    Dim strMaHang As String
    Dim strMaKho As String
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set by the dialog event while the constructor is still running, before the form has a
    ''' handle; Load reads it and closes the form.
    ''' </summary>
    Private fClose As Boolean = False
#End Region

#Region " Khai bao bien - hang so"
    ''' <summary>
    ''' Raw query result without the totals row; export and print both read this table, not the
    ''' grid's table.
    ''' </summary>
    Dim dtDuLieu As DataTable
#End Region


    Private Sub S10F_BC_ChiTietHangBanKhongGiaVon_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.aaSaveFormatGrids
        SaveFormatGrid(g, "S10F_BC_ChiTietHangBanKhongGiaVon.g")
    End Sub


    Private Sub S10F_BC_ChiTietHangBanKhongGiaVon_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            ' Honours a cancel that arrived during construction, since the form could not be
            ' closed before it was loaded.
            If fClose Then Me.Close()
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub

    Sub New()
        InitializeComponent()
        Me.sec = New sg_Sercurity.sg_Sercurity

        lg = "v"
        o = New sys_ConData.sys_ConData
        Me.aaEventFinding = New S10F_BELTEVIK_ChiTietHangBanKhongGiaVon(o, Me.sec, lg)
        ' ShowDialog blocks, so the dialog's event and the data load finish before the constructor
        ' returns and before Load runs.
        Me.aaEventFinding.ShowDialog()
    End Sub
    Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        MyBase.New()
        Me.InitializeComponent()

        Me.sec = objSec
        lg = strLang
        o = objData
        strUser = User
        Me.aaEventFinding = New S10F_BELTEVIK_ChiTietHangBanKhongGiaVon(o, Me.sec, lg)
        Me.aaEventFinding.ShowDialog()

    End Sub


    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' A shortcut acts only when its button is enabled and visible, so hiding or disabling a
        ' button through permissions also blocks its key.
        If e.KeyCode = Keys.F6 AndAlso btnF6.Enabled = True And btnF6.Visible = True Then
            btnF6_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.F8 AndAlso btnF8.Enabled = True And btnF8.Visible = True Then
            btnF8_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.F9 AndAlso btnF9.Enabled = True And btnF9.Visible = True Then
            btnF9_Click(Nothing, Nothing)
        End If
    End Sub

#Region " Xuat Excel "
    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' An empty result ends the export here, before any Excel objects are created.
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor

            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BC_ChiTietHangBanKhongGiaVon.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BC_ChiTietHangBanKhongGiaVon.xls"

            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)
            Dim iRow As Integer = 0
            ' Data rows are written from row 7 of the sheet.
            iRow = 7

            Dim i As Integer
            ' Inserts two fewer rows than there are data rows, starting below the first data row.
            ' For example, 5 rows insert 3 at row 8, while 1 or 2 rows insert none.
            If dtExcel.Rows.Count > 2 Then tmp.InsertRow(oExcel, wBook, wSheets, iRow + 1, dtExcel.Rows.Count - 2)
            For i = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets the running number i + 1, and the row's own values start at column
                ' 1.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (i + 1).ToString, iRow)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), iRow, 1)
                iRow += 1
            Next i
            ' The date range goes in row 4 in a fixed dd/MM/yyyy pattern, not the FormatDate
            ' setting.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") + " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, , , False, False, 10, (sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center))
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, , 1, , , , (sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left))
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, 1, , , , (sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center))
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, 2, 1, , , , (sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center))
            End If
            ' The workbook is released before the Data folder is emptied.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            ' A failed cleanup of the Data folder is ignored, so a finished export is not reported
            ' as an error.
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception

            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Excel is released on failure only when the exporter was created; an error before
            ' that, such as dtDuLieu being Nothing, only shows the message.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & Chr(13) + ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region " Xu ly in ung "
    Private Sub btnF9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

#End Region

#Region " Khai bao nap du lieu "
    ''' <summary>
    ''' bFind 1 means cancel and 0 means load; any other value is ignored.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, _
                                    ByVal KhachHang As String, ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        If bFind = 1 Then
            'close
            fClose = True
        ElseIf bFind = 0 Then
            Try
                fClose = False
                Me.dTuNgay = TuNgay
                Me.dDenNgay = DenNgay
                Me.strMaKH = KhachHang
                Me.strMaHang = MaHang
                Me.strMaKho = MaKho
                dtDuLieu = GetList()
                ' The grid gets a copy, so the totals row added in DoDLVaoLuoi never reaches
                ' dtDuLieu or the export and print output.
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()

            Catch ex As Exception
                MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
                ' From the F6 dialog the form already has a handle and closes at once. During
                ' construction it has none, so closing is left to Load.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' When KichHoatTieuChiDangMo returns True, no second dialog is opened.
        If KichHoatTieuChiDangMo(Me.aaEventFinding) Then Exit Sub
        Me.aaEventFinding = New S10F_BELTEVIK_ChiTietHangBanKhongGiaVon(2, o, Me.sec, lg)
        ' Opened modeless, so its event arrives later, while the form is already shown.
        Me.aaEventFinding.Show()
    End Sub

    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BC_ChiTietHangBanKhongGiaVon", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            ' Dates are sent as text through DateForSQL, not as date parameters.
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@MaKho", SqlDbType.NVarChar, strMaKho)
            o.Add_MyParametersCommand("@MaHang", SqlDbType.NVarChar, strMaHang)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' Rethrown after the message so the caller's catch also runs; a failed query therefore
            ' shows two messages.
            Throw ex
        End Try
    End Function
#End Region

#Region " Grid Display And Format "
    Private Sub FormatGrid()
        Try
            sys_Utility.sys_Utility.SetFormatGrid(Me.g, "S10F_BC_ChiTietHangBanKhongGiaVon.g", o, lg)
            Dim i As Integer
            ' Column 0 is skipped, and any column with a width of 0, 1 or 2 is hidden.
            For i = 1 To g.Cols.Count - 1
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then
                    g.Cols(i).Visible = False
                End If
            Next
            ' When rows exist, the last grid row is the totals row from DoDLVaoLuoi and gets the
            ' highlight style.
            If dtFind.Rows.Count > 0 Then
                Dim cs As CellStyle = Me.g.Styles.Add("st")
                cs.BackColor = Color.Moccasin
                cs.ForeColor = Color.Red
                cs.Font = New Font("Arial", 10, FontStyle.Bold)
                Dim j As Integer
                For j = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, j, cs)
                Next
            End If
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try

    End Sub


    Private Sub DoDLVaoLuoi()
        Try
            If dtFind.Rows.Count > 0 Then
                ' The totals row is added only when data exists, so an empty result shows an empty
                ' grid. Its label goes in MaHang, Vietnamese when lg is "v", English otherwise.
                Dim dr As DataRow = dtFind.NewRow
                If lg.ToLower = "v".ToLower Then
                    dr.Item("MaHang") = "TỔNG CỘNG:"
                Else
                    dr.Item("MaHang") = "TOTAL:"
                End If
                ' Each numeric column's total is computed from dtFind before the new row is added,
                ' so the total never counts itself.
                dr.Item("SoLuong") = Sum_Col(dtFind, "SoLuong")
                dr.Item("DoanhThu") = Sum_Col(dtFind, "DoanhThu")
                dr.Item("ChietKhau") = Sum_Col(dtFind, "ChietKhau")
                dr.Item("ChietKhau2") = Sum_Col(dtFind, "ChietKhau2")
                dr.Item("ThueGTGT") = Sum_Col(dtFind, "ThueGTGT")
                dr.Item("TongTien") = Sum_Col(dtFind, "TongTien")
                dtFind.Rows.Add(dr)
            End If
            ' Redraw stays off while binding and formatting, so the grid paints once.
            Me.g.Redraw = False
            Me.g.DataSource = dtFind
            FormatGrid()
            Me.g.Redraw = True
            If dtFind.Rows.Count > 0 Then
                ' Starts editing at row 1, column 1, placing the cursor on the first data cell.
                g.StartEditing(1, 1, ChrW(0))
            End If
        Catch ex As Exception
            ' Restores painting, which would otherwise stay off after a failure.
            g.Redraw = True
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
#End Region

#Region " In ung "
    Private Sub PrintBC()
        Try
            ' The report gets four tables named dtCompany, dtInfo, dtFind and ThamSo. The dtFind
            ' here holds only the date range, not the grid's data.
            Dim dtTmp As New DataTable
            Dim drTmp, drFmt As DataRow
            Dim ds As New DataSet
            Dim dtCompany As DataTable = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"
            ' Uses a copy of dtDuLieu, so the printed rows have no totals row.
            Dim dtInfo As DataTable = dtDuLieu.Copy
            dtInfo.TableName = "dtInfo"
            dtTmp.Columns.Add("TuNgay", System.Type.GetType("System.DateTime"))
            dtTmp.Columns.Add("DenNgay", System.Type.GetType("System.DateTime"))
            drTmp = dtTmp.NewRow
            drTmp.Item("TuNgay") = dTuNgay
            drTmp.Item("DenNgay") = dDenNgay
            dtTmp.Rows.Add(drTmp)
            dtTmp.TableName = "dtFind"

            Dim dtFmt As New DataTable
            dtFmt.Columns.Add("FormatDate")
            dtFmt.Columns.Add("FormatNumReport")
            drFmt = dtFmt.NewRow
            drFmt.Item("FormatDate") = FormatDate
            drFmt.Item("FormatNumReport") = formatNumReport
            dtFmt.Rows.Add(drFmt)
            dtFmt.TableName = "ThamSo"
            ds.Tables.Add(dtCompany)
            ds.Tables.Add(dtInfo)
            ds.Tables.Add(dtTmp)
            ds.Tables.Add(dtFmt)
            Dim f As New POSReport.frmReport(ds, "S10F_BC_ChiTietHangBanKhongGiaVon", o, lg)
            f.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
#End Region

End Class
