' Collects a purchase-journal filter (date range, supplier code, voucher number, invoice number)
' and hands it to the caller through aaEventFinding when the form closes. Load sets default dates
' and a supplier list, then applies language and permissions through sec. The find flag, preset by
' the constructor and changed by the buttons, travels with the event so the caller can tell accept
' from cancel.
Imports sys_ConData.clsContrl
Imports S00_DanhMuc
Public Class S10F_BELTEVIK_NhatKyMuaHang

#Region "Sự kiện Load"
    Public Event aaEventFinding(ByVal TuNgay As DateTime, ByVal DenNgay As DateTime, ByVal KhachHang As String, ByVal SoPhieu As String, ByVal SoHoaDon As String, ByVal bFind As Integer)
    ''' <summary>
    ''' Stays as given to the constructor unless a button changes it: btnNhan sets 0, and btnBoQua
    ''' turns 0 into 1.
    ''' </summary>
    Dim find As Integer
#End Region
#Region "Khai báo biến chuẩn"
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Dim strUser As String = ""
#End Region
#Region "Khởi dựng"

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
    ''' <summary>
    ''' With this overload a preset value such as 2 survives btnBoQua, because only 0 is changed to
    ''' 1.
    ''' </summary>
    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        InitializeComponent()
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub
    Private Sub S10F_BELTEVIK_NhatKyMuaHang_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' A failed load closes the form as cancelled, so the caller still receives the event.
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            If Me.btnBoQua.Enabled And Me.btnBoQua.Visible Then
                btnBoQua_Click(Nothing, Nothing)
            End If
        End If
        If e.KeyCode = Keys.N And e.Control Then
            If Me.btnNhan.Enabled And Me.btnNhan.Visible Then
                btnNhan_Click(Nothing, Nothing)
            End If
        End If
    End Sub

#End Region
#Region "Load Data Lần đầu"
    Private Sub LoadData()
        Try
            ' Default range runs from day 1 of the current month to the current moment.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
            'Load dữ liệu nhà cung cấp. 
            Dim obj As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim dt As DataTable = obj.GetCodeName_NhaCungCap
            ' A blank Code/Name row is inserted first and selected, so by default no supplier is
            ' chosen.
            Dim dr As DataRow = dt.NewRow
            dr("Code") = ""
            dr("Name") = ""
            dt.Rows.InsertAt(dr, 0)
            cboMaKH.aaDataSource = dt
            cboMaKH.aaSelectIndex = 0
        Catch ex As Exception
            ' Rethrown so the Load handler shows the message and closes the form.
            Throw ex
        End Try
    End Sub
#End Region
#Region "Sự kiện click"
    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        If find = 0 Then
            find = 1
        End If
        Me.Close()
    End Sub
#End Region
#Region "Sự kiện khi close"
    Private Sub S10F_BELTEVIK_NhatKyMuaHang_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        ' Raised on every close path, the title bar included, with the wait cursor shown while the
        ' caller's handler runs.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, CStr(Me.cboMaKH.aaValueCode), Me.txtSoPhieu.aaText, Me.txtSoHoaDon.aaText, find)
        Me.Cursor = Cursors.Default
    End Sub
#End Region
End Class
