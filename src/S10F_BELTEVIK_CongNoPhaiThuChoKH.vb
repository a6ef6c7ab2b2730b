' A dialog form that collects a date range and an optional customer code, then hands them to its
' caller through aaEventFinding when it closes. The constructors supply the shared connection,
' security object, language and an initial find value. Load fills the dates and customer list,
' then applies security settings. The buttons only set find and close, so FormClosing is the one
' place results leave the form, and callers must subscribe before showing it.
Imports sys_ConData.sys_ConData
Imports sg_Sercurity.sg_Sercurity
Imports System.Data.SqlClient
Imports S00_DanhMuc.S00C_DanhMuc
Imports sys_Utility.sys_Utility
Public Class S10F_BELTEVIK_CongNoPhaiThuChoKH
    ''' <summary>
    ''' Raised on every close, including the window's close box, where bFind is whatever find still
    ''' holds.
    ''' </summary>
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal bFind As Integer)
#Region "Khai Bao"
    ''' <summary>
    ''' Zero after btnNhan; btnBoQua turns zero into 1 but keeps any other constructor value, e.g.
    ''' ifind = 2 stays 2.
    ''' </summary>
    Dim find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Private o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Dim strUser As String = ""
#End Region
#Region "Contructor"
    ''' <summary>
    ''' Creates its own connection and security objects and uses language "v".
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
#End Region
#Region "Load Form"
    Private Sub S10F_BELTEVIK_CongNoPhaiThuChoKH_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A failure here closes the form, which still raises aaEventFinding from FormClosing with
        ' find marked as dismissed.
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub
#End Region
#Region "Click Button"
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape AndAlso (btnBoQua.Enabled And btnBoQua.Visible) Then
            btnBoQua_Click(Nothing, Nothing)
        End If
        ' Ctrl+N, like Escape, fires only while its button is enabled and visible.
        If e.KeyCode = Keys.N And e.Control AndAlso (btnNhan.Enabled And btnNhan.Visible) Then
            btnNhan_Click(Nothing, Nothing)
        End If
    End Sub
    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub
    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        If find = 0 Then find = 1
        Me.Close()
    End Sub
#End Region
#Region "LoadData"
    Private Sub LoadData()
        Try
            ' The default range runs from the first of the current month to now.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now

            Dim m_objDateTime As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim dtbKH As DataTable
            dtbKH = m_objDateTime.GetCodeName_KhachHang()
            Dim drKH As DataRow
            drKH = dtbKH.NewRow()
            drKH.Item("Code") = ""
            drKH.Item("Name") = ""
            ' The blank row at index 0 is selected so no customer is preselected and an empty code
            ' is reported.
            dtbKH.Rows.InsertAt(drKH, 0)
            cboMaKH.aaDataSource = dtbKH
            cboMaKH.aaSelectIndex = 0
        Catch ex As Exception
            ' Rethrown so the Load handler reports it and closes the form.
            Throw ex
        End Try
    End Sub
#End Region
#Region "Event Find"
    Private Sub S10F_BELTEVIK_CongNoPhaiThuChoKH_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        ' Raised synchronously before the form finishes closing, so the wait cursor covers the
        ' subscriber's work.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, CStr(cboMaKH.aaValueCode), find)
        Me.Cursor = Cursors.Default
    End Sub
#End Region

End Class
