' Lets the user pick a date range, defaulting to the first of the current month through now, and
' hands the choice back by raising aaEventFinding when the form closes. The find field carries the
' outcome: btnNhan sets it to 0 (confirm), and btnBoQua sets it to 1 only if it was 0. FormClosing
' then sends both dates and find to subscribers. Load fills the dates first, then applies language
' and permissions through the security object.
Imports sys_ConData
Imports sg_Sercurity.sg_Sercurity
Imports System.Math
Imports sys_Utility.sys_Utility
Public Class S10F_BELTEVIK_BCDoanhThuNgay
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal bFind As Integer)
    ''' <summary>
    ''' 0 means confirmed and nonzero means cancelled; the third constructor can preset it.
    ''' </summary>
    Private find As Integer
    Private sec As sg_Sercurity.sg_Sercurity
    Private o As sys_ConData.sys_ConData

    Public lg As String = "v"
    Private strUser As String = ""

#Region "Menu"
    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' Only replaces 0, so a nonzero value preset through the constructor is kept on cancel.
        If find = 0 Then
            find = 1
        End If
        Close()
    End Sub
#End Region

    Private Sub S10F_BELTEVIK_BCDoanhThuNgay_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Cursor = Cursors.WaitCursor
        ' Raised on every close, including the window's close box, which sends whatever find holds
        ' at that moment.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, find)
        Cursor = Cursors.Default
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.find = 0
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
    End Sub

    ''' <summary>
    ''' Uses the caller's data and security objects instead of creating new ones.
    ''' </summary>
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        MyBase.New()
        InitializeComponent()
        Me.find = 0
        sec = objSec
        lg = strLang
        o = objData
    End Sub

    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        MyBase.New()
        InitializeComponent()
        Me.find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub

    Private Sub S10F_BELTEVIK_BCDoanhThuNgay_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            ' Closing here still raises aaEventFinding, with find set to a nonzero (cancel) value.
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Shortcuts act only while the matching button is enabled and visible, so permissions
        ' applied at load also gate them.
        If e.KeyCode = Keys.Escape AndAlso (btnBoQua.Enabled And btnBoQua.Visible) Then
            btnBoQua_Click(Nothing, Nothing)
        End If

        If e.KeyCode = Keys.N And e.Control Then
            If (btnNhan.Enabled And btnNhan.Visible) Then btnNhan_Click(Nothing, Nothing)
        End If

    End Sub

    Private Sub LoadData()
        Try
            ' Example: on any March day, the range runs from March 1 at midnight to the current
            ' time of day.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
