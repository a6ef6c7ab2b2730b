Imports System.Windows.Forms
Imports System
Imports System.Data
Imports sys_Utility.Utility
Imports sys_ConData
Imports S00_DanhMuc

''' <summary>
''' Class Sự Kiện Tìm Kiếm
''' </summary>
''' <remarks></remarks>
Public Class S10F_BELTEVIK_BKChungTuTheoMaPhi
    'Khai bao bien
    Private find As Integer
    Private sec As sg_Sercurity.sg_Sercurity
    Private o As sys_ConData.sys_ConData
    Public lg As String = "v"

    Dim strUser As String = ""

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        find = 0
        sec = New sg_Sercurity.sg_Sercurity()
        lg = "v"
        o = New sys_ConData.sys_ConData()
    End Sub
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        find = 0
        sec = objSec
        lg = strLang
        o = objData
    End Sub
    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub

#Region " Thuộc Tính "
    Public Event aaEventFinding(ByVal TuNgay As DateTime, ByVal DenNgay As DateTime, ByVal MaPhi As String, ByVal bFind As Integer)
#End Region
#Region " Thủ Tục "

    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        ' Confirm always sends 0, whatever the constructor set.
        find = 0
        Me.Close()
    End Sub
    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' A nonzero value passed to the constructor is kept; otherwise cancel becomes 1.
        If find = 0 Then find = 1
        Me.Close()
    End Sub
    Private Sub Sự_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Handlers run synchronously inside RaiseEvent, so the wait cursor covers their work.
        Me.Cursor = Cursors.WaitCursor
        ' Raised on every close, including Escape, the Close button and a failed Load; handlers
        ' must check bFind, where 0 means confirmed and any other value means cancelled.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, CStr(cboMaPhi.aaValueCode), find)
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Load Form => Call All Function
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Sự_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Call LoadData()
            Call sec.aaSet_Control(Me, lg)
            Call sec.aaSetPermission(Me)
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Xử lý khi bấm Button ESC => Đóng Form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape And btnBoQua.Enabled And btnBoQua.Visible Then btnBoQua_Click(Nothing, Nothing)
        If e.KeyCode = Keys.N And e.Control() And btnNhan.Enabled And btnNhan.Visible Then btnNhan_Click(Nothing, Nothing)
    End Sub

    Private Sub LoadData()
        Try
            ' Defaults to the current month so far, e.g. on day 15 from day 1 to now.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now()
            Dim ctr As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim tb As DataTable = ctr.GetCodeName_ChiPhi()
            ' A blank row at index 0 lets the user pick no expense code, which is sent as "". The
            ' table must have Code and Name columns.
            Dim r As DataRow = tb.NewRow
            r("Code") = ""
            r("Name") = ""
            tb.Rows.InsertAt(r, 0)
            cboMaPhi.aaDataSource = tb
            cboMaPhi.aaSelectIndex = 0
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub


#End Region

End Class
