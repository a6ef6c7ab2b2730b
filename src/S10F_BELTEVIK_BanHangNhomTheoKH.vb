' Collects a date range and four lookup codes, then hands them to the caller through
' aaEventFinding, which is raised each time the form closes. The find flag travels with the event:
' confirming sets it to 0 and cancelling turns 0 into 1. A constructor must supply the data and
' security objects before Load runs, because LoadData and the permission calls depend on them.
Imports System.Windows.Forms
Imports sys_InheritsForm.Template_4
Imports S00_DanhMuc
Public Class S10F_BELTEVIK_BanHangNhomTheoKH
    ''' <summary>
    ''' Starts at 0 or at the value passed to the third constructor. Cancel only changes 0 to 1, so
    ''' a starting value such as 2 survives a cancel.
    ''' </summary>
    Private find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Dim strUser As String = ""

    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal MaKho As String, ByVal MaHang As String, ByVal NhomKH As String, ByVal bFind As Integer)
    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        If find = 0 Then
            find = 1
        End If
        Me.Close()
    End Sub

    Private Sub S10F_BELTEVIK_BanHangNhomTheoKH_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        ' Runs on every close path: the buttons, Escape, Ctrl+N or the window's close box. In the
        ' last case find keeps whatever value it already had.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, cboMaKH.aaValueCode, cboMaKho.aaValueCode, cboMaHang.aaValueCode, cboNhomKH.aaValueCode, find)
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Creates its own security and data objects instead of sharing the caller's.
    ''' </summary>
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

    Private Sub S10F_BELTEVIK_BanHangNhomTheoKH_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' A failure while loading closes the form through the cancel path, so the listener
            ' still receives the event, normally with find set to 1.
            btnBoQua_Click(Nothing, Nothing)
        End Try

    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Each shortcut fires only while its button is both enabled and visible, so permission
        ' settings that hide or disable a button also block its key.
        If e.KeyCode = Keys.Escape And btnBoQua.Enabled = True And btnBoQua.Visible = True Then
            btnBoQua_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.N And e.Control = True And btnNhan.Enabled = True And btnNhan.Visible = True Then
            btnNhan_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub LoadData()
        Try
            ' The default range runs from the first of the current month to now: run on the 17th,
            ' it covers the 1st through the 17th.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
            Dim objDM As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            'Khach hang
            Dim dtResult As DataTable = objDM.GetCodeName_KhachHang()
            ' A blank Code/Name row is inserted at index 0 and selected, so each combo starts with
            ' an empty code. That empty code is what the event carries when the user picks
            ' nothing.
            Dim drNewRow As DataRow = dtResult.NewRow()
            drNewRow("Code") = ""
            drNewRow("Name") = ""
            dtResult.Rows.InsertAt(drNewRow, 0)
            cboMaKH.aaDataSource = dtResult
            cboMaKH.aaSelectIndex = 0
            'Kho hang
            Dim dtResultKH As DataTable = objDM.GetCodeName_KhoHang()
            Dim drNewRowKH As DataRow = dtResultKH.NewRow()
            drNewRowKH("Code") = ""
            drNewRowKH("Name") = ""
            dtResultKH.Rows.InsertAt(drNewRowKH, 0)
            cboMaKho.aaDataSource = dtResultKH
            cboMaKho.aaSelectIndex = 0
            'Hang hoa
            Dim dtResultHH As DataTable = objDM.GetCodeName_HangHoa()
            Dim drNewRowHH As DataRow = dtResultHH.NewRow()
            drNewRowHH("Code") = ""
            drNewRowHH("Name") = ""
            dtResultHH.Rows.InsertAt(drNewRowHH, 0)
            cboMaHang.aaDataSource = dtResultHH
            cboMaHang.aaSelectIndex = 0
            'Nhom KH
            Dim dtResultNhomKH As DataTable = objDM.GetCodeName_NhomKH()
            Dim drNewRowNhomKH As DataRow = dtResultNhomKH.NewRow()
            drNewRowNhomKH("Code") = ""
            drNewRowNhomKH("Name") = ""
            dtResultNhomKH.Rows.InsertAt(drNewRowNhomKH, 0)
            cboNhomKH.aaDataSource = dtResultNhomKH
            cboNhomKH.aaSelectIndex = 0
        Catch ex As Exception
            ' Rethrown to the Load handler, which shows the message and cancels.
            Throw ex
        End Try
    End Sub
End Class
