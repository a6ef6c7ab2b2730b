' A modal filter dialog that collects a date range, a supplier code, an order number and a goods
' code, then hands them to its caller through aaEventFinding when it closes. The load handler
' fills the dates and two combo lists, then applies language and permission settings from the
' security object. The two buttons only set the find flag and close the form; the FormClosing
' handler reads the controls and raises the event with that flag.
Option Explicit On

Public Class S10F_BELTEVIK_TinhHinhTH_DonHangMua

    ''' <summary>
    ''' Sent to the caller as bFind: btnNhan sets 0, btnBoQua turns 0 into 1, and any other value
    ''' set by the third constructor stays unchanged.
    ''' </summary>
    Private find As Integer
    Private sec As sg_Sercurity.sg_Sercurity
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal SoPhieu As String, ByVal MaHang As String, ByVal bFind As Integer)

    Private o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Private strUser As String = ""

    ''' <summary>
    ''' Creates its own security and data objects, while the other constructors take shared ones
    ''' from the caller.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        Me.find = 0
        Me.sec = New sg_Sercurity.sg_Sercurity
        Me.lg = "v"
        o = New sys_ConData.sys_ConData
    End Sub
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        Me.InitializeComponent()
        Me.find = 0
        Me.sec = objSec
        Me.lg = strLang
        o = objData
    End Sub

    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        Me.InitializeComponent()
        Me.find = ifind
        Me.sec = objSec
        Me.lg = strLang
        o = objData
    End Sub

    Private Sub S10F_BELTEVIK_TinhHinhTH_DonHangMua_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.LoadData()
            ' LoadData runs first, so the combos are already filled when the language and
            ' permission settings are applied.
            sec.aaSet_Control(Me, Me.lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            ' Any failure while loading closes the dialog after its message, reported as cancelled.
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub

#Region "Các phím tắt;Thoát/ Không nhận"
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' Shortcuts act only when the button is enabled and visible, so permission settings
            ' also govern the keys.
            If Me.btnBoQua.Enabled And Me.btnBoQua.Visible Then btnBoQua_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.N And e.Control = True Then
            If Me.btnNhan.Enabled And Me.btnNhan.Visible Then btnNhan_Click(Nothing, Nothing)
        End If
    End Sub
#End Region

#Region "Phát sinh sự kiện click của các button"
    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        Me.find = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' With find 0 this sends 1; with find 5 from the third constructor, 5 is sent.
        If Me.find = 0 Then Me.find = 1
        Me.Close()
    End Sub
#End Region

#Region "Chuẩn bị dữ liệu trước khi đóng Form"
    Private Sub S10F_BELTEVIK_TinhHinhTH_DonHangMua_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Cursor = Cursors.WaitCursor
        ' Fires on every close, so closing by the window box sends the find value unchanged.
        RaiseEvent aaEventFinding(Me.dtpTuNgay.aaValue, Me.dtpDenNgay.aaValue, CStr(Me.cboMaKH.aaValueCode), Me.txtMaDDH.aaText, CStr(Me.cboHangHoa.aaValueCode), Me.find)
        Me.Cursor = Cursors.Default
    End Sub
#End Region

#Region "Đổ dữ liệu lên Form"
    Private Sub LoadData()
        Try
            ' On the 17th of a month, the range runs from the 1st of that month to now.
            Me.dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            Me.dtpDenNgay.aaValue = Now()

            Dim objDanhMuc As S00_DanhMuc.S00C_DanhMuc = New S00_DanhMuc.S00C_DanhMuc(o, Me.lg)

            Dim dtbData As DataTable = objDanhMuc.GetCodeName_NhaCungCap
            ' A blank row at index 0 is selected by default, so choosing it sends an empty code.
            Dim drNew As DataRow = dtbData.NewRow()
            drNew("Code") = ""
            drNew("Name") = ""
            dtbData.Rows.InsertAt(drNew, 0)
            Me.cboMaKH.aaDataSource = dtbData
            Me.cboMaKH.aaSelectIndex = 0

            dtbData = objDanhMuc.GetCodeName_HangHoa
            drNew = dtbData.NewRow()
            drNew("Code") = ""
            drNew("Name") = ""
            dtbData.Rows.InsertAt(drNew, 0)
            Me.cboHangHoa.aaDataSource = dtbData
            Me.cboHangHoa.aaSelectIndex = 0

        Catch ex As Exception
            ' The Load handler catches this, shows the message and closes the dialog.
            Throw ex
        End Try
    End Sub
#End Region

End Class
