' Collects a date range and a bank payment method, then hands them to the owner through
' aaEventFinding, which FormClosing raises on every close. The find value sent with the event
' tells the owner how the form ended: 0 after Nhan, 1 after BoQua or a failed load.
Imports System.Data
Public Class S10F_BELTEVIK_SoQuyTienNH
    Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal HinhThuc As String, ByVal TenHinhThuc As String, ByVal bFind As Integer)
    ''' <summary>
    ''' Result code sent as the event's last argument; the third constructor can preset it.
    ''' </summary>
    Private find As Integer
    Private sec As sg_Sercurity.sg_Sercurity
    Private o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Private strUser As String = ""
    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        ' Confirming needs a selected bank; an empty code keeps the form open.
        If cboHinhThuc.aaValueCode = "" Then
            MsgBox("Bạn chưa chọn ngân hàng.", , "Thong Bao")
            cboHinhThuc.Focus()
            Exit Sub
        End If
        find = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' Only turns 0 into 1, so a nonzero value preset through the constructor survives a
        ' cancel.
        If find = 0 Then find = 1
        Me.Close()
    End Sub

    Private Sub S10F_BELTEVIK_SoQuyTienNH_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        ' The owner reads the chosen values here, whichever way the form closes.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, cboHinhThuc.aaValueCode, cboHinhThuc.aaValueName, find)
        Me.Cursor = Cursors.Default
    End Sub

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

    Private Sub S10F_BELTEVIK_SoQuyTienNH_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoadData()
        Catch ex As Exception
            MsgBox(ex.Message, , "Thong Bao")
            ' A load failure closes the form as a cancel, so the event still fires.
            btnBoQua_Click(Nothing, Nothing)
            Exit Sub
        End Try
    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Esc cancels and Ctrl+N confirms, but only while the matching button is enabled and
        ' visible.
        If e.KeyCode = Windows.Forms.Keys.Escape AndAlso btnBoQua.Enabled And btnBoQua.Visible Then btnBoQua_Click(Nothing, Nothing)
        If e.KeyCode = Windows.Forms.Keys.N And e.Control AndAlso btnNhan.Enabled And btnNhan.Visible Then btnNhan_Click(Nothing, Nothing)
    End Sub
    Private Sub LoadData()
        Try
            ' On 15 March the default range is 1 March to 15 March.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
            'combo ngan hang
            Dim obj As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim tbl As DataTable = obj.GetCodeName_HinhThucTT_NH()
            cboHinhThuc.aaDataSource = tbl
            ' Preselects the first row so a bank code is set unless the table is empty.
            cboHinhThuc.aaSelectIndex = 0
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
