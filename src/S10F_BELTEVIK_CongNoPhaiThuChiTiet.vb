''' <summary>
''' A dialog for choosing a date range and a customer; whenever it closes, it hands those choices to
''' its owner through the aaEventFinding event. The find field travels with the event: btnNhan sets
''' it to 0 after checking that a customer is chosen, and btnBoQua turns a 0 into 1 before closing.
''' The constructors supply the data connection, security object and language that the Load handler
''' later uses to fill the customer list and apply control settings and permissions.
''' </summary>
Public Class S10F_BELTEVIK_CongNoPhaiThuChiTiet
    Inherits sys_InheritsForm.Template_4

    Public Event aaEventFinding(ByVal TuNgay As DateTime, ByVal DenNgay As DateTime, ByVal KhachHang As String, ByVal bFind As Integer)
    Dim find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Dim strUser As String = ""
    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        If cboMaKH.aaValueCode = "" Then
            MsgBox("Bạn chưa chọn khách hàng", MsgBoxStyle.OkOnly, "Thong Bao")
            cboMaKH.Focus()
            Exit Sub
        End If
        ' A result of 0 tells the event's listener that the user confirmed the choices.
        find = 0
        Me.Close()
    End Sub


    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' A nonzero value passed in through the ifind constructor is kept as it is; only 0 becomes
        ' 1.
        If find = 0 Then find = 1
        Me.Close()
    End Sub


    Private Sub S10F_BELTEVIK_CongNoPhaiThuChiTiet_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Cursor = Cursors.WaitCursor
        ' FormClosing raises the event on every close, including the window's close box, so
        ' listeners must read bFind to tell confirm from cancel.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, cboMaKH.aaValueCode, find)
        Me.Cursor = Cursors.Default
    End Sub


    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        find = 0
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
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


    Private Sub S10F_BELTEVIK_CongNoPhaiThuChiTiet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' A load failure closes the dialog through the cancel path, so find is reported as
            ' nonzero.
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            If (btnBoQua.Enabled = True And btnBoQua.Visible = True) Then btnBoQua_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.N And e.Control = True Then
            If (btnNhan.Enabled = True And btnNhan.Visible = True) Then btnNhan_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub LoadData()
        Dim oKhachHang As S00_DanhMuc.S00C_DanhMuc
        Dim dtCode As DataTable
        Try
            ' For example, on the 17th of a month the range starts on the 1st of that month and
            ' ends at the current date and time.
            dtpTuNgay.aaValue = New DateTime(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
            oKhachHang = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            dtCode = oKhachHang.GetCodeName_KhachHang
            cboMaKH.aaDataSource = dtCode
            cboMaKH.aaSelectIndex = 0
        Catch ex As Exception
            ' Errors are rethrown so the Load handler's catch shows them and closes the form.
            Throw ex
        End Try
    End Sub

   
End Class
