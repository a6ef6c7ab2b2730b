''' <summary>
''' Shows a filter dialog with a from/to date pair and a customer picker, and hands the chosen
''' values back to its owner through aaEventFinding when it closes. Load fills the controls through
''' LoadData, then applies the security object's control and permission setup. The find field
''' carries the outcome: accepting sets it to 0, cancelling sets it to 1 only while it is still 0,
''' and FormClosing raises the event with whatever find then holds.
''' </summary>
Public Class S10F_BELTEVIK_CongNoTraGop

    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal bFind As Integer)

    Dim find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Dim strUser As String = ""
    Public Sub New()
        Me.InitializeComponent()
        find = 0
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
    End Sub
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        Me.InitializeComponent()
        find = 0
        sec = objSec
        lg = strLang
        o = objData
    End Sub
    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        Me.InitializeComponent()
        ' A nonzero ifind survives a cancel: with ifind = 2, cancelling reports 2 while accepting
        ' reports 0.
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub
    
    Private Sub S10F_BELTEVIK_CongNoTraGop_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            'Load giá trị ban đầu cho các control
            Call LoadData()

            'Bảo mật
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            ' This close still raises aaEventFinding, reported the same way as a cancel.
            MessageBox.Show(ex.Message)
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Escape cancels and Ctrl+N accepts, each only while the matching button is enabled and
        ' visible.
        If e.KeyCode = Keys.Escape And btnBoQua.Enabled = True And btnBoQua.Visible = True Then btnBoQua_Click(Nothing, Nothing)
        If e.KeyCode = Keys.N And e.Control = True And btnNhan.Enabled = True And btnNhan.Visible = True Then btnNhan_Click(Nothing, Nothing)
    End Sub
    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub
    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        If find = 0 Then find = 1
        Me.Close()
    End Sub
    Private Sub S10F_BELTEVIK_CongNoTraGop_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        ' Every close raises this event, so closing through the window frame reports find
        ' unchanged, which is 0 from the first two constructors, the same as accepting.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, CStr(cboMaKH.aaValueCode), find)
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub LoadData()
        'Load dữ liệu ban đầu cho Form
        Try
            ' Defaults the range to the current month so far; on the 17th, for example, it runs
            ' from the 1st to now.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
            Dim cls As S00_DanhMuc.S00C_DanhMuc = New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim dt As DataTable = cls.GetCodeName_KhachHang()

            Dim dtraodoi As DataRow
            dtraodoi = dt.NewRow
            dtraodoi("Code") = ""
            dtraodoi("Name") = ""
            ' Puts a blank Code/Name row at index 0, which the next lines select so no customer
            ' starts chosen.
            dt.Rows.InsertAt(dtraodoi, 0)
            cboMaKH.aaDataSource = dt
            cboMaKH.aaSelectIndex = 0

        Catch ex As Exception
            ' Errors reach the Load handler, which shows the message and closes the form.
            Throw ex
        End Try
    End Sub
End Class
