''' <summary>
''' Shows a filter dialog that collects a date range plus optional supplier, warehouse and item
''' codes, and hands them to its caller through the aaEventFinding event when the form closes. The
''' caller listens to that event and reads the last argument, the flag in find, to learn how the
''' dialog ended. On load, the dates get defaults and each combo box is filled with a blank first
''' row, selected by default. Security text and permissions are applied only after that data load
''' succeeds.
''' </summary>
Public Class S10F_BELTEVIK_TongHopHangNhapMua

#Region "1. Khai bao cac bien"

    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer)
    ''' <summary>
    ''' Flag sent with the event: 0 after Nhan, 1 after BoQua unless it already held a nonzero
    ''' value; closing by the window's close box sends whatever it holds.
    ''' </summary>
    Dim find As Integer

    Private sec As sg_Sercurity.sg_Sercurity
    Private o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Private strUser As String = ""

#End Region

#Region "3.Nhom chuc nang ho tro khac"

#Region "Nhan va bo qua"

    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' Only a zero flag is changed, so a nonzero value such as 2 given to the third constructor
        ' survives a cancel and is reported as 2.
        If find = 0 Then find = 1
        Me.Close()
    End Sub

#End Region

#Region "Trigger tra ket qua loc du lieu"

    ''' <summary>
    ''' Raising the event here rather than in the buttons means every close path, including the
    ''' close box and the load-failure path, reports the current filter values and flag.
    ''' </summary>
    Private Sub S10F_BELTEVIK_TongHopHangNhapMua_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, CStr(cboMaKH.aaValueCode), CStr(cboMaKho.aaValueCode), CStr(cboMaHang.aaValueCode), find)
        Me.Cursor = Cursors.Default
    End Sub

#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        find = 0
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
    End Sub

    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        find = 0
        sec = objSec
        lg = strLang
        o = objData

    End Sub

    ''' <summary>
    ''' ifind seeds the flag, letting the caller choose the value reported when the form closes
    ''' without Nhan.
    ''' </summary>
    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub

#End Region

#Region "Load va xu ly form load"

    ''' <summary>
    ''' If loading or security setup throws, the message is shown and the form closes through the
    ''' cancel path, so the flag normally becomes 1.
    ''' </summary>
    Private Sub S10F_BELTEVIK_TongHopHangNhapMua_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub

#End Region

#Region "Nhan va bo qua phim tat"

    ''' <summary>
    ''' Each shortcut acts only when its button is both enabled and visible, so a button disabled or
    ''' hidden by permissions also blocks Esc or Ctrl+N.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            If Me.btnBoQua.Enabled = True And Me.btnBoQua.Visible = True Then
                btnBoQua_Click(Nothing, Nothing)
            End If
        End If

        If e.KeyCode = Keys.N And e.Control Then
            If Me.btnNhan.Enabled = True And Me.btnNhan.Visible = True Then
                btnNhan_Click(Nothing, Nothing)
            End If
        End If
    End Sub

#End Region

#End Region

#Region "4.Nhom chuc nang load du lieu"

#Region "Load du lieu"

    Private Sub LoadData()
        Try
            ' Run on 15 March, this gives 1 March at midnight through the current moment.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now

            Dim code As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim dtCTNCC As DataTable = code.GetCodeName_NhaCungCap()
            ' The blank row inserted at index 0 and selected below carries an empty code, which
            ' the event passes on as an empty string.
            Dim dr As DataRow = dtCTNCC.NewRow()
            dr.Item("Code") = ""
            dr.Item("Name") = ""
            dtCTNCC.Rows.InsertAt(dr, 0)
            cboMaKH.aaDataSource = dtCTNCC
            cboMaKH.aaSelectIndex = 0

            Dim dtCKhoHang As DataTable = code.GetCodeName_KhoHang()
            Dim dr1 As DataRow = dtCKhoHang.NewRow()
            dr1.Item("Code") = ""
            dr1.Item("Name") = ""
            dtCKhoHang.Rows.InsertAt(dr1, 0)
            cboMaKho.aaDataSource = dtCKhoHang
            cboMaKho.aaSelectIndex = 0

            Dim dtCHangHoa As DataTable = code.GetCodeName_HangHoa_NVL()
            Dim dr2 As DataRow = dtCHangHoa.NewRow()
            dr2.Item("Code") = ""
            dr2.Item("Name") = ""
            dtCHangHoa.Rows.InsertAt(dr2, 0)
            cboMaHang.aaDataSource = dtCHangHoa
            cboMaHang.aaSelectIndex = 0

        Catch ex As Exception
            ' Rethrown so the Load handler shows the message and closes the form as cancelled.
            Throw (ex)
        End Try
    End Sub

#End Region

#End Region


End Class
