' A dialog that collects two dates and a code from each of two lists, then hands them to its owner
' through aaEventFinding when it closes. Load fills the controls, then applies language and
' permission settings through the security object. The find flag carries the outcome: OK sets 0,
' Cancel sets 1 unless a nonzero value was given at construction. FormClosing raises the event
' with the current control values and that flag.
Imports System.Data
Imports S00_DanhMuc
Public Class S10F_BELTEVIK_ChiPhiNhomTheoPB
#Region "Khai bao bien"
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal MaPhongBan As String, ByVal MaPhi As String, ByVal bFind As Integer)
    ''' <summary>
    ''' 0 means accepted; any other value is passed to the owner unchanged as bFind.
    ''' </summary>
    Private find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Dim strUser As String = ""

#End Region

#Region "Khong lam gi"
    ''' <summary>
    ''' Builds its own data and security objects, so this form can open without a caller supplying
    ''' them.
    ''' </summary>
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
        'Goi dau tien de khai bao bien
        InitializeComponent()

        find = 0
        sec = objSec
        lg = strLang
        o = objData

    End Sub
    ''' <summary>
    ''' Lets the caller preset find, which then survives Cancel and a close through the window's
    ''' close box.
    ''' </summary>
    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        'Goi dau tien de khai bao bien
        InitializeComponent()

        find = ifind
        sec = objSec
        lg = strLang
        o = objData

    End Sub
#End Region

#Region "Biến cố form"
    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub
    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' A preset nonzero find is kept rather than overwritten with 1.
        If find = 0 Then find = 1
        Me.Close()
    End Sub
    Private Sub S10F_BELTEVIK_ChiPhiNhomTheoPB_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        ' Runs on every close path, so the owner hears about each close, not only OK or Cancel.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, CStr(cboPhongBan.aaValueCode), CStr(cboMaPhi.aaValueCode), find)
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub S10F_BELTEVIK_ChiPhiNhomTheoPB_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)

        Catch ex As Exception
            ' Any error in loading or applying permissions closes the form, which still raises the
            ' finding event, reported the same way as a cancel.
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Shortcuts only fire when the button is enabled and visible, so permissions applied at
        ' load also govern Escape and Ctrl+N.
        If e.KeyCode = Keys.Escape AndAlso btnBoQua.Enabled And btnBoQua.Visible Then btnBoQua_Click(Nothing, Nothing)
        If e.KeyCode = Keys.N And e.Control AndAlso btnNhan.Enabled And btnNhan.Visible Then btnNhan_Click(Nothing, Nothing)
    End Sub
#End Region

#Region "Ham su dung"
    Private Sub LoadData()
        Try
            ' Default range runs from the 1st of the current month to now, e.g. opened on 17 March
            ' gives 1 March through the current moment.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
            Dim objDM As New S00C_DanhMuc(o, lg)
            Dim iRow As DataRow
            Dim dt As DataTable
            dt = objDM.GetCodeName_BoPhan()
            ' A blank Code/Name row at index 0 is selected, so the initial choice is an empty code
            ' rather than the first real entry.
            iRow = dt.NewRow
            iRow("Code") = ""
            iRow("Name") = ""
            dt.Rows.InsertAt(iRow, 0)
            cboPhongBan.aaDataSource = dt
            cboPhongBan.aaSelectIndex = 0
            dt = objDM.GetCodeName_ChiPhi()
            iRow = dt.NewRow
            iRow("Code") = ""
            iRow("Name") = ""
            dt.Rows.InsertAt(iRow, 0)
            cboMaPhi.aaDataSource = dt
            cboMaPhi.aaSelectIndex = 0
        Catch ex As Exception
            ' Failures surface in the Load handler's catch.
            Throw ex
        End Try
    End Sub
#End Region

End Class
