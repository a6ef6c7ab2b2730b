''' <summary>
''' A date-range dialog: loading sets From to the first of the current month and To to now, then
''' applies language and permissions. Every close raises aaEventFinding with both dates and the find
''' flag. Confirm sends 0. Cancel turns a 0 into 1 but keeps any other value passed to the
''' constructor.
''' </summary>
Public Class S10F_BELTEVIK_KetQuaKinhDoanh
#Region "Khai báo"
    Public Event aaEventFinding(ByVal TuNgay As DateTime, ByVal DenNgay As DateTime, ByVal bFind As Integer)
    Private find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"
#End Region

#Region "Hàm tạo"
    Dim strUser As String = ""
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
    ''' <summary>
    ''' ifind seeds the flag that cancel preserves when it is nonzero.
    ''' </summary>
    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        InitializeComponent()
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub
#End Region

#Region "Sự kiện"
    Private Sub S10F_BELTEVIK_KetQuaKinhDoanh_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' Closing from the title bar also raises the event, with find still at its constructor
        ' value.
        RaiseEvent aaEventFinding(Me.dtpTuNgay.aaValue, Me.dtpDenNgay.aaValue, find)
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub S10F_BELTEVIK_KetQuaKinhDoanh_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, Me.lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' A load failure closes through the cancel path, so the caller still gets the event,
            ' with find at 1 if it was 0.
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape And Me.btnBoQua.Enabled And Me.btnBoQua.Visible Then btnBoQua_Click(Nothing, Nothing)
        If e.KeyCode = Keys.N And e.Control And Me.btnNhan.Enabled And Me.btnNhan.Visible Then btnNhan_Click(Nothing, Nothing)
    End Sub

#End Region

#Region "Thủ tục"

    Private Sub btnNhan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub
    Private Sub btnBoQua_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' Only 0 changes here, so a caller-supplied nonzero code passes through unchanged.
        If find = 0 Then find = 1
        Me.Close()
    End Sub
    Private Sub LoadData()
        Try
            ' From is midnight on the 1st of the current month, while To keeps the current time of
            ' day.
            Me.dtpTuNgay.aaValue = New Date(Microsoft.VisualBasic.Now.Year, Microsoft.VisualBasic.Now.Month, 1)
            Me.dtpDenNgay.aaValue = Now
            Dim c As New S00_DanhMuc.S00C_DanhMuc(o, lg)
        Catch ex As Exception
            ' Rethrows to the Load handler, which reports the error and cancels.
            Throw ex
        End Try
    End Sub

#End Region

End Class
