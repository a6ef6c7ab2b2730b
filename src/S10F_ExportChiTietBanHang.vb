' A Windows form loads sales detail rows for a date range from a stored procedure into a grid, and
' can write them into a copy of an Excel template. The constructors store the language, connection
' and user in shared mdlBaoCao fields, and the other methods read them from there. Load builds the
' security object and applies permissions. F6 fills dtDuLieu through GetList and formats the grid.
' F8 exports a copy of that table, so F6 must run first.
Imports sys_Utility.sys_Utility
''' <summary>
''' Control xuất dữ liệu
''' </summary>
Public Class S10F_ExportChiTietBanHang

#Region " Code Designe "
 
    Private Sub S10F_ExportChiTietBanHang_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.aaSaveFormatGrids
        ' Saves the grid layout under the same key that FormatGrid reads back through
        ' SetFormatGrid, so column widths persist between sessions.
        sys_Utility.sys_Utility.SaveFormatGrid(g, "S10F_ExportChiTietBanHang.g")
    End Sub

    Private Sub S10F_ExportChiTietBanHang_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Phân quyền
            sec = New sg_Sercurity.sg_Sercurity(mdlBaoCao.o, mdlBaoCao.strUser, mdlBaoCao.lg)
            ' Replaces whatever security object the constructor received with one built from the
            ' shared connection, user and language before applying permissions.
            sec.aaSet_Control(Me, mdlBaoCao.lg)
            sec.aaSetPermission(Me)
            ' Both pickers default to today, so a first F6 queries only the current day.
            dtpTuNgay.aaValue = Date.Now
            dtpDenNgay.aaValue = Date.Now
            ' Khai báo giá trị khởi tạo
            If dm2 Is Nothing Then
                dm2 = New S00_DanhMuc.S00C_DanhMuc(mdlBaoCao.o, mdlBaoCao.lg)
            End If
            If fClose Then Me.Close()
        Catch ex As Exception
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End Try

    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        sec = New sg_Sercurity.sg_Sercurity
        ' Writes shared module fields, so this default Vietnamese language and new connection
        ' replace any values other code had set in mdlBaoCao.
        mdlBaoCao.lg = "v"
        mdlBaoCao.o = New sys_ConData.sys_ConData()
        dm2 = New S00_DanhMuc.S00C_DanhMuc(mdlBaoCao.o, mdlBaoCao.lg)
    End Sub

    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        sec = objSec
        ' The caller's connection, language and user become module-wide state that GetList and
        ' FormatGrid use through o and lg.
        mdlBaoCao.lg = strLang
        mdlBaoCao.o = objData
        mdlBaoCao.strUser = User
        dm2 = New S00_DanhMuc.S00C_DanhMuc(mdlBaoCao.o, mdlBaoCao.lg)
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' A shortcut only fires when its button is both enabled and visible, so permissions that
        ' hide or disable a button also block its key.
        If e.KeyCode = Keys.F6 AndAlso (btnF6.Enabled And btnF6.Visible) Then
            btnF6_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.F8 AndAlso (btnF8.Enabled And btnF8.Visible) Then
            btnF8_Click(Nothing, Nothing)
        End If
    End Sub

#End Region

   
    
#Region " Private Variables "

    ' Biến phân quyền
    Private fClose As Boolean = False
    Private sec As sg_Sercurity.sg_Sercurity
    Private dTuNgay, dDenNgay As Date
    Private strMaNV As String
    Private dtFind As DataTable
    Private dtDuLieu As DataTable
#End Region

    
#Region " Buttons Methods "
    ''' <summary>
    ''' XUẤT FILE EXCEL
    ''' </summary>
    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            ' Export does nothing until F6 has loaded data, and it also exits quietly when the
            ' result has no rows.
            If dtDuLieu Is Nothing Then Exit Sub
            ' Works on a copy so the export never alters the table bound to the grid.
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            If dtExcel.Rows.Count = 0 Then
                Exit Sub
            End If
            Me.Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_ExportChiTietBanHang.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_ExportChiTietBanHang.xls"
            Dim i, R As Integer : i = 0
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.ApplicationClass
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)


            ' Data starts on sheet row 5. For 10 rows, 8 rows are inserted at row 6 and rows 5 to
            ' 14 are filled, one DataRow per sheet row.
            i = 5
            If dtExcel.Rows.Count > 2 Then tmp.InsertRow(oExcel, wBook, wSheets, i + 1, dtExcel.Rows.Count - 2, 1)
            For R = 0 To dtExcel.Rows.Count - 1
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(R), i, 0, -1, -1, False, False, 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center, 0, False, 1)
                i += 1
            Next
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "", 0, 8, -1, -1, False, False, 10, sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right, 0, True, 1)
            ' Releases the Excel objects. The catch block below repeats this so Excel is released
            ' even when writing fails.
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try
                ' Cleanup errors are swallowed so a failed delete is not reported after a
                ' successful export.
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' LẤY DỮ LIỆU ĐẶT VÀO GRID
    ''' </summary>
    Private Sub btnF6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF6.Click
        Try
            ' GetList shows its own message and rethrows, so returning here leaves the grid bound
            ' to its previous data.
            dtDuLieu = GetList()
        Catch ex As Exception
            ' GetList already showed the error message
            Exit Sub
        End Try
        ' Redraw stays off during binding and formatting so the grid repaints once.
        g.Redraw = False
        g.DataSource = dtDuLieu
        FormatGrid()
        g.Redraw = True
    End Sub

#End Region

#Region " Các hàm chung "

    ' Lấy danh sách
    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_ExportChiTietHoaDonBanHang ", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            ' Dates go to the procedure as NVarChar text produced by DateForSQL, not as date
            ' parameters.
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dtpTuNgay.aaValue))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dtpDenNgay.aaValue))
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim DangTimtable As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return DangTimtable

        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Throw ex
        End Try
    End Function
    ' Định dạng lưới
    Private Sub FormatGrid()
        Try
            sys_Utility.sys_Utility.SetFormatGrid(g, "S10F_ExportChiTietBanHang.g", o, lg)
            ' Starts at column 1, skipping column 0. After the saved format is applied, a width of
            ' 0 to 2 hides the column. A width of 2 is hidden, while 3 or a negative width stays
            ' visible.
            For i As Integer = 1 To g.Cols.Count - 1
                If (g.Cols(i).Width >= 0 And g.Cols(i).Width < 3) Then
                    g.Cols(i).Visible = False
                End If
            Next
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub

#End Region

End Class
