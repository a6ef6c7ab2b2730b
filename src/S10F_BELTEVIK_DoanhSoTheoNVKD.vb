''' <summary>
''' A filter dialog collects a date range and an employee code, then hands them to its owner through
''' aaEventFinding, which is raised whenever the form closes. The find flag carries the outcome:
''' btnNhan or Ctrl+N sets it to 0, while btnBoQua, Esc or a load failure set it to 1 only when it
''' was still 0. Load fills the default values first, then applies the sec language and permission
''' settings.
''' </summary>
Public Class S10F_BELTEVIK_DoanhSoTheoNVKD
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal NhanVien As String, ByVal bFind As Integer)
    ''' <summary>
    ''' Sent as bFind; the third constructor can preset it to any value.
    ''' </summary>
    Dim find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Dim strUser As String = ""
#Region "Khoi tao"
    Public Sub New()
        InitializeComponent()
        find = 0
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData()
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
#End Region

    Private Sub btnNhan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' A nonzero value from the constructor is kept.
        If find = 0 Then
            find = 1
        End If
        Me.Close()
    End Sub

    Private Sub S10F_BELTEVIK_DoanhSoTheoNVKD_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Cursor = Cursors.WaitCursor
        ' This runs on every close path, including the title-bar button, so find then keeps
        ' whatever value it last held.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, cboMaNV.aaValueCode, find)
        Cursor = Cursors.Default

    End Sub

    Private Sub S10F_BELTEVIK_DoanhSoTheoNVKD_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' A load error closes the dialog as cancelled, which still raises the event.
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub

    Private Sub LoadData()
        Try
            ' The range defaults to the first of the current month through now, e.g. on the 17th
            ' it spans days 1 to 17.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
            Dim oDanhMuc As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim dt As DataTable
            dt = oDanhMuc.GetCodeName_NhanVien()
            Dim dr As DataRow
            dr = dt.NewRow
            ' A blank Code and Name row is put first and selected below as the default entry.
            dr.Item("Code") = "" : dr.Item("Name") = ""
            dt.Rows.InsertAt(dr, 0)

            cboMaNV.aaDataSource = dt
            cboMaNV.aaSelectIndex = 0
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        'Esc
        If e.KeyCode = Keys.Escape AndAlso btnBoQua.Enabled And btnBoQua.Visible Then
            btnBoQua_Click(Nothing, Nothing)
        End If
        'Ctrl+N
        If e.KeyCode = Keys.N And e.Control AndAlso btnNhan.Enabled And btnNhan.Visible Then
            btnNhan_Click(Nothing, Nothing)
        End If
    End Sub

End Class
