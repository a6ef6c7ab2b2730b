' Shows a detail list for one customer code and date range: rows come from a stored procedure, get
' a total row and are shown in g together with the opening amount in txtDauKy and the derived
' closing amount in txtCuoiKy. The criteria arrive either through the constructor arguments or
' through the aaEventFinding dialog, whose event handler stores them and reloads. dtDuLieu keeps
' the rows as fetched, while dtFind is the copy bound to g that also carries the appended total
' row. F8 exports dtDuLieu to an Excel template, F9 builds a DataSet for a report form, and
' double-clicking a row opens the source document named by its LoaiCT and ID1.
Imports System.Windows.Forms
Imports System.Drawing
Imports sys_ConData
Imports sys_Utility
Imports sys_Utility.sys_Utility
Imports sg_Sercurity
Imports sg_Controls


Imports sys_ExportExcel
Imports S00_DanhMuc

Public Class S10F_BC_CongNoPhaiThuChiTiet
    Inherits sys_InheritsForm.Template_4

    ''' <summary>
    ''' Shows the criteria dialog modally inside the constructor; since aaEventFinding is
    ''' WithEvents, any event it raises while open reaches aaEventFinding_aaEventFinding before this
    ''' constructor returns, so the data or fClose is already set when Load runs.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        fClose = False ' Ko close

        Type = 0 ' Khi lua chon ben ngoai form thi k lay du lieu main, lay du lieu tu

        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
        aaEventFinding = New S10F_BELTEVIK_CongNoPhaiThuChiTiet(o, sec, lg)
        aaEventFinding.ShowDialog()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)

        ' This call is required by the designer.
        fClose = False ' Ko close

        Type = 0 ' Khi lua chon ben ngoai form thi k lay du lieu main, lay du lieu tu

        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        aaEventFinding = New S10F_BELTEVIK_CongNoPhaiThuChiTiet(o, sec, lg)
        aaEventFinding.ShowDialog()
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Takes the criteria directly, shows no dialog and sets Type to 1 so that Load fetches and
    ''' fills the grid itself.
    ''' </summary>
    Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String, ByVal strMaKH_ As String, ByVal dTuNgay_ As Date, ByVal dDenNgay_ As Date)

        ' This call is required by the designer.
        fClose = False ' Ko close

        Type = 0 ' Khi lua chon ben ngoai form thi k lay du lieu main, lay du lieu tu
        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        strMaKH = strMaKH_
        dTuNgay = dTuNgay_
        dDenNgay = dDenNgay_
        Type = 1
    End Sub

    ''' <summary>
    ''' Saves the layout of g under the same key that FormatGrid reads back, so column widths set
    ''' here decide which columns FormatGrid hides.
    ''' </summary>
    Private Sub S10F_BC_CongNoPhaiThuChiTiet_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        SaveFormatGrid(Me.g, "S10F_BC_CongNoPhaiThuChiTiet.g")
    End Sub
    Private Sub S10F_BC_CongNoPhaiThuChiTiet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Replaces whatever sg_Sercurity object a constructor stored with one built from o,
            ' strUser and lg before applying control text and permissions.
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            ' fClose is True when the dialog reported bFind = 1 or when loading inside the event
            ' handler failed before the window handle existed.
            If fClose = True Then
                Me.Close()
            End If

            If dm2 Is Nothing Then
                dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            End If

            ' The three format values are read on every load; the Excel export and PrintBC both
            ' depend on them.
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")

            ' Only the direct-criteria constructor reaches this branch; resetting Type keeps later
            ' loads from refetching.
            If Type = 1 Then
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()

                Type = 0

            End If
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim dTuNgay, dDenNgay As Date
    Dim strMaKH As String
    ''' <summary>
    ''' Copy of dtDuLieu bound to g; DoDLVaoLuoi appends the total row to it, so only it, not
    ''' dtDuLieu, contains that row.
    ''' </summary>
    Dim dtFind As DataTable
    Dim fClose As Boolean
    Dim dtDuLieu As DataTable
    Dim Type As Integer
    WithEvents aaEventFinding As S10F_BELTEVIK_CongNoPhaiThuChiTiet
#Region "Bộ nút lệnh chuẩn 4"
    ''' <summary>
    ''' Each shortcut fires only when its button is both enabled and visible, so permissions that
    ''' hide or disable a button also block its key.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Windows.Forms.Keys.F6 AndAlso btnF6.Enabled = True And btnF6.Visible = True) Then
            btnF6_Click(Nothing, Nothing)
        End If
        If (e.KeyCode = Windows.Forms.Keys.F8 AndAlso btnF8.Enabled = True And btnF8.Visible = True) Then
            btnF8_Click(Nothing, Nothing)
        End If
        If (e.KeyCode = Windows.Forms.Keys.F9 AndAlso btnF9.Enabled = True And btnF9.Visible = True) Then
            btnF9_Click(Nothing, Nothing)
        End If

    End Sub

    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            Dim MaKH As DataTable

            Dim c As Integer
            ' Exports from dtDuLieu, so the grid's total row is not written to the sheet; an empty
            ' result exits before the cursor changes or Excel starts.
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()

            If dtExcel.Rows.Count = 0 Then
                Exit Sub
            End If
            Me.Cursor = Cursors.WaitCursor

            strFile = Application.StartupPath + "\BaoCao\Excels\Data\S10F_BC_CongNoPhaiThuChiTiet.xls"
            strTemplate = Application.StartupPath + "\BaoCao\Excels\S10F_BC_CongNoPhaiThuChiTiet.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.Application
            ' The template is copied to the Data path and opened there; the Data folder is emptied
            ' again after the workbook is released.
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)
            ' Xuat du lieu tu Datatable ra file excel
            Dim RowPos, ColPos As Integer
            RowPos = 0
            ' ColPos starts at 10 and advances by one per data row, with the row number written at
            ' column 0 and the row's fields from column 1.
            ColPos = 10
            ' Ver dong thu 3 voi so dong la so dong du lieu-2
            If dtExcel.Rows.Count > 2 Then
                ' Inserts count minus 2 rows starting after the first data position; with 5 data
                ' rows, 3 rows are inserted at position 11.
                tmp.InsertRow(oExcel, wBook, wSheets, ColPos + 1, dtExcel.Rows.Count - 2, 1)
            End If
            For c = 0 To dtExcel.Rows.Count - 1
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (c + 1).ToString(), ColPos, 0)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(c), ColPos, 1)
                ColPos = ColPos + 1
            Next
            ' Xuat thong tin khach hang 4
            MaKH = GetInfoKhachHang(strMaKH)
            ' Assumes GetInfoKhachHang returns at least one row; an empty result throws and ends
            ' in the outer Catch.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Khách hàng: " & MaKH.Rows(0)("TenKH"), 4, 0, , , , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.xlTextMaKH, , False)
            'Xuat thong tin ngay thang
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Microsoft.VisualBasic.Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Microsoft.VisualBasic.Format(dDenNgay, "dd/MM/yyyy"), 5, 0, , , , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.xlTextMaKH)
            If dtCompany.Rows.Count > 0 Then
                'Xuat ten cong ty
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, 0, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.xlTextTenCty, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_General, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, 2, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_General, , True)
            End If

            ' Releases the Excel objects before the cleanup of the Data folder below.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)

            Try
                ' Failures while deleting the temporary files are ignored so a finished export is
                ' not reported as an error.
                tmp.DeleteAllFileExcel(Application.StartupPath + "\BaoCao\Excels\Data\")
            Catch ex As Exception

            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Releases Excel only if the exporter object was already created.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " + vbNewLine + ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        ' bFind = 1 only marks the form for closing; bFind = 0 stores the new criteria and reloads
        ' both tables and the grid.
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
                DoDLVaoLuoi()
            Catch ex As Exception
                ' Closing needs a created window; before that, fClose makes Load close the form
                ' instead.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub


    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' When KichHoatTieuChiDangMo returns True no new dialog is made; otherwise a modeless
        ' dialog is opened and its later events reload this form.
        If KichHoatTieuChiDangMo(Me.aaEventFinding) Then Exit Sub
        Me.aaEventFinding = New S10F_BELTEVIK_CongNoPhaiThuChiTiet(2, o, sec, lg)

        aaEventFinding.Show()
    End Sub

#End Region

#Region "Hàm xây dựng dữ liệu chuẩn"
    ''' <summary>
    ''' Dates are passed as NVarChar text produced by DateForSQL, together with the customer code
    ''' and lg; on failure it shows a message and rethrows so the caller decides whether to close.
    ''' </summary>
    Private Function GetList() As DataTable
        Dim dt As DataTable
        Try
            o.Add_NewCommand("S10S_BC_CongNoPhaiThuChiTiet", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaKH", SqlDbType.NVarChar, strMaKH)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)

            dt = o.ExecCommand_ReturnTable(o.Get_NewCommand)


            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." + vbNewLine + ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Returns the scalar from S10F_LayCongNoDK_PhaiThu for the customer and start date, or 0 when
    ''' the query returns no row.
    ''' </summary>
    Private Function LayTienDK() As Double
        Try
            Dim dt As DataTable

            ' Single quotes in strMaKH are doubled so the code stays inside the SQL string
            ' literal.
            Dim SQLd As String = "select dbo.S10F_LayCongNoDK_PhaiThu('" + Replace(strMaKH, "'", "''") + "','" + DateForSQL(dTuNgay) + "')"
            dt = o.ExecQuery_ReturnTable(SQLd)
            If dt.Rows.Count > 0 Then
                Return dt.Rows(0)(0)
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw ex

        End Try
    End Function
    Private Sub FormatGrid()
        Try
            SetFormatGrid(g, "S10F_BC_CongNoPhaiThuChiTiet.g", o, lg)
            ' Columns whose saved width is 0, 1 or 2 are hidden; negative widths leave the column
            ' visible.
            For sCol As Integer = 1 To g.Cols.Count - 1
                If g.Cols(sCol).Width >= 0 And g.Cols(sCol).Width < 3 Then
                    g.Cols(sCol).Visible = False
                End If
            Next
            ' The last row of g is the total row appended by DoDLVaoLuoi, so it alone gets merging
            ' and the bold red style.
            If dtFind.Rows.Count > 0 Then
                ' Thanh tong cong
                g.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.RestrictCols
                g.Rows(g.Rows.Count - 1).AllowMerging = True
                Dim a As C1.Win.C1FlexGrid.CellStyle
                a = g.Styles.Add("st")

                '' Set mau nen
                a.BackColor = Color.Moccasin

                ' Set mau chu
                a.ForeColor = Color.Red

                ' Set font chu
                a.Font = New Font("Arial", 10, FontStyle.Bold)
                For sCol As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, sCol, a)
                Next
            End If


        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." + vbNewLine + ex.Message, , "Thong Bao")
        End Try
    End Sub
    Private Sub DoDLVaoLuoi()
        Try
            Dim Kho As DataTable
            ' The opening amount is set first because the closing amount below is computed from
            ' the text box.
            Me.txtDauKy.aaText = LayTienDK()
            Dim PSTangDB As Double = 0
            Dim PSGiamDB As Double = 0
            ' A total row is added only when rows exist; with none, both sums stay 0 and closing
            ' equals opening.
            If dtFind.Rows.Count > 0 Then
                Dim rNew As DataRow = dtFind.NewRow
                If lg.ToLower = "v".ToLower Then
                    rNew("SoCT") = "TỔNG CỘNG:"
                Else
                    rNew("SoCT") = "TOTAL:"
                End If
                rNew("PSTang") = Sum_Col(dtFind, "PSTang")
                PSTangDB = rNew("PSTang")
                rNew("PSGiam") = Sum_Col(dtFind, "PSGiam")
                PSGiamDB = rNew("PSGiam")
                dtFind.Rows.Add(rNew)
            End If
            ' Closing = opening + sum of PSTang - sum of PSGiam; opening 1000 with sums 500 and
            ' 200 gives 1300.
            Me.txtCuoiKy.aaText = Convert.ToDouble(CDec(Me.txtDauKy.aaText)) + PSTangDB - PSGiamDB
            ' Redraw is off while the source is swapped and formatted so g repaints once.
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            If dtFind.Rows.Count > 0 Then
                g.StartEditing(1, 1)
            End If
            ' Assumes the customer lookup returns a row; an empty result throws and is passed to
            ' the caller.
            Kho = GetInfoKhachHang(strMaKH)
            lblMaKhach.Text = strMaKH
            lblTenKhach.Text = CType(Kho.Rows(0)("TenKH"), String)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub PrintBC()
        Try
            Dim dtCongTy As DataTable
            Dim rInfo As DataRow
            Dim dtS As New DataSet
            Dim dtF As New DataTable
            dtCongTy = GetCompanyInfo()
            Dim rThamSo As DataRow
            dtCongTy.TableName = "dtCompany"
            ' Uses dtDuLieu, so the report rows carry no grid total row; totals travel in dtF
            ' instead.
            Dim dtInfo As DataTable = dtDuLieu.Copy
            dtInfo.TableName = "dtInfo"
            dtF.Columns.Add("TuNgay", System.Type.GetType("System.DateTime"))
            dtF.Columns.Add("DenNgay", System.Type.GetType("System.DateTime"))
            dtF.Columns.Add("TienDK", System.Type.GetType("System.Double"))
            dtF.Columns.Add("TienCK", System.Type.GetType("System.Double"))
            dtF.Columns.Add("MaKH")
            dtF.Columns.Add("TenKH")
            rInfo = dtF.NewRow
            rInfo("TuNgay") = dTuNgay
            rInfo("DenNgay") = dDenNgay
            rInfo("TienDK") = CDec(Me.txtDauKy.aaText)
            rInfo("TienCK") = CDec(Me.txtCuoiKy.aaText)
            rInfo("MaKH") = strMaKH
            rInfo("TenKH") = Me.lblTenKhach.Text
            dtF.Rows.Add(rInfo)
            ' Despite its name this table holds the single header row of dates, amounts and
            ' customer, not the grid rows.
            dtF.TableName = "dtFind"

            Dim dtThamSo As New DataTable
            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")
            rThamSo = dtThamSo.NewRow
            rThamSo("FormatDate") = FormatDate
            rThamSo("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(rThamSo)
            dtThamSo.TableName = "ThamSo"
            ' The four tables reach frmReport under the names dtCompany, dtInfo, dtFind and ThamSo
            ' set above.
            dtS.Tables.Add(dtCongTy)
            dtS.Tables.Add(dtInfo)
            dtS.Tables.Add(dtF)
            dtS.Tables.Add(dtThamSo)
            Dim frm As New POSReport.frmReport(dtS, "S10F_BC_CongNoPhaiThuChiTiet", o, lg)
            frm.Show()

        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, , "Thong Bao")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Dispatches on LoaiCT compared case-insensitively; the total row and any other type match no
    ''' branch and nothing opens.
    ''' </summary>
    Private Sub g_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles g.DoubleClick
        Try
            If g Is Nothing Then
                Exit Sub
            End If
            Dim HinhThuc As String = "TM"
            If g(g.Row, "LoaiCT").ToString.ToLower = "HDBH".ToLower Then
                Dim sta As New S04_BanHang.S04F_HoaDonBanSi(g(g.Row, "ID1"), o, sec, lg, strUser)
                CheckFormIsLoad(sta)
                Exit Sub
            End If
            If g(g.Row, "LoaiCT").ToString.ToLower = "TCN".ToLower Then
                ' TCN, TKH and TTK share the same handling: HinhThuc stays TM when the stored
                ' value is TM in any case, and every other value becomes NH before the
                ' S05F_PhieuThuTien form is opened with the row's ID1.
                HinhThuc = o.ExecQuery_Scalar("Select top 1 HinhThuc from S05T_ThuChiTien where ID1 ='" & Replace(Convert.ToString(g(g.Row, "ID1")), "'", "''") & "'")
                If HinhThuc.ToLower = "TM".ToLower Then
                    HinhThuc = "TM"
                Else
                    HinhThuc = "NH"
                End If
                Dim sta As New S05T_ThuChiTien.S05F_PhieuThuTien(g(g.Row, "ID1"), HinhThuc, o, sec, lg, strUser)
                CheckFormIsLoad(sta)
                Exit Sub
            End If
            If g(g.Row, "LoaiCT").ToString.ToLower = "TKH".ToLower Then
                HinhThuc = o.ExecQuery_Scalar("Select top 1 HinhThuc from S05T_ThuChiTien where ID1 ='" & Replace(Convert.ToString(g(g.Row, "ID1")), "'", "''") & "'")
                If HinhThuc.ToLower = "TM".ToLower Then
                    HinhThuc = "TM"
                Else
                    HinhThuc = "NH"
                End If
                Dim sta As New S05T_ThuChiTien.S05F_PhieuThuTien(g(g.Row, "ID1"), HinhThuc, o, sec, lg, strUser)
                CheckFormIsLoad(sta)
                Exit Sub
            End If
            If g(g.Row, "LoaiCT").ToString.ToLower = "TTK".ToLower Then
                HinhThuc = o.ExecQuery_Scalar("Select top 1 HinhThuc from S05T_ThuChiTien where ID1 ='" & Replace(Convert.ToString(g(g.Row, "ID1")), "'", "''") & "'")
                If HinhThuc.ToLower = "TM".ToLower Then
                    HinhThuc = "TM"
                Else
                    HinhThuc = "NH"
                End If
                Dim sta As New S05T_ThuChiTien.S05F_PhieuThuTien(g(g.Row, "ID1"), HinhThuc, o, sec, lg, strUser)
                CheckFormIsLoad(sta)
            End If
        Catch ex As Exception
            MessageBox.Show("Lỗi:" & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

End Class
