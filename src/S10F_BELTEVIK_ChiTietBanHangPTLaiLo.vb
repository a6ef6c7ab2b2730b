''' <summary>
''' A filter dialog that collects a date range and optional customer, warehouse and product codes,
''' and hands them back through aaEventFinding, which is raised whenever the form closes. The find
''' field carries the outcome: Nhận sets it to 0, Bỏ qua turns a 0 into 1, and otherwise the
''' constructor's value is kept. On load, LoadData fills defaults and lookup lists, then sec applies
''' language and permissions.
''' </summary>
Public Class S10F_BELTEVIK_ChiTietBanHangPTLaiLo
    ''' <summary>
    ''' Passed as bFind so the listener can tell Nhận (0) from Bỏ qua.
    ''' </summary>
    Private find As Integer
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer)
    Private sec As sg_Sercurity.sg_Sercurity
    Private o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Private strUser As String = ""
#Region "Create Form Instance"
    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' Only a 0 becomes 1; any other value from the constructor is reported unchanged.
        If (find = 0) Then
            find = 1
        End If
        Me.Close()
    End Sub
    Private Sub S10F_BELTEVIK_ChiTietBanHangPTLaiLo_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        ' Every close path, including the title-bar close button, reaches this line, so closing
        ' without a button reports find as it stands.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, cboMaKH.aaValueCode, cboMaKho.aaValueCode, cboMaHang.aaValueCode, find)
        Me.Cursor = Cursors.Default
    End Sub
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
    ''' ifind seeds find; a nonzero value is reported unless Nhận resets it to 0.
    ''' </summary>
    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        InitializeComponent()
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub
    Private Sub S10F_BELTEVIK_ChiTietBanHangPTLaiLo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception ' Ngưng ctr nếu có xẩy ra lõi
            ' Closing here goes through Bỏ qua, so aaEventFinding reports a cancel.
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Keys.Escape) Then
            If btnBoQua.Enabled And btnBoQua.Visible Then
                btnBoQua_Click(Nothing, Nothing)
            End If
        End If
        ' Shortcuts check Enabled and Visible so a button hidden or disabled by permissions cannot
        ' be triggered from the keyboard.
        If e.KeyCode = Keys.N And e.Control = True Then
            If btnNhan.Enabled And btnNhan.Visible Then
                btnNhan_Click(Nothing, Nothing)
            End If
        End If

    End Sub
#End Region
#Region "Create Function"
    Private Sub LoadData()
        Try
            ' The default range runs from the first day of the current month to the current
            ' moment, e.g. opened on the 15th, from the 1st to the 15th.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now

            Dim p As New S00_DanhMuc.S00C_DanhMuc(o, lg)

            'Din.Khach Hang
            Dim tbl As DataTable = p.GetCodeName_KhachHang
            Dim r As DataRow = tbl.NewRow
            r("Code") = ""
            r("Name") = ""
            ' A blank Code/Name row at index 0 is selected so each combo starts on an empty code
            ' rather than the first real entry.
            tbl.Rows.InsertAt(r, 0)
            cboMaKH.aaDataSource = tbl
            cboMaKH.aaSelectIndex = 0

            'Din.Kho hang    
            Dim tbl1 As DataTable = p.GetCodeName_KhoHang
            Dim r1 As DataRow = tbl1.NewRow
            r1("Code") = ""
            r1("Name") = ""
            tbl1.Rows.InsertAt(r1, 0)
            cboMaKho.aaDataSource = tbl1
            cboMaKho.aaSelectIndex = 0

            'Din.Hang hoa
            Dim tbl2 As DataTable = p.GetCodeName_HangHoa
            Dim r2 As DataRow = tbl2.NewRow
            r2("Code") = ""
            r2("Name") = ""
            tbl2.Rows.InsertAt(r2, 0)
            cboMaHang.aaDataSource = tbl2
            cboMaHang.aaSelectIndex = 0
        Catch ex As Exception
            ' Errors go up to the Load handler, which shows the message and closes the form.
            Throw (ex)
        End Try
    End Sub
#End Region


End Class
