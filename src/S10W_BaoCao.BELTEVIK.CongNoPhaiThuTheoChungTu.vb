Imports System.Windows.Forms

Public Class S10F_BELTEVIK_CongNoPhaiThuTheoChungTu

#Region " Events "
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal SoPhieu As String, ByVal SoHoaDon As String, ByVal HienthiHDdaTT As Integer, ByVal bFind As Integer)
    Private find As Integer
    Private sec As sg_Sercurity.sg_Sercurity
    Private o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Private strUser As String = ""

    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' A nonzero find given to the constructor is kept when cancelling.
        If find = 0 Then
            find = 1
        End If
        Me.Close()
    End Sub

    Private Sub S10F_BELTEVIK_CongNoPhaiThuTheoChungTu_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        ' Raised on every close, including a failed load, so the listener always receives the
        ' criteria. bFind is 0 after Nhận and nonzero after Bỏ qua. The settled-invoice text is
        ' read with Val, so a blank or non-numeric entry gives 0.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, CStr(cboMaKH.aaValueCode), txtSoPhieu.aaText, txtSoHoaDon.aaText, CInt(Val(txtHienThiHD.aaText)), find)
        Me.Cursor = Cursors.Default
    End Sub
#End Region

#Region " Form "
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.find = 0
        ' Without arguments, the form builds its own security and data objects.
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
    End Sub


    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.find = 0
        sec = objSec
        lg = strLang
        o = objData

         
    End Sub

    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.find = ifind
        sec = objSec
        lg = strLang
        o = objData
         
    End Sub

    Private Sub S10F_BELTEVIK_CongNoPhaiThuTheoChungTu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            ' Closing here still raises aaEventFinding through FormClosing, marked as cancelled.
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Shortcuts act only while the button is enabled and visible.
        If e.KeyCode = Keys.Escape AndAlso btnBoQua.Enabled And btnBoQua.Visible Then
            btnBoQua_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.N And e.Control = True AndAlso btnNhan.Enabled And btnNhan.Visible Then
            btnNhan_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub LoadData()

        Try
            ' The range defaults to the first of the current month through now. Opened on the
            ' 17th, it covers the 1st to the 17th, including the current time of day.
            Me.dtpTuNgay.aaValue = New DateTime(Now.Year, Now.Month, 1)
            Me.dtpDenNgay.aaValue = Now

            Dim s00C As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim dr As DataRow
            Dim dt As DataTable

            dt = s00C.GetCodeName_KhachHang
            dr = dt.NewRow
            dr.Item("Code") = ""
            dr.Item("Name") = ""
            ' A blank first row is selected, so the customer combo starts with no code.
            dt.Rows.InsertAt(dr, 0)
            cboMaKH.aaDataSource = dt
            cboMaKH.aaSelectIndex = 0


        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region


End Class
