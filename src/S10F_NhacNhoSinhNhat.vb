' Lists the rows returned by the stored procedure S10S_SinhNhatTrongThang for a date range in grid
' g. The constructor keeps the connection, language and requested range. On Load, setupform fills
' the two date pickers, LoadData queries and binds the grid, and then security and system format
' parameters are applied. A start date of 1900-01-01 means "use all of next month".
' aaKiemTraDanhSachSinhNhat runs the same query without showing the form, so a caller can check
' for rows first.
Imports sys_ConData
Imports sg_Controls
Public Class S10F_NhacNhoSinhNhat
    Inherits sys_InheritsForm.Template_4

    Private dtItem As DataTable
    Private sec As sg_Sercurity.sg_Sercurity
    Private dTuNgay As Date
    Private dDenNgay As Date
    Public Sub New(ByVal o_ As sys_ConData.sys_ConData, ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal lg_ As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        o = o_
        lg = lg_
        ' sec is built from o and lg, so both must be assigned before this line.
        sec = New sg_Sercurity.sg_Sercurity(o, strUser, lg)
        dTuNgay = TuNgay
        dDenNgay = DenNgay
    End Sub
    Private Sub setupform()
        ' Example: in month 4 the pickers get the 1st to the 30th of month 5; in month 12 the
        ' month rolls to 1 and the year goes up by one.
        If Format(dTuNgay, "yyyyMMdd") = "19000101" Then
            Dim iMonth As Integer = Date.Now.Month
            Dim iyear As Integer = Date.Now.Year()
            If iMonth < 12 Then : iMonth += 1
            ElseIf iMonth = 12 Then
                iMonth = 1
                iyear += 1
            End If
            dtpTuNgay.aaValue = New Date(iyear, iMonth, 1)
            dtpDenNgay.aaValue = New Date(iyear, iMonth, Date.DaysInMonth(iyear, iMonth))
        Else
            dtpTuNgay.aaValue = dTuNgay
            dtpDenNgay.aaValue = dDenNgay
        End If

    End Sub
    Private Sub LoadData()
        Try
            dtItem = GetData(dtpTuNgay.aaValue, dtpDenNgay.aaValue)
            g.Redraw = False
            g.DataSource = dtItem
            ' Redraw is only turned back on when binding succeeds; on an exception it stays off
            ' and the error goes to the caller.
            formatgrid() : g.Redraw = True
        Catch ex As Exception : Throw ex
        End Try
    End Sub
    Private Sub formatgrid()
        Try
            g.AllowEditing = False
            ' Loads a saved layout stored under the key "S10F_NhacNhoSinhNhat.g"; any failure is
            ' ignored, so the grid keeps its default layout.
            Try : sys_Utility.sys_Utility.SetFormatGrid(CType(g, C1.Win.C1FlexGrid.C1FlexGrid), "S10F_NhacNhoSinhNhat.g", o, lg) : Catch ex As Exception : End Try
            ' Hides every non-fixed column whose width is between 0 and 5, so a saved layout hides
            ' a column by storing it that narrow.
            For i As Integer = g.Cols.Fixed To g.Cols.Count - 1 : If g.Cols(i).Width <= 5 And g.Cols(i).Width >= 0 Then : g.Cols(i).Visible = False : End If : Next
        Catch ex As Exception : Throw ex
        End Try
    End Sub
    Private Sub S10F_NhacNhoSinhNhat_aaSaveFormatGrids(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.aaSaveFormatGrids
        ' Saves under the same key that formatgrid reads.
        sys_Utility.sys_Utility.SaveFormatGrid(CType(g, C1.Win.C1FlexGrid.C1FlexGrid), "S10F_NhacNhoSinhNhat.g", o)
    End Sub
    Private Sub S10F_NhacNhoSinhNhat_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' The shortcut only acts when the button could be clicked itself.
        If e.KeyCode = Windows.Forms.Keys.F6 Then If btnF6.Enabled And btnF6.Visible Then btnF6_Click(Nothing, Nothing)
    End Sub
    Private Sub S10F_NhacNhoSinhNhat_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setupform()
        LoadData()
        sec.aaSet_Control(Me, lg)
        If dm2 Is Nothing Then dm2 = New S00_DanhMuc.S00C_DanhMuc(o, lg)
        FormatDate = dm2.GetThamSoHeThong("FormatDate")
        FormatNumExcel = dm2.GetThamSoHeThong("FormatNumExcel")
        formatNumReport = dm2.GetThamSoHeThong("FormatNumReport")
    End Sub


    Private Function GetData(ByVal TuNgay As Date, ByVal DenNgay As Date) As DataTable
        Try
            o.Add_NewCommand("S10S_SinhNhatTrongThang", sys_ConData.sys_ConData.cmdType.StoredProcedure)
            ' Both dates are sent as text produced by DateForSQL, not as date parameters.
            o.Add_MyParametersCommand("@TuNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(TuNgay))
            o.Add_MyParametersCommand("@DenNgay", SqlDbType.NVarChar, sys_Utility.sys_Utility.DateForSQL(DenNgay))
            Dim dt As DataTable = o.ExecCommand_ReturnTable(o.Get_NewCommand) : Return dt
        Catch ex As Exception : Throw ex
        End Try
    End Function
    Public Function aaKiemTraDanhSachSinhNhat() As Boolean
        Try
            Dim ngayd, ngaytr As Date, thangd, namd As Integer
            ' Repeats setupform's range rule, so both give the same rows for the same inputs.
            If Format(dTuNgay, "yyyyMMdd") = "19000101" Then
                thangd = Date.Now.Month
                namd = Date.Now.Year()
                If thangd < 12 Then : thangd += 1
                ElseIf thangd = 12 Then
                    thangd = 1
                    namd += 1
                End If
                ngaytr = New Date(namd, thangd, 1)
                ngayd = New Date(namd, thangd, Date.DaysInMonth(namd, thangd))
            Else
                ngaytr = dTuNgay
                ngayd = dDenNgay
            End If
            Dim dt As DataTable = GetData(ngaytr, ngayd)
            ' Any row at all counts as a positive result.
            If dt.Rows.Count = 0 Then Return False
            Return True
        Catch ex As Exception : Throw ex
        End Try
    End Function
    Private Sub btnF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF6.Click
        Try : LoadData()
        Catch ex As Exception : MessageBox.Show("Lỗi:" & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class
