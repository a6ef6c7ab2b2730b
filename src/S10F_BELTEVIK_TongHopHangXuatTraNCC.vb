' A filter dialog that collects a date range plus supplier, warehouse and item codes, then reports
' them to its owner through aaEventFinding when the form closes. The find field goes out with the
' event. Nhan sets it to 0, and BoQua sets it to 1 only if it is still 0. Load fills the three
' combo boxes and then applies sec's language and permission settings.
Imports S00_DanhMuc
Public Class S10F_BELTEVIK_TongHopHangXuatTraNCC
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer)
    ''' <summary>
    ''' A value other than 0 from the third constructor survives BoQua; for example, ifind 2 is
    ''' still 2 when the event fires.
    ''' </summary>
    Dim find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Dim strUser As String = ""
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
    Private Sub S10F_BELTEVIK_TongHopHangXuatTraNCC_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor

        ' Raised from FormClosing, so every way of closing the form reports the current
        ' selections, including the window's close box, which leaves find unchanged.
        RaiseEvent aaEventFinding(Me.dtpTuNgay.aaValue, Me.dtpDenNgay.aaValue, CStr(Me.cboMaKH.aaValueCode), CStr(Me.cboMaKho.aaValueCode), CStr(Me.cboMaHang.aaValueCode), find)
        Me.Cursor = Cursors.Default
    End Sub
    Public Sub New()
        InitializeComponent()
        ' The parameterless constructor builds its own sec and o instead of sharing the caller's.
        find = 0
        sec = New sg_Sercurity.sg_Sercurity()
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

    Private Sub S10F_BELTEVIK_TongHopHangXuatTraNCC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' Closing through BoQua after a load failure still raises the event, with find set to
            ' 1 if it was 0.
            btnBoQua_Click(Nothing, Nothing)
        End Try

    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' A shortcut works only while its button is enabled and visible, so settings that hide or
        ' disable a button also block its key.
        If e.KeyCode = Keys.Escape And btnBoQua.Enabled = True And btnBoQua.Visible = True Then
            btnBoQua_Click(Nothing, Nothing)

        End If

        If e.KeyCode = Keys.N And e.Control = True And btnNhan.Enabled = True And btnNhan.Visible = True Then
            btnNhan_Click(Nothing, Nothing)

        End If
    End Sub
    Private Sub LoadData()
        Try
            ' The range defaults from the first day of the current month to the present moment,
            ' including the time of day.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
            'Danh muc CBB
            Dim objData As New S00_DanhMuc.S00C_DanhMuc(o, lg)

            Dim dtbLoai1 As DataTable = objData.GetCodeName_NhaCungCap()
            ' The blank row at index 0 is selected, so an unchosen box reports an empty code; each
            ' table needs Code and Name columns.
            Dim drowLoai1 As DataRow = dtbLoai1.NewRow : drowLoai1("Code") = "" : drowLoai1("Name") = ""
            dtbLoai1.Rows.InsertAt(drowLoai1, 0)
            cboMaKH.aaDataSource = dtbLoai1
            cboMaKH.aaSelectIndex = 0

            Dim dtbKho As DataTable = objData.GetCodeName_KhoHang()
            Dim drowKho As DataRow = dtbKho.NewRow : drowKho("Code") = "" : drowKho("Name") = ""
            dtbKho.Rows.InsertAt(drowKho, 0)
            cboMaKho.aaDataSource = dtbKho
            cboMaKho.aaSelectIndex = 0
            Dim dtbLoai3 As DataTable = objData.GetCodeName_HangHoa_NVL()
            Dim drowLoai3 As DataRow = dtbLoai3.NewRow : drowLoai3("Code") = "" : drowLoai3("Name") = ""
            dtbLoai3.Rows.InsertAt(drowLoai3, 0)
            cboMaHang.aaDataSource = dtbLoai3
            cboMaHang.aaSelectIndex = 0


        Catch ex As Exception
            ' Rethrown to the Load handler, which shows the message and closes the form.
            Throw ex
        End Try
    End Sub
End Class
