' Loads a report for a range of years picked in numNam01 and numNam02 and shows it, exports it to
' Excel or prints it. F6 runs the stored procedure and keeps the result in dtDuLieu. It then binds
' a copy, dtFind, to g and appends a styled totals row. F8 and F9 both read dtDuLieu, so they have
' data only after F6 has run. Load must run first: it builds sec and reads the date and number
' formats that the export and the report reuse.
Imports sg_Controls.sg_Grid
Imports sg_Sercurity.sg_Sercurity
Public Class S10F_BCDoanhThuNhomTheoNam
#Region "Biến toàn cục"
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim dtFind As DataTable
    ''' <summary>
    ''' Nothing shown here sets this to True, so the check in Load only closes the form if it is set
    ''' elsewhere.
    ''' </summary>
    Dim fClose As Boolean = False
    ''' <summary>
    ''' Holds the latest result of GetList. The F8 export and the F9 report both copy from it rather
    ''' than from what g shows.
    ''' </summary>
    Dim dtDuLieu As DataTable
#End Region
#Region "Biến panel template"
#End Region
#Region "Sự kiện khác"
    Private Sub S10F_BCDoanhThuNhomTheoNam_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        ' Stores g's layout under the form name plus ".g". FormatGrid reads it back from that same
        ' key.
        sys_Utility.sys_Utility.SaveFormatGrid(g, Me.Name + ".g")
    End Sub
    Private Sub S10F_BCDoanhThuNhomTheoNam_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' dò font
            sec = New sg_Sercurity.sg_Sercurity(o:=o, strUser:=strUser, lg:=lg)
            sec.aaSet_Control(Me, lg)
            '=> phân quyền dữ liệu của form
            sec.aaSetPermission(Me)
            ' Close runs inside Load, after the permission step, so the rest of this handler still
            ' runs before the form goes away.
            If fClose Then Me.Close()

            ' dm2 is created only once and is reused when it already exists.
            If dm2 Is Nothing Then
                dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            End If
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
            ' Defaults the range to the previous year through the current year.
            numNam01.Value = Date.Now.Year - 1
            numNam02.Value = Date.Now.Year
        Catch ex As Exception
            ' Any failure during setup closes the form, since the formats and sec that later
            ' handlers depend on may be missing.
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try

    End Sub
#End Region
#Region "Khởi tạo"
    Public Sub New()
        InitializeComponent()
        sec = New sg_Sercurity.sg_Sercurity
        ' The parameterless constructor falls back to "v" and a fresh connection object; strUser
        ' is left unset.
        lg = "v"
        o = New sys_ConData.sys_ConData
    End Sub
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        InitializeComponent()
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Each key only fires its button's handler while that button is both enabled and visible,
        ' so hidden or disabled actions cannot be reached by keyboard.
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
#End Region

  
#Region "SU KIEN BUTTON"
    Private Sub btnF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF8.Click
        Try
            dtExcel = dtDuLieu.Copy
            dtCompany = GetCompanyInfo()
            ' An empty result exits before Excel is started, so no workbook is created or cleaned
            ' up.
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\S10F_BCDoanhThuNhomTheoNam.xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\S10F_BCDoanhThuNhomTheoNam.xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate, True)
            oExcel = New Excel.Application
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets)
            Dim dong As Integer = 0
            ' Data starts at row index 7 of the template. For 5 rows, 3 rows are inserted after
            ' it, and the data fills indices 7 through 11. With 1 or 2 rows nothing is inserted
            ' and the rows already in the template are used.
            dong = 7
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, dong + 1, dtExcel.Rows.Count - 2)
            End If
            For i As Integer = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets a running number starting at 1, and the DataRow's fields are
                ' written from column 1 onward.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, (i + 1).ToString, dong, 0)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), dong, 1)
                dong += 1
            Next
            ' The year range goes into row index 4, right-aligned, and the company name, address
            ' and phone go into rows 0 to 2.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ " & numNam01.Value.ToString & " đến " & numNam02.Value.ToString, 4, 0, , , , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Right)
            If dtCompany.Rows.Count > 0 Then
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyName"), 0, 0, 0, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Left, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("CompanyAddress"), 1, 0, 1, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center, , True)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0).Item("Tel"), 2, 0, 2, 1, , , , sys_ExportExcel.sys_ExportExcel.isTextAlign.TextAlign_Center, , True)
            End If
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            ' Failure to clear the Data folder is ignored so that an export that has already
            ' finished is not reported as an error.
            Try
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception
            End Try
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Releases Excel on failure only when the export helper was created. When the error
            ' came earlier, there is nothing to release.
            If tmp IsNot Nothing Then
                tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            End If
            MessageBox.Show("Lỗi: " & vbNewLine & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        PrintBC()
    End Sub
    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        Try
            'Load dữ liệu,Format lưới,Đỗ dữ liệu vào lưới
            dtDuLieu = GetList()
            ' g is bound to this copy, not to dtDuLieu, so the data that export and print use
            ' stays separate from the grid's binding.
            dtFind = dtDuLieu.Copy
            DoDLVaoLuoi()
        Catch ex As Exception
            MessageBox.Show("Lỗi:" & ex.Message, "RalneTix", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

#End Region
#Region "CO SO DU LIEU"
    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand(CommandName:="S10S_BCDoanhThuNhomTheoNam", cmdtype:=sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@TuNam", SqlDbType.Int, numNam01.Value)
            o.Add_MyParametersCommand("@DenNam", SqlDbType.Int, numNam02.Value)
            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)
            Return dt
        Catch ex As Exception
            ' The message is shown here and the exception is rethrown, so btnF6 shows a second
            ' message and leaves the data and grid as they were.
            MsgBox("Không lấy được dữ liệu." & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "RalneTix")
            Throw ex
        End Try
    End Function
#End Region
#Region "CO SO VAN TAI LIEU"
    Private Sub FormatGrid()
        Dim j As Integer
        Try
            Dim _err As Exception
            'Lấy thiết lập giao diện đã được lưu trước đó
            Try
                sys_Utility.sys_Utility.SetFormatGrid(g, Me.Name & ".g", o, lg)
            Catch ex As Exception
                ' A failure to restore the saved layout is kept aside so that the narrow-column
                ' hiding below still runs.
                _err = ex
            End Try

            'Ẩn cột có chiều rộng từ 0-3twips
            For j = 1 To g.Cols.Count - 1
                ' Starts at column 1, so column 0 is never hidden. Any column narrower than 3 is
                ' treated as one the user collapsed.
                If (g.Cols(j).Width >= 0 And g.Cols(j).Width < 3) Then _
                g.Cols(j).Visible = False
            Next
        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Exit Sub
        End Try
    End Sub
    Private Sub DoDLVaoLuoi()
        Try
            ' Drawing is suspended while the data source and saved layout are applied, so the grid
            ' repaints once.
            g.Redraw = False
            g.DataSource = dtFind
            FormatGrid()
            g.Redraw = True
            If dtFind.Rows.Count > 0 Then
                ' The totals row is added to g after binding and is filled from sums over dtFind's
                ' columns. It is added only when there is at least one data row.
                g.Rows.Insert(g.Rows.Count)
                g(g.Rows.Count - 1, "TienHang") = sys_Utility.sys_Utility.Sum_Col(dtFind, "TienHang")
                g(g.Rows.Count - 1, "TienThue") = sys_Utility.sys_Utility.Sum_Col(dtFind, "TienThue")
                g(g.Rows.Count - 1, "TienCK") = sys_Utility.sys_Utility.Sum_Col(dtFind, "TienCK")
                g(g.Rows.Count - 1, "PhiPhucVu") = sys_Utility.sys_Utility.Sum_Col(dtFind, "PhiPhucVu")
                g(g.Rows.Count - 1, "TongTien") = sys_Utility.sys_Utility.Sum_Col(dtFind, "TongTien")


                Dim st As C1.Win.C1FlexGrid.CellStyle = g.Styles.Add("st")
                st.BackColor = Color.Moccasin
                st.ForeColor = Color.Red
                st.Font = New Font("Arial", 10, FontStyle.Bold)
                ' Styles only the scrollable columns, starting at Cols.Fixed, so the fixed header
                ' columns keep their look.
                For i As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, i, st)

                Next
                g.StartEditing(1, 1)
            End If
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "RalneTix")
            Exit Sub
        End Try
    End Sub
    Private Sub PrintBC()
        Try
            ' This local dtFind shadows the field. The report gets one row whose TuNgay and
            ' DenNgay hold the first and last day of the selected year range.
            Dim dtFind As New DataTable
            Dim dt1 As DataTable
            Dim ds As New DataSet

            'Lay thong tin cua cong ty
            dt1 = GetCompanyInfo()
            dt1.TableName = "dtCompany"

            'Đưa Dữ liệu vào đối tượng
            Dim dtInfo As DataTable = dtDuLieu.Copy
            dtInfo.TableName = "dtInfo"

            ' TuNgay and DenNgay are typed DateTime so that the report can format them with the
            ' FormatDate value passed in the ThamSo table.
            dtFind.Columns.Add("TuNgay", Type.GetType("System.DateTime"))
            dtFind.Columns.Add("DenNgay", Type.GetType("System.DateTime"))
            Dim dr = dtFind.NewRow()
            dr.Item("TuNgay") = New Date(CInt(numNam01.Value), 1, 1)
            dr.Item("DenNgay") = New Date(CInt(numNam02.Value), 12, 31)
            dtFind.Rows.Add(dr)
            dtFind.TableName = "dtFind"


            Dim dtThamSo As New DataTable
            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")
            Dim dr1 = dtThamSo.NewRow()
            dr1.Item("FormatDate") = FormatDate
            dr1.Item("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(dr1)
            dtThamSo.TableName = "ThamSo"

            ' The report reads the tables by these names: dtCompany, dtInfo, dtFind and ThamSo.
            ' Renaming any of them breaks the binding of the report opened with Me.Name.
            ds.Tables.Add(dt1)
            ds.Tables.Add(dtInfo)
            ds.Tables.Add(dtFind)
            ds.Tables.Add(dtThamSo)

            Dim newRe As New POSReport.frmReport(ds, Me.Name, o, lg)
            newRe.Show()
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Exit Sub
        End Try
    End Sub
#End Region
End Class
