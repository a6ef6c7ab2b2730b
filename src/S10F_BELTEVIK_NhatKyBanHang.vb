''' <summary>
''' Collects sales-journal search criteria (a date range, a customer, a slip number and an invoice
''' number) and reports them through aaEventFinding when the form closes. Any close goes through
''' FormClosing, which raises the event with the current control values and the find flag. Nhận and
''' Ctrl+N set find to 0 before closing, while Bỏ qua, Escape and a load failure set it to 1 if it
''' was 0. The caller supplies the connection, security object and language through a constructor,
''' and Load uses them to fill the customer list and apply control text and permissions.
''' </summary>
Public Class S10F_BELTEVIK_NhatKyBanHang
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal SoPhieu As String, ByVal SoHoaDon As String, ByVal bFind As Integer)
    ''' <summary>
    ''' Starts at 0, or at the value given to the third constructor; a nonzero starting value is
    ''' kept through Bỏ qua and closing by the window's close box, and only Nhận resets it to 0.
    ''' </summary>
    Private find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Dim strUser As String = ""
    Private Sub btnNhan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        If find = 0 Then
            find = 1
        End If
        Me.Close()

    End Sub
    ''' <summary>
    ''' Closing by the window's close box also reaches this handler, so the event fires with find
    ''' left unchanged.
    ''' </summary>
    Private Sub S10F_BELTEVIK_NhatKyBanHang_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Cursor = Cursors.WaitCursor
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, CStr(cboMaKH.aaValueCode), txtSoPhieu.aaText, txtSoHoaDon.aaText, find)
        Me.Cursor = Cursors.Default
    End Sub

    Public Sub New()
        InitializeComponent()
        find = 0

        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData()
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

    Private Sub S10F_BELTEVIK_NhatKyBanHang_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' The close still raises aaEventFinding; find is made nonzero, as after Bỏ qua.
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Press ESC
        If e.KeyCode = Keys.Escape AndAlso btnBoQua.Enabled And btnBoQua.Visible Then
            btnBoQua_Click(Nothing, Nothing)
        End If
        ' Press Ctr + N
        If e.KeyCode = Keys.N And e.Control Then
            If btnNhan.Enabled And btnNhan.Visible Then

                Call btnNhan_Click(Nothing, Nothing)
            End If
        End If

    End Sub

    Private Sub LoadData()
        Try
            ' The default range runs from the first day of the current month to now, for example 1
            ' to 17 March when opened on 17 March.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
            Dim S00 As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim dtKH As DataTable = S00.GetCodeName_KhachHang
            ' A blank Code/Name row is inserted at index 0 and selected, so the combo starts with
            ' no customer chosen.
            Dim rdrKH As DataRow = dtKH.NewRow()
            rdrKH("Code") = ""
            rdrKH("Name") = ""
            dtKH.Rows.InsertAt(rdrKH, 0)
            cboMaKH.aaDataSource = dtKH
            cboMaKH.aaSelectIndex = 0
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
