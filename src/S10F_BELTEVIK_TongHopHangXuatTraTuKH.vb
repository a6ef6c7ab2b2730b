''' <summary>
''' Filter dialog that collects a date range and customer, warehouse and item codes, and hands them
''' to its listener through aaEventFinding when the form closes. On load, LoadData fills the
''' pickers, then sec applies its control and permission settings to the form. If loading fails, a
''' message is shown and the form closes. The find field is shared by the buttons and the closing
''' handler and tells the listener how the dialog ended. Because the event is raised from
''' FormClosing, every way of closing reports the current selection together with that flag.
''' </summary>
Public Class S10F_BELTEVIK_TongHopHangXuatTraTuKH
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer)
    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        ' 0 marks acceptance, and the close that follows raises aaEventFinding with it.
        find = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' A find preset to something other than 0 by the ifind constructor is kept, so only the
        ' default 0 becomes the cancel value 1.
        If find = 0 Then find = 1
        Me.Close()
    End Sub
    Private Sub S10F_BELTEVIK_TongHopHangXuatTraTuKH_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        ' This runs on every close, including the window's own close box, which leaves find
        ' unchanged, so listeners must read bFind to tell Nhận (0) from a cancel.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, cboMaKH.aaValueCode, cboMaKho.aaValueCode, cboMaHang.aaValueCode, find)
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Sent as bFind: 0 after Nhận, 1 after Bỏ qua from the default, or whatever value the ifind
    ''' constructor set.
    ''' </summary>
    Private find As Integer
    Private sec As sg_Sercurity.sg_Sercurity
    Private o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Dim strUser As String = ""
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
        ' Lets the caller preset the flag that Bỏ qua keeps when it is not 0.
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub
    Private Sub S10F_BELTEVIK_TongHopHangXuatTraTuKH_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            ' Closing here still raises aaEventFinding; a find of 0 becomes 1, as with Bỏ qua,
            ' so a failed load is not taken as Nhận.
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Each shortcut works only while its button is both enabled and visible, so a disabled or
        ' hidden button also blocks its key.
        If e.KeyCode = Keys.Escape And btnBoQua.Enabled And btnBoQua.Visible = True Then btnBoQua_Click(Nothing, Nothing)
        If e.KeyCode = Keys.N And e.Control = True And btnNhan.Enabled And btnNhan.Visible = True Then btnNhan_Click(Nothing, Nothing)
    End Sub

    Private Sub LoadData()
        Try
            ' The default range runs from the first day of the current month up to the present
            ' moment, time of day included.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
            Dim ojb As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            With ojb
                Dim dt As DataTable = .GetCodeName_KhachHang()
                ' Each list gets a blank Code/Name row at index 0 and starts on it, so the event
                ' reports an empty code until the user picks one.
                Dim r As DataRow = dt.NewRow
                r("Code") = "" : r("Name") = ""
                dt.Rows.InsertAt(r, 0)
                cboMaKH.aaDataSource = dt : cboMaKH.aaSelectIndex = 0
                Dim dt1 As DataTable = .GetCodeName_KhoHang()
                Dim r1 As DataRow = dt1.NewRow
                r1("Code") = "" : r1("Name") = ""
                dt1.Rows.InsertAt(r1, 0)
                cboMaKho.aaDataSource = dt1 : cboMaKho.aaSelectIndex = 0
                Dim dt2 As DataTable = .GetCodeName_HangHoa_ThanhPham
                Dim r2 As DataRow = dt2.NewRow
                r2("Code") = "" : r2("Name") = ""
                dt2.Rows.InsertAt(r2, 0)
                cboMaHang.aaDataSource = dt2 : cboMaHang.aaSelectIndex = 0
            End With
        Catch ex As Exception
            ' Errors go up to the Load handler, which shows them and closes the form.
            Throw ex
        End Try
    End Sub

End Class
