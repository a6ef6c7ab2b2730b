' Builds a restaurant summary report for a date range and an employee code, shown in a grid and
' exportable to Excel or a printed report. Each constructor opens the criteria dialog modally, and
' the dialog's aaEventFinding event does the work. It stores the criteria, fetches rows with
' GetList into dtDuLieu, binds a copy to the grid, then formats it and adds two subtotal levels.
' F6 reopens the criteria dialog without blocking, F8 exports dtDuLieu to an Excel template, and
' F9 passes it to the report form. fClose carries a cancel or failure from the constructor-time
' dialog to Load, which then closes the form.
Imports System.Data.SqlClient

Public Class S10F_BCTongHopNhaHang

#Region "Khai bao bien"
    ''' <summary>
    ''' Criteria dialog whose aaEventFinding event supplies the dates, the employee code and a flag;
    ''' btnF6 replaces this instance with a new one.
    ''' </summary>
    WithEvents aaEventFinding As S10F_BELTEVIK_BCTongHopNhaHang

    Private sec As sg_Sercurity.sg_Sercurity

    ''' <summary>
    ''' Last accepted range; GetList, the Excel heading and PrintBC all read it.
    ''' </summary>
    Private dTuNgay As Date
    Private dDenNgay As Date

    Private strMaNV As String

    ''' <summary>
    ''' Grid source, a copy of dtDuLieu; export and print read dtDuLieu instead.
    ''' </summary>
    Private dtFind As DataTable
    ''' <summary>
    ''' Set when the dialog is cancelled or loading fails before the form has a window handle; Load
    ''' closes the form when it is True.
    ''' </summary>
    Dim fClose As Boolean = False
    Private dtDuLieu As DataTable
#End Region

    ''' <summary>
    ''' Saves the layout under the same key that FormatGrid passes to SetFormatGrid, so the next
    ''' load restores it.
    ''' </summary>
    Private Sub S10F_BCTongHopNhaHang_aaSaveFormatGrids(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        sys_Utility.sys_Utility.SaveFormatGrid(CType(g, C1.Win.C1FlexGrid.C1FlexGrid), "S10F_BCTongHopNhaHang.g")
    End Sub

    Private Sub S10F_BCTongHopNhaHang_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Load builds a new security object from the current user and language, replacing the
            ' one set in the constructor, then applies control texts and permissions.
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            ' The date and number formats read here are used later by the Excel export and
            ' PrintBC.
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")

            ' The criteria dialog ran inside the constructor, before the form was shown, so a
            ' cancel or failure there can only close the form now.
            If fClose = True Then Me.Close()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Creates its own connection, with language "v".
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
        dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)

        aaEventFinding = New S10F_BELTEVIK_BCTongHopNhaHang(o, sec, lg)
        ' ShowDialog blocks until the dialog closes, so its event, and the data load, finish
        ' before the constructor returns.
        aaEventFinding.ShowDialog()
    End Sub
    'Form khi goi duoc su dung trong het cac chuong trinh
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        InitializeComponent()
        ' Reuses the caller's connection, security object and language instead of creating new
        ' ones.
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)

        aaEventFinding = New S10F_BELTEVIK_BCTongHopNhaHang(o, sec, lg)
        aaEventFinding.ShowDialog()
    End Sub

    'Xu ly phim tat
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' A shortcut acts only when its button is both enabled and visible, so a button hidden or
        ' disabled by permissions cannot be reached from the keyboard.
        If e.KeyCode = Windows.Forms.Keys.F6 AndAlso (btnF6.Enabled And btnF6.Visible) Then
            btnF6_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Windows.Forms.Keys.F8 AndAlso (btnF8.Enabled And btnF8.Visible) Then
            btnF8_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Windows.Forms.Keys.F9 AndAlso (btnF9.Enabled And btnF9.Visible) Then
            btnF9_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' Works on a copy of the loaded rows and stops before opening Excel when there are
            ' none.
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()

            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor

            ' strFile is a working copy in the Data folder, built from the template; the Data
            ' folder is emptied after export.
            strFile = Application.StartupPath + "\BaoCao\Excels\Data\S10F_BCTongHopNhaHang.xls"
            strTemplate = Application.StartupPath + "\BaoCao\Excels\S10F_BCTongHopNhaHang.xls"
            Dim dong As Integer = 0
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)

            ' Data starts at sheet row 7 and the insert leaves two rows to the template; with 5
            ' data rows, 3 rows are inserted at index 8.
            dong = 7
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel:=oExcel, wBook:=wBook, wSheets:=wSheets, RowIndex:=dong + 1, iRowCopy:=(dtExcel.Rows.Count - 2), iRowStart:=1)
            End If
            Dim i As Integer = 0
            For i = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets a 1-based sequence number, and the data row's fields are written
                ' from column 1 onward.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (i + 1).ToString(), dong, 0, isTextAlign:=sys_ExportExcel.sys_ExportExcel.isTextAlign.E)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), dong, 1, isTextAlign:=sys_ExportExcel.sys_ExportExcel.isTextAlign.E)
                dong = dong + 1
            Next

            ' The range heading goes to row 4; the company name, address and phone fill rows 0 to
            ' 2 when company info exists.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") + " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0, isTextAlign:=sys_ExportExcel.sys_ExportExcel.isTextAlign.H)

            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, , 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, 1, isTextAlign:=sys_ExportExcel.sys_ExportExcel.isTextAlign.H)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, 2, 1, isTextAlign:=sys_ExportExcel.sys_ExportExcel.isTextAlign.H)
            End If

            ' Excel is released before the Data folder is cleared; a failure while deleting is
            ' ignored so the export still counts as done.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath + "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try
            Me.Cursor = Cursors.Arrow
        Catch ex As Exception
            Me.Cursor = Cursors.Arrow
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " + vbNewLine + ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    ''' <summary>
    ''' bFind 1 means cancel and only sets fClose; bFind 0 runs the search; any other value does
    ''' nothing.
    ''' </summary>
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal MaNV As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding
        If bFind = 1 Then
            fClose = True
        End If
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaNV = MaNV

                ' GetList shows its own message before rethrowing, so this handler only closes the
                ' form.
                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy

                DoDLVaoLuoi()
            Catch ex As Exception
                ' From F6 the form already has a handle and closes at once; from a constructor it
                ' has none yet, so Load closes it.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
                Exit Sub
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        ' When the helper returns True, no new dialog is created.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' This overload is shown modelessly, so its event arrives while the form is visible and
        ' reloads the grid in place.
        aaEventFinding = New S10F_BELTEVIK_BCTongHopNhaHang(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub

#Region "Load du lieu vao grid"
    Private Function GetList() As DataTable
        Try
            ' Dates are sent as strings built by DateForSQL, together with the employee code and
            ' the language.
            o.Add_NewCommand("S00S_BaoCaoTongHop ", 1)
            o.Add_MyParametersCommand("@FromDate", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@ToDate", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@MaNV", SqlDbType.NVarChar, strMaNV)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." + vbNewLine + ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' Rethrows after the message so the event handler can close the form.
            Throw ex
        End Try
    End Function


    'Format luoi
    Private Sub FormatGrid()
        Try
            sys_Utility.sys_Utility.SetFormatGrid(CType(g, C1.Win.C1FlexGrid.C1FlexGrid), "S10F_BCTongHopNhaHang.g", o, lg)

            Dim i As Integer
            ' Starting at 1 skips column 0; saved widths from 0 to 2 hide a column, while a width
            ' of -1 leaves it visible.
            For i = 1 To g.Cols.Count - 1
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then
                    g.Cols(i).Visible = False
                End If
            Next
            ' Subtotals come after the saved layout is applied.
            DoSubtotals()
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." + vbNewLine + ex.Message, , "Thong Bao")
        End Try
    End Sub

    'Tao cong
    Private Sub DoSubtotals()
        With g
            .Redraw = False
            ' The outline tree is drawn in grid column 3.
            .Tree.Column = 3
            .Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Complete
            Dim SoLuongCol As Integer = g.Cols("SoLuong").Index
            Dim ThanhTienCol As Integer = g.Cols("ThanhTien").Index
            Dim CKCol As Integer = g.Cols("CK").Index
            ' CKTienHang is summed only when the data has that column; a column at position 0
            ' would also count as absent.
            Dim CKTienHang As Integer = If(dtFind.Columns.IndexOf("CKTienHang") > 0, g.Cols("CKTienHang").Index, -1)
            Dim TamTinhCol As Integer = g.Cols("TamTinh").Index
            Dim CKBanCol As Integer = g.Cols("CKBan").Index
            Dim PhucVuCol As Integer = g.Cols("PhucVu").Index

            Dim TienThueColIndex As Integer = g.Cols("TienThue").Index
            Dim TotalColIndex As Integer = g.Cols("Total").Index


            ' Clearing first stops subtotals from stacking, because every search rebinds the grid
            ' and runs this again.
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Clear) ' remove any existing subtotals
            ' Level 1 groups on grid column 1 and level 2 on column 2, summing the same money and
            ' quantity columns at each level, with the group value as caption.
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, SoLuongCol, "{0}") ' Tong - 1
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, ThanhTienCol, "{0}") ' Tong - 1
            If CKTienHang > -1 Then .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, CKTienHang, "{0}") ' Tong - 1
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, TamTinhCol, "{0}") ' Tong - 1
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, CKBanCol, "{0}") ' Tong - 1
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, PhucVuCol, "{0}") ' Tong - 1
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, TienThueColIndex, "{0}") ' Tong - 1
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, 1, TotalColIndex, "{0}") ' Tong - 1

            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 2, 2, SoLuongCol, "{0}") ' Tong - 2
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 2, 2, ThanhTienCol, "{0}") ' Tong - 2
            If CKTienHang > -1 Then .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 2, 2, CKTienHang, "{0}") ' Tong - 2
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 2, 2, TamTinhCol, "{0}") ' Tong - 2
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 2, 2, CKBanCol, "{0}") ' Tong - 2
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 2, 2, PhucVuCol, "{0}") ' Tong - 2
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 2, 2, TienThueColIndex, "{0}") ' Tong - 2
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 2, 2, TotalColIndex, "{0}") ' Tong - 2

            ' Both subtotal levels share the Moccasin background and bold brown Tahoma font;
            ' Subtotal0 only gets colours.
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal0).BackColor = Color.Moccasin
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal0).ForeColor = Color.Black
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal1).BackColor = Color.Moccasin
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal1).ForeColor = Color.Brown
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal1).Font = New Font("Tahoma", 10, FontStyle.Bold)
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal2).BackColor = Color.Moccasin
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal2).ForeColor = Color.Brown
            .Styles(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal2).Font = New Font("Tahoma", 10, FontStyle.Bold)
            .Redraw = True
        End With
    End Sub

    Private Sub DoDLVaoLuoi()
        Try
            If dtFind.Rows.Count > 0 Then
            End If

            ' Redraw stays off through binding, layout and subtotals so the grid repaints once.
            g.Redraw = False
            g.DataSource = dtFind

            FormatGrid()

            g.Redraw = True
            If dtFind.Rows.Count > 0 Then
                g.StartEditing(1, 1, ChrW(0))
            End If
        Catch ex As Exception
            ' Redraw is restored on error so the grid does not stay frozen.
            g.Redraw = True
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub


#End Region

    'Bang tong hop
    Private Sub PrintBC()
        Try
            ' Local table that shadows the dtFind field; it holds one row with the selected range.
            Dim dtFind As New DataTable
            Dim drFind As DataRow

            Dim ds As New DataSet
            Dim dtCom As DataTable
            dtCom = GetCompanyInfo()
            dtCom.TableName = "dtCompany"
            ' Uses all loaded rows, not the grid's subtotal rows.
            Dim dt As DataTable = dtDuLieu.Copy()
            dt.TableName = "dtInfo"
            dtFind.Columns.Add("TuNgay", System.Type.GetType("System.DateTime"))
            dtFind.Columns.Add("DenNgay", System.Type.GetType("System.DateTime"))

            drFind = dtFind.NewRow()
            drFind("TuNgay") = dTuNgay
            drFind("DenNgay") = dDenNgay
            dtFind.Rows.Add(drFind)

            dtFind.TableName = "dtFind"
            ' Tham so
            Dim dtSoLe As New DataTable
            Dim drSoLe As DataRow
            dtSoLe.Columns.Add("FormatDate")
            dtSoLe.Columns.Add("FormatNumReport")
            drSoLe = dtSoLe.NewRow
            drSoLe("FormatDate") = FormatDate
            drSoLe("FormatNumReport") = formatNumReport
            dtSoLe.Rows.Add(drSoLe)
            dtSoLe.TableName = "ThamSo"

            ' The report form gets four tables named dtCompany, dtInfo, dtFind and ThamSo,
            ' together with the report key S10F_BCTongHopNhaHang.
            ds.Tables.Add(dtCom)
            ds.Tables.Add(dt)
            ds.Tables.Add(dtFind)

            ds.Tables.Add(dtSoLe)

            Dim frm As New POSReport.frmReport(ds, "S10F_BCTongHopNhaHang", o, lg)
            frm.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" + ex.Message, , "Thong Bao")
        End Try
    End Sub
End Class
