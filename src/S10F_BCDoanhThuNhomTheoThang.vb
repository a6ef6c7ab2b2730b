' Runs a stored procedure over a month/year range, displays the result with a totals row, and
' exports it to an Excel template or to a report form. F6 calls GetList, keeps the result in
' dtDuLieu, and binds a copy (dtFind) through DoDLVaoLuoi. F8 and F9 both read dtDuLieu, so they
' rely on F6 having filled it first. Load applies permissions and reads the date and number
' formats that both export paths use later.
Imports sg_Sercurity.sg_Sercurity
Imports sys_Utility.sys_Utility
Imports System.Data.SqlClient
Imports POSReport
Public Class S10F_BCDoanhThuNhomTheoThang
    Inherits sys_InheritsForm.Template_4
#Region "Khai bao bien"

    Dim sec As sg_Sercurity.sg_Sercurity
    ''' <summary>
    ''' Only the display path uses this copy. The exports read dtDuLieu, so display changes never
    ''' reach them.
    ''' </summary>
    Dim dtFind As DataTable
    Dim fClose As Boolean = False 'Bien nay de kiem tra neu quyen nhin thay form bang false thi se cho dong lai
    Dim dtDuLieu As DataTable 'Meo: Chi khai bao bien 1 lan o dau thoi
#End Region

#Region "Ham su kien"
    ''' <summary>
    ''' The key here matches the one FormatGrid passes to SetFormatGrid, so a saved layout is the
    ''' one restored on the next bind.
    ''' </summary>
    Private Sub S10F_BCDoanhThuNhomTheoThang_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.aaSaveFormatGrids
        sys_Utility.sys_Utility.SaveFormatGrid(g, "S10F_BCDoanhThuNhomTheoThang.g")
    End Sub

    Private Sub S10F_BCDoanhThuNhomTheoThang_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' This replaces whatever object either constructor stored in sec, building a new one
            ' from o, strUser and lg.
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            If fClose = True Then 'Te ra la neu disable khong cho nhin thay form nay thi no goi cai form day ra roi close no lien
                Me.Close()
            End If
            ' dm2 is created only when nothing has set it yet. The three format parameters are
            ' then read on every load.
            If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
            ' The defaults cover January to the current month of the current year. For example, a
            ' load in May 2024 gives 1-2024 to 5-2024.
            numThang01.Value = 1
            numThang02.Value = System.DateTime.Now.Month
            numNam01.Value = System.DateTime.Now.Year
            numNam02.Value = System.DateTime.Now.Year

        Catch ex As Exception
            ' Any failure during load closes the form after its message.
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub
#End Region

#Region "Ham khoi tao"
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        sec = New sg_Sercurity.sg_Sercurity()
        ' This constructor leaves strUser unset, and Load passes it on to the security object.
        lg = "v"
        o = New sys_ConData.sys_ConData()
    End Sub

    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
    End Sub
#End Region

#Region "Khai bao ham"
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' A key triggers its handler only while its button is both enabled and visible, so a
        ' button hidden or disabled by permissions also blocks its shortcut.
        If e.KeyCode = Keys.F6 AndAlso (btnF6.Enabled = True And btnF6.Visible = True) Then btnF6_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F8 AndAlso (btnF8.Enabled = True And btnF8.Visible = True) Then btnF8_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F9 AndAlso (btnF9.Enabled = True And btnF9.Visible = True) Then btnF9_Click(Nothing, Nothing)
    End Sub

    Private Sub btnF8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' This copy is taken before the empty check. With no rows, the handler exits before
            ' any workbook is created.
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BCDoanhThuNhomTheoThang.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BCDoanhThuNhomTheoThang.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)
            '---------------Day Du lieu vao Excel---------------
            Dim countRowExel As Integer = 0
            ' Data starts at row index 7. With 5 rows, 3 extra rows are inserted from index 8, and
            ' the rows are written at indices 7 through 11.
            countRowExel = 7
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, countRowExel + 1, dtExcel.Rows.Count - 2)
            End If
            For i As Integer = 0 To dtExcel.Rows.Count - 1
                ' Each sheet row gets its 1-based sequence number first, then the DataRow's
                ' values, on the same row index.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (i + 1).ToString, countRowExel)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), countRowExel, 1)
                countRowExel += 1
            Next
            '----------Tu ngay den ngay ----------
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ " & numThang01.Value.ToString & "-" & numNam01.Value.ToString & " đến " & numThang02.Value.ToString & "-" & numNam02.Value.ToString, 4, , , , , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right)

            ' Company name, address and phone fill the first three rows only when GetCompanyInfo
            ' returns at least one row.
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, 0, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, 1, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, 2, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center, , True)
            End If

            ' The workbook is released before the data folder is emptied. A failed delete is
            ' swallowed so it can't turn a finished export into an error.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' If the failure came before tmp was first assigned, there is nothing to release.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnF9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub

    Private Sub btnF6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF6.Click
        Try
            ' The order matters: fetch, copy, then bind. DoDLVaoLuoi binds dtFind, so it must be
            ' refreshed before the call.
            dtDuLieu = GetList()
            dtFind = dtDuLieu.Copy()
            DoDLVaoLuoi()
        Catch ex As Exception
            MessageBox.Show("Lỗi:" & ex.Message, "RalneTix", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BCDoanhThuNhomTheoThang", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuThang", SqlDbType.Int, numThang01.Value)
            o.Add_MyParametersCommand("@TuNam", SqlDbType.Int, numNam01.Value)
            o.Add_MyParametersCommand("@DenThang", SqlDbType.Int, numThang02.Value)
            o.Add_MyParametersCommand("@DenNam", SqlDbType.Int, numNam02.Value)
            ' The command is built from the preceding Add calls, so the four parameters must be
            ' added after Add_NewCommand and before Get_NewCommand.
            Dim dtResult As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand())
            Return dtResult
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "RalneTix")
            ' Rethrowing makes btnF6_Click show its own message and skip binding, so the user sees
            ' two messages and the previous data stays.
            Throw ex
        End Try
    End Function

    Private Sub FormatGrid()
        Try
            Try 'Dinh dang lai kieu hien thi tren luoi
                ' Layout errors are ignored, so a missing saved format leaves the default columns
                ' instead of stopping the bind.
                SetFormatGrid(g, "S10F_BCDoanhThuNhomTheoThang.g", o, lg)
            Catch ex As Exception
            End Try
            'An cac cot co do rong nho hon 3, vi cac cot nay gan tinh chat ko can hien thi khi ma style luoi bo qua
            For i1 As Integer = 1 To g.Cols.Count - 1
                ' Only widths 0, 1 and 2 are hidden, and column 0 is never checked. A negative
                ' width falls outside the test and stays visible.
                If g.Cols(i1).Width >= 0 And g.Cols(i1).Width < 3 Then
                    g.Cols(i1).Visible = False
                End If
            Next
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

    Private Sub DoDLVaoLuoi()
        Try
            ' Redraw stays off while the source is swapped and the columns are reformatted, so the
            ' intermediate states are not painted.
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            If dtFind.Rows.Count > 0 Then
                ' The totals row is added to g, not to dtFind. Sum_Col therefore sums only data
                ' rows, and dtDuLieu never gains a totals row.
                g.Rows.Insert(g.Rows.Count)
                g(g.Rows.Count - 1, "TienHang") = Sum_Col(dtFind, "TienHang")
                g(g.Rows.Count - 1, "TienThue") = Sum_Col(dtFind, "TienThue")
                g(g.Rows.Count - 1, "TienCK") = Sum_Col(dtFind, "TienCK")
                g(g.Rows.Count - 1, "PhiPhucVu") = Sum_Col(dtFind, "PhiPhucVu")
                g(g.Rows.Count - 1, "TongTien") = Sum_Col(dtFind, "TongTien")
                ' A style named "st" is added on every bind. It then colours each non-fixed cell
                ' of the last row.
                Dim sty As C1.Win.C1FlexGrid.CellStyle = g.Styles.Add("st")
                sty.BackColor = Color.Moccasin
                sty.ForeColor = Color.Red
                sty.Font = New Font("Arial", 10, FontStyle.Bold)
                For j1 As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, j1, sty)
                Next
                g.StartEditing(1, 1, ControlChars.NullChar)
            End If
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "RalneTix")
        End Try
    End Sub

    Private Sub PrintBC()
        Try
            Dim cms As DataTable = GetCompanyInfo()
            cms.TableName = "dtCompany"
            ' frmReport receives all four tables in one DataSet, told apart by their names. Here
            ' "dtFind" holds the date range, not the displayed copy.
            Dim dt As DataTable = dtDuLieu.Copy
            dt.TableName = "dtInfo"
            Dim dt1 As New DataTable
            dt1.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dt1.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            Dim dr As DataRow = dt1.NewRow()
            ' The start date is always the first day of the start month.
            dr("TuNgay") = New DateTime(CInt(numNam01.Value), CInt(numThang01.Value), 1)
            ' The end date is the last day of the end month. For 2-2024, 1 Feb 2024 plus one month
            ' is 1 Mar, minus one day is 29 Feb 2024.
            dr("DenNgay") = New DateTime(CInt(numNam02.Value), CInt(numThang02.Value), 1).AddMonths(1).AddDays(-1)
            dt1.Rows.Add(dr)
            dt1.TableName = "dtFind"
            Dim dtReport As New DataSet
            dtReport.Tables.Add(cms)
            dtReport.Tables.Add(dt)
            dtReport.Tables.Add(dt1)
            ' A one-row table carries the formats read at load, so the report can format dates and
            ' numbers the same way.
            Dim dtThamSo As New DataTable
            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")
            Dim drt As DataRow
            drt = dtThamSo.NewRow
            drt("FormatDate") = FormatDate
            drt("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(drt)
            dtThamSo.TableName = "ThamSo"
            dtReport.Tables.Add(dtThamSo)
            Dim frm As New frmReport(dtReport, "S10F_BCDoanhThuNhomTheoThang", o, lg)
            frm.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
#End Region

End Class
