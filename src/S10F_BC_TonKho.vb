' Builds an inventory-on-hand report for a chosen date, warehouse and item, and lets the user turn
' counted quantities into stock vouchers. Each constructor opens the criteria dialog modally
' before the form loads. The dialog's aaEventFinding event either flags the form to close or
' stores the criteria, loads rows through GetList and binds them with a total row through
' DoDLVaoLuoi. Quantities typed into the SLKiemKho column set SLChenhLech in g_AfterEdit. The two
' link handlers turn positive or negative differences into receipt or issue voucher rows. F8
' exports to an Excel template and F9 prints, both from the rows without the total.
Imports System.Data.SqlClient
Imports sys_Utility.sys_Utility
Public Class S10F_BC_TonKho
    Private WithEvents aaEventFinding As S10_BaoCao.S10F_BELTEVIK_TonKho

    Private sec As sg_Sercurity.sg_Sercurity

    Private dDenNgay As Date
    Private strMaKho As String
    Private strMaHang As String
    Private strTenKho As String
    ''' <summary>
    ''' Working copy of dtDuLieu that is bound to the grid and gets the appended total row, so grid
    ''' edits and the voucher links read from it.
    ''' </summary>
    Private dtFind As DataTable
    ''' <summary>
    ''' Set by the criteria event when the dialog fires it with bFind = 1, or when loading fails
    ''' before the form has a handle; Load checks it and closes the form.
    ''' </summary>
    Private fClose As Boolean = False

    ''' <summary>
    ''' Query result without the total row; export and printing copy this table, so the total row
    ''' never reaches them.
    ''' </summary>
    Private dtDuLieu As DataTable
    Private Sub S10F_BC_TonKho_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        SaveFormatGrid(g, "S10F_BC_TonKho.g")
    End Sub

    Private Sub S10F_BC_TonKho_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)

            ' The modal dialog in the constructor runs before Load, so a cancel or failure raised
            ' there can only be recorded in fClose and acted on here.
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


    Public Sub New()
        InitializeComponent()

        sec = New sg_Sercurity.sg_Sercurity

        lg = "v"
        o = New sys_ConData.sys_ConData()
        aaEventFinding = New S10F_BELTEVIK_TonKho(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        InitializeComponent()

        sec = objSec

        lg = strLang
        o = objData
        strUser = User
        aaEventFinding = New S10F_BELTEVIK_TonKho(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Shortcut keys only fire the button handler when that button is both enabled and visible,
        ' which keeps the permission settings applied in Load in force.
        If e.KeyCode = Keys.F6 AndAlso btnF6.Enabled And btnF6.Visible Then Call btnF6_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F8 AndAlso btnF8.Enabled And btnF8.Visible Then Call btnF8_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F9 AndAlso btnF9.Enabled And btnF9.Visible Then Call btnF9_Click(Nothing, Nothing)

    End Sub
    Private Sub btnF8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            ' Company info is fetched before this check, but nothing is written when the report is
            ' empty.
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath + "\BaoCao\Excels\Data\S10F_BC_TonKho.xls"
            strTemplate = Application.StartupPath + "\BaoCao\Excels\S10F_BC_TonKho.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)
            Dim rIndex As Integer = 0
            ' Data starts at sheet row 7. The template holds two data rows, so only the extra rows
            ' are inserted below them; for 5 rows, 3 rows are inserted at row 8 and data fills
            ' rows 7 to 11.
            rIndex = 7
            If dtExcel.Rows.Count > 2 Then tmp.InsertRow(oExcel, wBook, wSheets, rIndex + 1, dtExcel.Rows.Count - 2)
            For i As Integer = 0 To dtExcel.Rows.Count - 1
                ' Column 0 receives a running sequence number starting at 1; the next call writes
                ' the row's fields from column 1.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, i + 1, rIndex, 0, , , , , , , , , 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), rIndex, 1)
                rIndex += 1
            Next
            If dtCompany.Rows.Count > 0 Then
                ' Company name, address and phone go to the first three sheet rows, above the data
                ' block.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, 0, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, 2, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center, , True)
            End If
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try
                'xóa file copy
                tmp.DeleteAllFileExcel(Application.StartupPath + "\BaoCao\Excels\Data\")
            Catch ex As Exception

            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Releases the Excel objects on failure when the export helper was created.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    Private Sub btnF9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    Private Sub aaEventFinding_aaEventFinding(ByVal DenNgay As Date, ByVal MaKho As String, ByVal TenKho As String, ByVal MaHang As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        ' bFind = 1 means the criteria dialog was dismissed without searching.
        If bFind = 1 Then
            fClose = True
            Exit Sub
        End If

        If bFind = 0 Then
            Try
                fClose = False
                dDenNgay = DenNgay
                strMaKho = MaKho
                strTenKho = TenKho
                strMaHang = MaHang
                ' When GetList fails it has already shown the message and rethrows, which lands in
                ' the catch below.
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy
                Call DoDLVaoLuoi()

            Catch ex As Exception
                ' Once the form is shown, a failed reload closes it right away. During
                ' construction there is no handle yet, so closing is deferred to Load through
                ' fClose.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
            Exit Sub
        End If

    End Sub

    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' Reopens the criteria window non-modally in Finding mode; its event re-runs the query and
        ' rebinds the grid over the current data.
        aaEventFinding = New S10F_BELTEVIK_TonKho(FindOrViewMode.Finding, o, sec, lg)
        aaEventFinding.Show()
    End Sub
    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BC_TonKho", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            ' The date is sent as text formatted by DateForSQL, and the language code is passed so
            ' the procedure can return localized names.
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKho", SqlDbType.NVarChar, strMaKho)
            o.Add_MyParametersCommand("@MaHang", SqlDbType.NVarChar, strMaHang)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand())
            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Throw ex
        End Try
    End Function
    Private Sub FormatGrid()
        Try
            SetFormatGrid(g, "S10F_BC_TonKho.g", o, lg)
            For i As Integer = 1 To g.Cols.Count - 1
                ' Columns saved with a width from 0 to 2 are treated as hidden in the stored
                ' layout.
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then
                    g.Cols(i).Visible = False
                End If
            Next
            'Setup Style
            If dtFind.Rows.Count > 0 Then
                Dim cs As C1.Win.C1FlexGrid.CellStyle = g.Styles.Add("st")
                cs.BackColor = Color.Moccasin
                cs.ForeColor = Color.Red
                cs.Font = New Font("Arial", 10, FontStyle.Bold)
                For i As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, i, cs)
                Next
            End If
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "Thông Báo")
        End Try
    End Sub
    Private Sub DoDLVaoLuoi()
        Try
            'Tính tổng
            If dtFind.Rows.Count > 0 Then
                ' The total row carries only a label in MaHang and the sums of SLTon and TienTon;
                ' its other columns stay unset.
                Dim nRow As DataRow = dtFind.NewRow()
                If lg.ToLower = "v".ToLower Then
                    nRow("MaHang") = "TỔNG CỘNG:"
                Else
                    nRow("MaHang") = "TOTAL:"
                End If
                nRow("SLTon") = Sum_Col(dtFind, "SLTon")
                nRow("TienTon") = Sum_Col(dtFind, "TienTon")
                dtFind.Rows.Add(nRow)
            End If

            ' Redraw is turned off while binding and formatting so the grid repaints once.
            g.Redraw = False
            g.DataSource = dtFind
            Call FormatGrid()
            g.Redraw = True
            If dtFind.Rows.Count > 0 Then
                ' Puts the first data row into edit mode so the user can start entering counts.
                g.StartEditing(1, 1)
            End If
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub


    Private Sub PrintBC()
        Try
            Dim drF, drDetail As DataRow
            Dim ds As New DataSet
            Dim dtCompany As DataTable = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"
            Dim dtDetail As DataTable = dtDuLieu.Copy
            dtDetail.TableName = "dtInfo"
            ' The warehouse name for the report header is looked up again from strMaKho; an empty
            ' name is used when no warehouse row is found.
            Dim dtKhoHang As DataTable = GetInfoKhoHang(strMaKho)
            Dim dtF As New DataTable
            dtF.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            dtF.Columns.Add("MaKho")
            dtF.Columns.Add("TenKho")
            drF = dtF.NewRow
            drF("DenNgay") = dDenNgay
            drF("MaKho") = strMaKho
            If dtKhoHang.Rows.Count > 0 Then
                drF("TenKho") = dtKhoHang.Rows(0)("TenKho")
            Else
                drF("TenKho") = ""
            End If
            dtF.Rows.Add(drF)
            dtF.TableName = "dtFind"


            Dim dtSign As New DataTable
            dtSign.Columns.Add("FormatDate")
            dtSign.Columns.Add("FormatNumReport")
            drDetail = dtSign.NewRow
            drDetail("FormatDate") = FormatDate
            drDetail("FormatNumReport") = formatNumReport
            dtSign.Rows.Add(drDetail)
            ' Table names matter, because the report is bound to dtCompany, dtInfo, dtFind and
            ' ThamSo by name.
            dtSign.TableName = "ThamSo"

            ds.Tables.Add(dtCompany)
            ds.Tables.Add(dtDetail)
            ds.Tables.Add(dtF)
            ds.Tables.Add(dtSign)

            Dim frm As New POSReport.frmReport(ds, "S10F_BC_TonKho", o, lg)
            frm.Show()

        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    Private Function GetData_PNK() As DataTable
        Try
            ' The returned table is used only as the row template for the new receipt voucher.
            o.Add_NewCommand("S01S_GetDataItem_PhieuNhapKho", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@ID1", SqlDbType.NVarChar, "Nothing1234")
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim tb As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return tb
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function GetData_PXK() As DataTable
        Try
            o.Add_NewCommand("S01S_GetDataItem_PhieuXuatKho", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@ID1", SqlDbType.NVarChar, "Nothing1234")
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim tb As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return tb
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub lnkPhieuNhapKho_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkPhieuNhapKho.LinkClicked
        Try
            Dim nRow As DataRow
            Dim dt As DataTable = GetData_PNK()
            For Each dr As DataRow In dtFind.Rows
                ' Only items counted above the stock on hand become receipt lines. The total row
                ' is skipped as long as its SLChenhLech stays null, since g_AfterEdit never sets
                ' that row.
                If Not IsDBNull(dr("SLChenhLech")) AndAlso dr("SLChenhLech") > 0 Then
                    nRow = dt.NewRow()
                    nRow("MaHang") = dr("MaHang")
                    nRow("TenHang") = dr("TenHang")
                    nRow("DVT") = dr("DVT")
                    nRow("MaKho") = strMaKho
                    nRow("TenKho") = strTenKho
                    nRow("SoLuong") = dr("SLChenhLech")
                    ' Unit cost is the average cost of stock on hand, and it is 0 when there is no
                    ' stock. For SLTon 10, TienTon 500 and a difference of 2, GiaVon is 50 and
                    ' ThanhTien is 100.
                    nRow("GiaVon") = If(dr("SLTon") = 0, 0, dr("TienTon") / dr("SLTon"))
                    nRow("ThanhTien") = nRow("SoLuong") * nRow("GiaVon")
                    nRow("GhiChu") = ""
                    nRow("LoaiNX") = 0
                    nRow("STTien") = 0
                    nRow("Huy") = 0

                    dt.Rows.Add(nRow)

                End If

            Next

            ' The voucher form receives the prepared rows and is shown non-modally, so saving the
            ' voucher happens there.
            Dim frm As New S01_Kho.S01F_PhieuNhapKho(dt, o, sec, lg, strUser)
            frm.Show()

        Catch ex As Exception
            MsgBox("Lỗi:" + ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    Private Sub lnkPhieuXuatKho_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkPhieuXuatKho.LinkClicked
        Try
            Dim nRow As DataRow
            Dim dt As DataTable = GetData_PXK()
            For Each dr As DataRow In dtFind.Rows
                ' Negative differences mean a shortage, so they become issue voucher lines.
                If Not IsDBNull(dr("SLChenhLech")) AndAlso dr("SLChenhLech") < 0 Then
                    nRow = dt.NewRow()
                    nRow("MaHang") = dr("MaHang")
                    nRow("TenHang") = dr("TenHang")
                    nRow("DVT") = dr("DVT")
                    nRow("MaKho") = strMaKho
                    nRow("TenKho") = strTenKho
                    ' The shortage is turned into a positive issue quantity; a difference of -3
                    ' gives SoLuong 3.
                    nRow("SoLuong") = -1 * dr("SLChenhLech")
                    nRow("GiaVon") = dr("TienTon") / dr("SLTon")
                    nRow("ThanhTien") = nRow("SoLuong") * nRow("GiaVon")
                    nRow("GhiChu") = ""
                    nRow("LoaiNX") = 0
                    nRow("STTien") = 0
                    nRow("Huy") = 0

                    dt.Rows.Add(nRow)

                End If
            Next

            Dim frm As New S01_Kho.S01F_PhieuXuatKho(dt, o, sec, lg, strUser)
            frm.Show()

        Catch ex As Exception
            MsgBox("Lỗi:" + ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    Private Sub g_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles g.AfterEdit
        ' Skips the header row and the last row, which is the total row when data is present.
        If g.Row <= 0 OrElse g.Row = g.Rows.Count - 1 Then Exit Sub

        If g.Cols(g.Col).Name.ToLower = "SLKiemKho".ToLower Then
            Try
                ' The difference is counted minus on hand, for example 12 - 10 = 2. If a cell is
                ' empty or not a number, the difference is cleared.
                g(g.Row, "SLChenhLech") = g(g.Row, "SLKiemKho") - g(g.Row, "SLTon")
            Catch ex As Exception
                g(g.Row, "SLChenhLech") = DBNull.Value
            End Try
        End If
    End Sub

End Class
