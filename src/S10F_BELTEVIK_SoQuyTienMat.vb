''' <summary>
''' Shows a filter dialog for a date range and a payment method, and hands them to the caller
''' through aaEventFinding when the form closes. The find flag carries the outcome: 0 after a
''' confirmed choice, 1 after a cancel unless a nonzero value was already set by the constructor.
''' Load fills in default values, then applies the language and permission settings. Any load
''' failure shows the message and closes the form through the cancel path.
''' </summary>
Public Class S10F_BELTEVIK_SoQuyTienMat
    Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal HinhThuc As String, ByVal TenHinhThuc As String, ByVal bFind As Integer)
    ''' <summary>
    ''' Result code sent as bFind: 0 means accepted, nonzero means cancelled.
    ''' </summary>
    Dim find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Private strUser As String = ""


    Private Sub btnNhan_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles btnNhan.Click
        ' Confirming needs a payment method; with an empty code the form stays open and find is
        ' unchanged.
        If cboHinhThuc.aaValueCode = "" Then
            MsgBox("Chưa chọn hình thức thanh toán.", MsgBoxStyle.OkOnly, "Thong Bao")
            Exit Sub
        End If
        find = 0
        Me.Close()
    End Sub
    Private Sub btnBoQua_Click(ByVal sender As System.Object, _
       ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' Only replaces 0, so a nonzero value passed to the third constructor survives a cancel.
        If find = 0 Then find = 1
        Me.Close()
    End Sub


    Private Sub S10F_BELTEVIK_SoQuyTienMat_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        ' Runs on every close, including the window's close box, so find is whatever the last
        ' button set, or the constructor value if no button ran.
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

    Private Sub S10F_BELTEVIK_SoQuyTienMat_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' A failed load ends as a cancel, so find becomes 1 unless it was already nonzero.
            btnBoQua_Click(Nothing, Nothing)
        End Try

    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape AndAlso (btnBoQua.Enabled And btnBoQua.Visible) Then btnBoQua_Click(Nothing, Nothing)
        ' Ctrl+N confirms. Both shortcuts act only while their button is enabled and visible, so
        ' settings that hide or disable a button also block its key.
        If (e.KeyCode = Keys.N And e.Control) AndAlso (btnNhan.Enabled And btnNhan.Visible) Then btnNhan_Click(Nothing, Nothing)

    End Sub

    Private Sub LoadData()
        Try
            ' The default range runs from day 1 of the current month up to the current moment.
            dtpTuNgay.aaValue = New DateTime(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
            Dim HinhThuc As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim dt As DataTable
            dt = HinhThuc.GetCodeName_HinhThucTT_TM
            cboHinhThuc.aaDataSource = dt
            cboHinhThuc.aaValueCode = "TM"
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

End Class
