' Filter dialog that collects a date range, a supplier code and a group code, and hands them to
' its caller through the aaEventFinding event when the form closes. On load it fills both combo
' boxes with a blank first row and sets the dates to run from the first of the current month to
' now. The event is raised on every close, together with the find flag: 0 after the confirm
' button, 1 after cancel. Callers should subscribe before showing the form.
Imports sys_Utility
Imports sg_Sercurity
Public Class S10F_BELTEVIK_CongNoPhaiTraTheoNhomNCC

#Region "Khai bao bien"
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal NhomKH As String, ByVal bFind As Integer)
    ''' <summary>
    ''' Flag passed with the event. A constructor can preset it, and that value is kept when the
    ''' form is closed with the window's own close box.
    ''' </summary>
    Private find As Integer
    Private sec As sg_Sercurity.sg_Sercurity
    Private o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Private strUser As String = ""
#End Region

    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' Only a 0 becomes 1, so a nonzero value preset by a constructor is passed on unchanged.
        If find = 0 Then
            find = 1
        End If
        Me.Close()
    End Sub

    Private Sub S10F_BELTEVIK_CongNoPhaiTraTheoNhomNCC_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        ' This also runs after a failed load and after the close box, so subscribers must check
        ' the flag before using the values.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, CStr(cboMaKH.aaValueCode), CStr(cboNhomKH.aaValueCode), find)
        Me.Cursor = Cursors.Default
    End Sub

#Region "Khoi tao va su kien Form"

    Public Sub New()
        InitializeComponent()
        find = 0
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
    End Sub

    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        InitializeComponent()
        find = 0
        sec = objSec
        lg = strLang
        o = objData
    End Sub

    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        InitializeComponent()
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub

    Private Sub S10F_BELTEVIK_CongNoPhaiTraTheoNhomNCC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Call LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' Any failure while loading or applying security shows its message and closes the form
            ' as cancelled.
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape AndAlso (btnBoQua.Enabled And btnBoQua.Visible) Then
            btnBoQua_Click(Nothing, Nothing)
        End If
        If (e.KeyCode = Keys.N And e.Control) AndAlso (btnNhan.Enabled And btnNhan.Visible) Then
            btnNhan_Click(Nothing, Nothing)
        End If
    End Sub
#End Region

#Region "Cac ham"
    Private Sub LoadData()
        Try
            ' For example, on any day of a month the range starts at day 1 of that month.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
            Dim objDanhMuc As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim dtNhaCungCap As DataTable = objDanhMuc.GetCodeName_NhaCungCap
            Dim dr As DataRow = dtNhaCungCap.NewRow()
            ' The blank row at index 0 is selected below, so by default no supplier is chosen.
            dr("Code") = ""
            dr("Name") = ""
            dtNhaCungCap.Rows.InsertAt(dr, 0)
            cboMaKH.aaDataSource = dtNhaCungCap
            cboMaKH.aaSelectIndex = 0
            Dim dt As DataTable = objDanhMuc.GetCodeName_NhomKH
            Dim dr1 As DataRow = dt.NewRow()
            dr1("Code") = ""
            dr1("Name") = ""
            dt.Rows.InsertAt(dr1, 0)
            cboNhomKH.aaDataSource = dt
            cboNhomKH.aaSelectIndex = 0
        Catch ex As Exception
            ' Rethrown to the Load handler, which reports the error and cancels.
            Throw ex
        End Try
    End Sub
#End Region

End Class
