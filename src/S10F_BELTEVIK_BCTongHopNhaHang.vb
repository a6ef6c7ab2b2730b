' A filter dialog that collects a date range and an optional employee code, then hands them to its
' caller through aaEventFinding when the form closes, however it closes. Load fills the date
' pickers and the employee list, then applies language and permission settings through the
' security object. SelectType carries the outcome to the event: Nhận sets 0, and Bỏ qua turns 0
' into 1 but leaves any other value unchanged.
Imports sg_Sercurity.sg_Sercurity
Imports sys_ConData.sys_ConData
Imports sg_Controls.myBaseCtr

Public Class S10F_BELTEVIK_BCTongHopNhaHang
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal MaNV As String, ByVal bFind As Integer)
    Private Sub btnNhan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        SelectType = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' A value other than 0, set through the ifind constructor, survives a cancel, so ifind 2
        ' still reports 2.
        If SelectType = 0 Then SelectType = 1
        Me.Close()
    End Sub

    Private Sub S10F_BELTEVIK_BCTongHopNhaHang_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        ' This runs on every close, including the title-bar button, so the caller always gets one
        ' event.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, CStr(cboMaNV.aaValueCode), SelectType)
        Me.Cursor = Cursors.Default
    End Sub

    Dim SelectType As Integer
    Private sec As sg_Sercurity.sg_Sercurity
    Public lg As String = "v"
    Dim strUser As String = ""
#Region "Contructor"

    Sub New()
        InitializeComponent()
        ' With no arguments, the form makes its own data and security objects and uses lg "v".
        SelectType = 0
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
    End Sub

    Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        InitializeComponent()
        SelectType = 0
        sec = objSec
        lg = strLang
        o = objData
    End Sub

    Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        InitializeComponent()
        SelectType = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub

#End Region

    ' Load form
    Dim o As sys_ConData.sys_ConData
    Private Sub S10F_BELTEVIK_BCTongHopNhaHang_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            ' Closing through Bỏ qua still raises aaEventFinding, as a cancel.
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Escape cancels and Ctrl+N confirms, but only while the matching button is enabled and
        ' visible.
        If e.KeyCode = Keys.Escape AndAlso btnBoQua.Enabled And btnBoQua.Visible Then btnBoQua_Click(Nothing, Nothing)
        If e.KeyCode = Keys.N And e.Control AndAlso btnNhan.Enabled And btnNhan.Visible Then btnNhan_Click(Nothing, Nothing)
    End Sub

    Private Sub LoadData()
        Try
            ' The range defaults to the month so far; on the 17th it runs from the 1st to now.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
            Dim o1 As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim dt As DataTable = o1.GetCodeName_NhanVien()
            Dim r As DataRow = dt.NewRow
            r("Code") = ""
            r("Name") = ""
            ' The blank row at index 0 lets the selection start on an empty code.
            dt.Rows.InsertAt(r, 0)
            cboMaNV.aaDataSource = dt
            cboMaNV.aaSelectIndex = 0

        Catch ex As Exception
            ' Rethrowing lets the Load handler show the message and close the form as a cancel.
            Throw (ex)
        End Try
    End Sub


End Class
