' Shows a grouped cost report for a date range, a department code and a fee code, with export to
' an Excel template and a printed report. Each constructor opens the criteria dialog modally, and
' its aaEventFinding event stores the criteria, runs the stored procedure through GetList and
' fills the grid through DoDLVaoLuoi, all before Load runs. dtDuLieu holds the fetched rows and is
' the source for both the Excel export and the report. fClose carries a cancel or a failure from
' the event into Load, which then closes the form.
Imports sys_Utility
Imports System.Data.SqlClient
Imports C1.Win.C1FlexGrid
Imports sys_ExportExcel
Imports POSReport
Public Class S10F_BC_ChiPhiNhomTheoPB
    Inherits sys_InheritsForm.Template_4


#Region "Khai bao bien"
    ''' <summary>
    ''' Declared WithEvents, so assigning a new dialog instance in btnF6_Click moves the
    ''' aaEventFinding handler to that new instance.
    ''' </summary>
    Private WithEvents aaEventFinding As S10_BaoCao.S10F_BELTEVIK_ChiPhiNhomTheoPB
    Private sec As sg_Sercurity.sg_Sercurity

    ''' <summary>
    ''' Khai báo biến thám số
    ''' </summary>
    ''' <remarks></remarks>
    Dim dTuNgay As Date
    ''' <summary>
    ''' dTuNgay and dDenNgay hold the period set by the criteria event. GetList, the Excel header
    ''' and the report parameters all read them.
    ''' </summary>
    Dim dDenNgay As Date
    Dim strMaPhongBan As String
    Dim strMaPhi As String
    Dim dtFind As DataTable
    ''' <summary>
    ''' Set when the dialog is cancelled or loading fails before the form has a window handle, so
    ''' Load can close the form once it exists.
    ''' </summary>
    Dim fClose As Boolean = False
    ''' <summary>
    ''' Unchanged query result. dtFind is a copy of it that the grid binds to, so grid edits do not
    ''' reach the export or print data.
    ''' </summary>
    Private dtDuLieu As DataTable

#End Region


#Region " Những thao tác khi trên from hoặc các control trên from"

    Private Sub S10F_BC_ChiPhiNhomTheoPB_aaSaveFormatGrids(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        SaveFormatGrid(g, "S10F_BC_ChiPhiNhomTheoPB.g")

    End Sub

#End Region

    Private Sub S10F_BC_ChiPhiNhomTheoPB_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
            ' The event fired while the constructor's modal dialog was open, before this point.
            ' Closing here handles a cancel or a failed load.
            If fClose = True Then
                Me.Close()

            End If

            If dm2 Is Nothing Then
                dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)

            End If

            ' The date and number formats are read once here and reused by both the Excel export
            ' and the report.
            FormatDate = dm2.GetThamSoHeThong("FormatDate")
            FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
            formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")

        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            Me.Close()
        End Try
    End Sub


    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        sec = New sg_Sercurity.sg_Sercurity
        ' The parameterless constructor defaults to language "v" and creates its own connection.
        lg = "v"
        o = New sys_ConData.sys_ConData

        aaEventFinding = New S10F_BELTEVIK_ChiPhiNhomTheoPB(o, sec, lg)
        ' ShowDialog blocks, so the grid is already filled when the constructor returns if the
        ' user confirmed.
        aaEventFinding.ShowDialog()
    End Sub


    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String, ByVal User As String)
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        sec = objSec
        lg = strLang
        o = objData
        strUser = User
        aaEventFinding = New S10F_BELTEVIK_ChiPhiNhomTheoPB(o, sec, lg)
        aaEventFinding.ShowDialog()

    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F6 Then
            ' The shortcut works only when the matching button is both enabled and visible, so
            ' permission settings that hide or disable a button also block its key.
            If btnF6.Enabled And btnF6.Visible Then btnF6_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.F8 Then
            If btnF8.Enabled And btnF8.Visible Then btnF8_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.F9 Then
            If btnF9.Enabled And btnF9.Visible Then btnF9_Click(Nothing, Nothing)
        End If

    End Sub
    Private Sub btnF8_Click(sender As System.Object, e As System.EventArgs) Handles btnF8.Click
        Try
            ' Throws when no data has been loaded yet. The Catch below reports that error.
            dtExcel = dtDuLieu.Copy

            dtCompany = GetCompanyInfo()

            ' An empty result exits before the cursor changes or Excel is started.
            If dtExcel.Rows.Count = 0 Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            strFile = Application.StartupPath & "\BaoCao\Excels\Data\" & Me.Name & ".xls"
            strTemplate = Application.StartupPath & "\BaoCao\Excels\" & Me.Name & ".xls"
            tmp = New sys_ExportExcel.sys_ExportExcel(FormatNumExcel, FormatDate)
            oExcel = New Excel.ApplicationClass
            tmp.CreateTemplate(strFile, strTemplate, oExcel, wBook, wSheets, 1)
            Dim Col As Integer = 0
            Dim Row As Integer = 0

            ' Col is used as the sheet row where data starts. Each record advances it by one row.
            Col = 7


            ' For more than two records, rows are inserted after row 8 so later template rows are
            ' pushed down. For example, 5 records insert 3 rows.
            If dtExcel.Rows.Count > 2 Then
                tmp.InsertRow(oExcel, wBook, wSheets, Col + 1, dtExcel.Rows.Count - 2, 1)
            End If

            For i As Integer = 0 To dtExcel.Rows.Count - 1
                ' Column 0 gets a running number starting at 1, and column 1 onward gets the
                ' record's fields.
                tmp.XuatDuLieu(oExcel, wBook, wSheets, i + 1, Col, 0)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtExcel.Rows(i), Col, 1)
                Col += 1
            Next
            ' The period text goes to row 4, column 0, in dd/MM/yyyy format regardless of
            ' FormatDate.
            tmp.XuatDuLieu(oExcel, wBook, wSheets, "Từ ngày: " & Format(dTuNgay, "dd/MM/yyyy") & " đến ngày: " & Format(dDenNgay, "dd/MM/yyyy"), 4, 0)

            If dtCompany.Rows.Count > 0 Then

                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyName"), 0, 0, , , False, False, , 1)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("CompanyAddress"), 1, 0, , , False, False, , 2)
                tmp.XuatDuLieu(oExcel, wBook, wSheets, dtCompany.Rows(0)("Tel"), 2, 0, , , False, False, , 2)

            End If
            tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            Try
                ' Clears the working copies folder. A failure here is ignored so it does not undo
                ' a finished export.
                tmp.DeleteAllFileExcel(Application.StartupPath & "\BaoCao\Excels\Data\")
            Catch ex As Exception

            End Try
            Me.Cursor = Cursors.Default


        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Releases Excel objects if the export failed part way.
            If tmp IsNot Nothing Then tmp.CreateTemplate_Destroy(oExcel, wBook, wSheets)
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    Private Sub btnF9_Click(sender As System.Object, e As System.EventArgs) Handles btnF9.Click
        PrintBC()

    End Sub
    Private Sub aaEventFinding_aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal MaPhongBan As String, ByVal MaPhi As String, ByVal bFind As Integer) Handles aaEventFinding.aaEventFinding

        ' A value of 1 means the dialog was cancelled. A value of 0 means search. Any other value
        ' changes nothing.
        If bFind = 1 Then
            fClose = True

        End If
        If bFind = 0 Then
            Try
                fClose = False
                dTuNgay = TuNgay
                dDenNgay = DenNgay
                strMaPhongBan = MaPhongBan
                strMaPhi = MaPhi

                dtDuLieu = GetList()
                dtFind = dtDuLieu.Copy
                DoDLVaoLuoi()


            Catch ex As Exception
                ' Before the handle exists, Close cannot act, so the flag defers closing to Load.
                If Me.IsHandleCreated Then Me.Close() Else fClose = True
            End Try
        End If
    End Sub

    Private Sub btnF6_Click(sender As System.Object, e As System.EventArgs) Handles btnF6.Click

        ' Reuses an already open criteria window instead of opening another one.
        If KichHoatTieuChiDangMo(aaEventFinding) Then Exit Sub
        ' The non-modal instance raises the same event later, which reloads the grid in place.
        aaEventFinding = New S10F_BELTEVIK_ChiPhiNhomTheoPB(2, o, sec, lg)
        aaEventFinding.Show()
    End Sub

    Private Function GetList() As DataTable
        Try
            o.Add_NewCommand("S10S_BC_ChiPhiTheoPhongBan")
            ' Dates are converted with DateForSQL and passed as NVarChar strings.
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, DateForSQL(dTuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, DateForSQL(dDenNgay))
            o.Add_MyParametersCommand("@PhongBan", SqlDbType.NVarChar, strMaPhongBan)
            o.Add_MyParametersCommand("@MaPhi", SqlDbType.NVarChar, strMaPhi)
            o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand)

            GetList = dt
        Catch ex As Exception
            MsgBox("Không lấy được dữ liệu." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' The error is rethrown so the criteria event's Catch closes the form.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Dinh dang bang truoc khi do du lieu vao
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FormatGrid()
        Try
            'Do dau grid
            SetFormatGrid(g, "S10F_BC_ChiPhiNhomTheoPB.g", o, lg)
            ' Applies the saved layout, then hides any column narrower than 3 pixels. Column 0 is
            ' skipped.
            For i As Integer = 1 To g.Cols.Count - 1
                If g.Cols(i).Width >= 0 And g.Cols(i).Width < 3 Then
                    g.Cols(i).Visible = False
                End If
            Next
            ''End do dau grid

            DoSubtotals()

            g.AllowMerging = AllowMergingEnum.RestrictCols

            ' RestrictCols merging only merges a cell when the cells to its left are merged too,
            ' so groups stay aligned.
            For i As Integer = g.Cols.Fixed To g.Cols.Count - 1
                g.Cols(i).AllowMerging = True

            Next
            For i As Integer = g.Rows.Fixed To g.Rows.Count - 1
                ' The subtotal row's TenPhi cell shows the TenPhongBan value of the row directly
                ' below it, giving each group a department heading.
                If g.Rows(i).IsNode Then
                    g(i, "TenPhi") = g(i + 1, "TenPhongBan")
                End If
            Next


        Catch ex As Exception
            MsgBox("Không lấy được định dạng lưới." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
        End Try
    End Sub
    Private Sub DoSubtotals()
        With g
            .Redraw = False
            ' The tree outline is drawn in column 3.
            .Tree.Column = 3
            .Tree.Style = TreeStyleFlags.Complete
            ' Earlier subtotals are cleared first so a reload does not stack group rows.
            .Subtotal(AggregateEnum.Clear)
            ' One subtotal level that groups on column 1 and sums column 5. The "{0}" caption puts
            ' the group value on the node row.
            .Subtotal(AggregateEnum.Sum, 1, 1, 5, "{0}")

            .Styles(CellStyleEnum.Subtotal0).BackColor = Color.Moccasin
            .Styles(CellStyleEnum.Subtotal0).ForeColor = Color.Black
            .Styles(CellStyleEnum.Subtotal0).Font = New System.Drawing.Font("Tahoma", 10, FontStyle.Bold)

            .Styles(CellStyleEnum.Subtotal1).BackColor = Color.Moccasin
            .Styles(CellStyleEnum.Subtotal1).ForeColor = Color.Brown
            .Styles(CellStyleEnum.Subtotal1).Font = New System.Drawing.Font("Tahoma", 10, FontStyle.Bold)

            .Redraw = True
        End With
    End Sub
    Private Sub DoDLVaoLuoi()
        'Đọc dữ liệu vào lưới
        Try

            g.Redraw = False
            ' Binding resets the rows, so FormatGrid must run after this to rebuild the subtotals.
            g.DataSource = dtFind
            FormatGrid()

            g.Redraw = True
            If dtFind.Rows.Count > 0 Then
                ' A grand total row is appended after the subtotal rows and is summed from the
                ' data table, so subtotal rows are not counted twice.
                g.Rows.Insert(g.Rows.Count)
                g(g.Rows.Count - 1, "ThanhTien") = Sum_Col(dtFind, "ThanhTien")
                ' The label is Vietnamese when lg is "v" in any letter case, and English for any
                ' other language.
                If lg.ToLower = "V".ToLower Then
                    g(g.Rows.Count - 1, "MaPhi") = "TỔNG CỘNG:"
                Else
                    g(g.Rows.Count - 1, "MaPhi") = "TOTAL:"
                End If

                Dim st As C1.Win.C1FlexGrid.CellStyle
                ' A style named "st" gives the total row its own colour across every scrollable
                ' column.
                st = g.Styles.Add("st")
                st.BackColor = Color.Moccasin
                st.ForeColor = Color.Red

                st.Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)

                For i As Integer = g.Cols.Fixed To g.Cols.Count - 1
                    g.SetCellStyle(g.Rows.Count - 1, i, st)

                Next
                ' Starts editing at cell (1,1) to put focus in the grid.
                g.StartEditing(1, 1, ControlChars.NullChar)
            End If


        Catch ex As Exception
            g.Redraw = True
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub PrintBC()
        Try
            Dim dtThamSo As DataTable
            Dim drTS As DataRow
            Dim dsData As New DataSet
            Dim dtCompany As DataTable
            dtCompany = GetCompanyInfo()
            dtCompany.TableName = "dtCompany"
            ' The report receives an unfiltered copy of the query result as table "dtInfo".
            Dim dt As DataTable = dtDuLieu.Copy

            dt.TableName = "dtInfo"

            ' This local table shadows the dtFind field. It holds one row with the period bounds
            ' for the report.
            Dim dtFind As New DataTable

            dtFind.Columns.Add("TuNgay", Type.GetType("System.DateTime"))

            dtFind.Columns.Add("DenNgay", Type.GetType("System.DateTime"))

            Dim drF As DataRow = dtFind.NewRow
            drF("TuNgay") = dTuNgay
            drF("DenNgay") = dDenNgay

            dtFind.Rows.Add(drF)
            dtFind.TableName = "dtFind"

            ' The format parameters go in as a one-row "ThamSo" table. The table names here are
            ' the names the report looks up.
            dtThamSo = New DataTable
            dtThamSo.Columns.Add("FormatDate")
            dtThamSo.Columns.Add("FormatNumReport")
            drTS = dtThamSo.NewRow
            drTS("FormatDate") = FormatDate
            drTS("FormatNumReport") = formatNumReport
            dtThamSo.Rows.Add(drTS)
            dtThamSo.TableName = "ThamSo"

            dsData.Tables.Add(dtCompany)
            dsData.Tables.Add(dt)
            dsData.Tables.Add(dtFind)
            dsData.Tables.Add(dtThamSo)

            ' The report name matches the form name, as the Excel template path does.
            Dim aa As New frmReport(dsData, "S10F_BC_ChiPhiNhomTheoPB", o, lg)

            aa.Show()
        Catch ex As Exception
            MessageBox.Show("Lỗi: " & vbCrLf & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
