' Shows a filter dialog that collects a date range, a warehouse code and an item code, and passes
' them to the caller through aaEventFinding when the form closes. The constructors supply the data
' connection, the security object and the language code. Load fills both combo boxes, then applies
' language and permissions. The find flag records the outcome: accepting sets it to 0, cancelling
' turns 0 into 1, and FormClosing raises the event with whatever find holds.
Imports System.Data
Imports System.Data.OleDb
Imports sys_ConData
Imports sg_Sercurity
Imports sg_Controls
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Public Class S10F_BELTEVIK_TheKho
    'Biến lưu sự kiên Find
    Public Event aaEventFinding(ByVal TuNgay As System.DateTime, ByVal DenNgay As System.DateTime, ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer)
    ''' <summary>
    ''' Outcome code sent with the event. A caller-supplied value other than 0 survives a cancel
    ''' unchanged, so an ifind of 2 is still 2 when the form closes.
    ''' </summary>
    Dim find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Dim strUser As String = ""

    Sub New()
        InitializeComponent()
        find = 0
        sec = New sg_Sercurity.sg_Sercurity()
        lg = "v"
        o = New sys_ConData.sys_ConData
    End Sub
    Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        InitializeComponent()
        find = 0
        sec = objSec
        lg = strLang
        o = objData
    End Sub
    Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        InitializeComponent()
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub
    Private Sub S10F_BELTEVIK_TheKho_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            LoadData() 'Load cac doi tuong xu ly du lieu
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            ' Any failure while loading shows the error and closes the form as a cancel.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            btnBoQua_Click(Nothing, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Shortcuts only act while their button is enabled and visible, so hiding a button through
    ''' permissions also disables its key.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            If btnBoQua.Enabled And btnBoQua.Visible Then Call btnBoQua_Click(Nothing, Nothing)
        End If
        If (e.KeyCode = Keys.N) And e.Control Then
            If btnNhan.Enabled And btnNhan.Visible Then Call btnNhan_Click(Nothing, Nothing)
        End If
    End Sub
    Private Sub btnNhan_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNhan.Click
        ' With no item chosen, the form stays open and no event is raised.
        If cboMaHang.aaValueCode = "" Then
            MsgBox("Chưa chọn hàng hoá.", MsgBoxStyle.OkOnly, "Thong Bao")
            Exit Sub
        End If
        find = 0 'Tim 
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBoQua.Click
        If find = 0 Then
            find = 1 ' phuc hoi lai trang thai Find cu
        End If
        Me.Close()
    End Sub

    Private Sub S10F_BELTEVIK_TheKho_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        ' This runs on every close, including cancel and the window's own close box, so
        ' subscribers must read bFind to tell the cases apart.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, cboMaKho.aaValueCode, cboMaHang.aaValueCode, find)
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub LoadData()
        Try
            ' The range defaults to the first of the current month through now, for example the
            ' 1st to the 17th when opened on the 17th.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now

            'Du lieu loai hang (kho hang)
            Dim objKho As New S00_DanhMuc.S00C_DanhMuc(o, lg)

            Dim dt As DataTable
            dt = objKho.GetCodeName_KhoHang()
            cboMaKho.aaDataSource = dt
            cboMaKho.aaSelectIndex = 0

            dt = objKho.GetCodeName_HangHoa_NVL()
            cboMaHang.aaDataSource = dt
            cboMaHang.aaSelectIndex = 0

        Catch ex As Exception
            ' Rethrowing lets the Load handler show the message and close the form as a cancel.
            Throw ex
        End Try
    End Sub
End Class
