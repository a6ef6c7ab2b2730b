' Serves as a criteria dialog for a detailed payables report. On load it sets the date range from
' the first day of the current month to now and fills the supplier combo from the category lookup.
' It then applies control settings and permissions through the security object. Every close,
' whether by button, key or the window frame, passes through FormClosing, which raises
' aaEventFinding with the dates, the supplier code and the find flag. The listener reads that flag
' to tell an accepted search (0) from a cancelled one.
Imports S00_DanhMuc
Public Class S10F_BELTEVIK_CongNoPhaiTraChiTiet
    ''' <summary>
    ''' Raised once per close from FormClosing. It carries the on-screen values even when the user
    ''' cancelled.
    ''' </summary>
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal bFind As Integer)

    ''' <summary>
    ''' Result flag sent with the event. The Nhan button sets it to 0, and the cancel path turns 0
    ''' into 1. A nonzero seed from the third constructor survives a cancel unchanged.
    ''' </summary>
    Private find As Integer
    Private sec As sg_Sercurity.sg_Sercurity
    Private o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Private strUser As String = ""

    ''' <summary>
    ''' Without arguments the form builds its own security and connection objects and uses language
    ''' "v".
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        find = 0
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData()
    End Sub

    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        find = 0
        sec = objSec
        lg = strLang
        o = objData
    End Sub

    ''' <summary>
    ''' ifind seeds the result flag. A nonzero seed is reported as-is unless the user accepts with
    ''' Nhan.
    ''' </summary>
    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub

    Private Sub S10F_BELTEVIK_CongNoPhaiTraChiTiet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            ' Any failure while loading the lists or applying permissions closes the dialog after
            ' its message.
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' Closing through the cancel handler still raises aaEventFinding, with the flag set to
            ' 1 if it was 0.
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' Each shortcut fires only when its button is enabled and visible, so a hidden or
            ' disabled button also blocks its key.
            If btnBoQua.Enabled And btnBoQua.Visible Then btnBoQua_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.N And e.Control Then
            If btnNhan.Enabled And btnNhan.Visible Then btnNhan_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub LoadData()
        Try
            '- Gán điều kiện tìm kiếm mặc định
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
            Dim dm As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim dtMaKH As DataTable = dm.GetCodeName_NhaCungCap()
            Me.cboMaKH.aaDataSource = dtMaKH
            Me.cboMaKH.aaSelectIndex = 0
        Catch ex As Exception
            Throw ex

        End Try
    End Sub

#Region "Mouse and key Event"
    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        ' An empty supplier code keeps the dialog open and leaves the flag unchanged.
        If Me.cboMaKH.aaValueCode = "" Then
            MsgBox("Bạn chưa chọn nhà cung cấp", MsgBoxStyle.OkOnly, "Thong Bao")
            Me.cboMaKH.Focus()
            Return
        End If
        find = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' Only 0 becomes 1, so a caller's nonzero seed is preserved.
        If find = 0 Then find = 1
        Me.Close()
    End Sub

    Private Sub S10F_BELTEVIK_CongNoPhaiTraChiTiet_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Cursor = Cursors.WaitCursor
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, Me.cboMaKH.aaValueCode, find)
        Cursor = Cursors.Default
    End Sub
#End Region
End Class
