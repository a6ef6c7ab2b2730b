''' <summary>
''' A filter dialog that collects a date range and a supplier code, then hands them to its caller
''' through aaEventFinding when the form closes. On load, the range is set to run from the first day
''' of the current month to now, and the supplier list gets a blank first entry. The find value
''' travels with the event as bFind: btnNhan sends 0, and btnBoQua or Escape turns 0 into 1. Callers
''' must subscribe before closing, because the event is the dialog's only output.
''' </summary>
Public Class S10F_BELTEVIK_CongNoPhaiTraChoNCC
    ' Event Define
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal bFind As Integer)
    ''' <summary>
    ''' Sent as bFind. It starts at 0, or at ifind when the third constructor is used.
    ''' </summary>
    Private find As Integer
    Private sec As sg_Sercurity.sg_Sercurity
    Private o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Dim strUser As String = ""

#Region " New / Load "
    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
        find = 0
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
    End Sub
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, _
                   ByVal strLang As String)
        MyBase.New()
        Me.InitializeComponent()
        find = 0
        sec = objSec
        lg = strLang
        o = objData
    End Sub
    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, _
                   ByVal strLang As String)
        MyBase.New()
        Me.InitializeComponent()
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub
    Private Sub S10F_BELTEVIK_CongNoPhaiTraChoNCC_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Call LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' A load failure closes the form as cancelled, so the caller still receives the event.
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub
#End Region

#Region " Tools "
    Private Sub LoadData()
        Try
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
            Dim dobj As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim dt As DataTable = dobj.GetCodeName_NhaCungCap
            Dim r As DataRow
            r = dt.NewRow
            r("Code") = ""
            r("Name") = ""
            ' The blank row is placed at index 0 and selected next, so the default supplier code
            ' is an empty string.
            dt.Rows.InsertAt(r, 0)
            cboMaKH.aaDataSource = dt
            cboMaKH.aaSelectIndex = 0
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region " Control "
    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub
    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' Only 0 becomes 1. A nonzero value from ifind passes through unchanged.
        If find = 0 Then
            find = 1
        End If
        Me.Close()
    End Sub
    Private Sub S10F_BELTEVIK_CongNoPhaiTraChoNCC_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        ' Raised on every close path, including the title-bar close, which leaves find as it was.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, CStr(cboMaKH.aaValueCode), find)
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            If Me.btnBoQua.Enabled And Me.btnBoQua.Visible Then btnBoQua_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.N And e.Control Then
            If Me.btnNhan.Enabled And Me.btnNhan.Visible Then btnNhan_Click(Nothing, Nothing)
        End If
    End Sub
#End Region

End Class
