' Shows a filter dialog for a date range and an optional cost code, and returns the choice to its
' caller through the aaEventFinding event. On load it sets the dates to the current month so far
' and fills the cost combo from the catalog, with a blank entry first. Every close goes through
' FormClosing, which raises the event with the find flag. btnNhan sets that flag to 0 and btnBoQua
' leaves it nonzero.
Imports sys_ConData.sys_ConData
Imports sg_Sercurity.sg_Sercurity
Imports sys_utility.Utility
Imports S00_DanhMuc
Public Class S10F_BELTEVIK_THChiPhiCuaDN


#Region "Khai bao bien"
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal MaPhi As String, ByVal bFind As Integer)
    ''' <summary>
    ''' Reported to the caller as bFind. The ifind constructor sets its starting value, and a close
    ''' by the title bar reports that value unchanged.
    ''' </summary>
    Dim find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Dim strUser As String = ""
#End Region

#Region "Click button"

    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        MyBase.Close()
    End Sub
    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' Only a zero flag is changed, so a nonzero starting value from the ifind constructor is
        ' kept.
        If find = 0 Then find = 1
        MyBase.Close()
    End Sub

#End Region

#Region "Sub va Funtion chi tiet"

    Private Sub S10F_BELTEVIK_THChiPhiCuaDN_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Me.Cursor = Cursors.WaitCursor
        ' Also runs when the window is closed from the title bar, so the caller always gets the
        ' current picker values and the current flag.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, CStr(cboMaPhi.aaValueCode), find)
        Me.Cursor = Cursors.Default

    End Sub
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        find = 0
        ' This constructor makes its own security and data objects instead of taking the caller's.
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
    End Sub
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        MyBase.New()
        InitializeComponent()
        find = 0
        sec = objSec
        lg = strLang
        o = objData
    End Sub
    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        MyBase.New()
        InitializeComponent()
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub
    Private Sub S10F_BELTEVIK_THChiPhiCuaDN_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            Me.LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            ' Closing here still raises aaEventFinding through FormClosing, with a nonzero
            ' find value so the filter counts as dismissed.
            MessageBox.Show(ex.Message)
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            If Me.btnBoQua.Enabled And Me.btnBoQua.Visible Then Me.btnBoQua_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.N And e.Control Then
            If Me.btnNhan.Enabled And Me.btnNhan.Visible Then Me.btnNhan_Click(Nothing, Nothing)
        End If
    End Sub
    Private Sub LoadData()
        Try
            ' For example, if the form is opened at 10:15 on the 20th, the range runs from the 1st
            ' of that month at midnight to the 20th at 10:15.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now

            Dim clsDM As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim dtCode As DataTable = clsDM.GetCodeName_ChiPhi
            Dim itemCode As DataRow = dtCode.NewRow
            itemCode("Code") = ""
            itemCode("Name") = ""
            ' The blank row at index 0 is selected below, so the default filter carries an empty
            ' cost code.
            dtCode.Rows.InsertAt(itemCode, 0)
            cboMaPhi.aaDataSource = dtCode
            cboMaPhi.aaSelectIndex = 0

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

 
End Class
