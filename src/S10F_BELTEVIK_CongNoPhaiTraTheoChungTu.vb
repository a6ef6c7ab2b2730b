' A filter dialog gathers a date range, a supplier code, a voucher number, an invoice number and a
' display flag, and hands them to its caller through the aaEventFinding event. Load fills the
' defaults and the supplier list, then applies language and permissions through sec. Every close
' raises the event with the current values, so the OK and Skip buttons only set find before
' closing.
Imports System.Data.SqlClient
Imports sys_ConData.sys_ConData
Public Class S10F_BELTEVIK_CongNoPhaiTraTheoChungTu

    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal SoPhieu As String, ByVal SoHoaDon As String, ByVal HienthiHDdaTT As Integer, ByVal bFind As Integer)
    ''' <summary>
    ''' Passed as bFind. OK sets it to 0, and Skip turns a 0 into 1.
    ''' </summary>
    Private find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Dim strUser As String = ""

    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' Only a 0 is replaced, so a nonzero value given to the ifind constructor survives Skip.
        If (find = 0) Then
            find = 1
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on every close, including the window's close box, which passes find unchanged from its
    ''' last value.
    ''' </summary>
    Private Sub S10F_BELTEVIK_CongNoPhaiTraTheoChungTu_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, CStr(cboMaKH.aaValueCode), txtSoPhieu.aaText, txtSoHoaDon.aaText, CInt(txtHienThiHD.aaText), find)
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Creates its own security and data objects, while the other constructors share the caller's.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        find = 0
        sec = New sg_Sercurity.sg_Sercurity()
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

    Private Sub S10F_BELTEVIK_CongNoPhaiTraTheoChungTu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' A load failure closes the form as if Skip were pressed.
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Escape and Ctrl+N act only while the matching button is enabled and visible.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Keys.Escape) Then
            If btnBoQua.Enabled And btnBoQua.Visible Then
                btnBoQua_Click(Nothing, Nothing)
            End If
        End If
        If (e.KeyCode = Keys.N And e.Control) Then
            If btnNhan.Enabled And btnNhan.Visible Then
                btnNhan_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub LoadData()
        Try

            ' On 15 March the range runs from 1 March to the present moment.
            dtpTuNgay.aaValue = New DateTime(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now

            Dim f_KH As New S00_DanhMuc.S00C_DanhMuc(o, Me.lg)
            Dim dtKH As DataTable = CType(f_KH.GetCodeName_NhaCungCap, DataTable)
            Dim nr As DataRow
            nr = dtKH.NewRow
            ' The inserted blank row at index 0 is the default selection.
            nr("Code") = ""
            nr("Name") = ""
            dtKH.Rows.InsertAt(nr, 0)
            cboMaKH.aaDataSource = dtKH
            cboMaKH.aaSelectIndex = 0

        Catch ex As Exception
            ' Rethrown so the Load handler shows it.
            Throw ex
        End Try
    End Sub

End Class
