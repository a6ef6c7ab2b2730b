''' <summary>
''' A filter dialog that collects a date range, a warehouse code and an item code, then hands them
''' to its owner through the aaEventFinding event when the form closes. Load fills the dates and
''' fills both combo boxes, each list led by a blank entry. The find field travels with the event as
''' bFind. The accept button sets it to 0, and the cancel button changes 0 to 1. Keyboard shortcuts
''' route to the same button handlers.
''' </summary>
Public Class S10F_BELTEVIK_SoChiTietHangHoa
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer)
    ''' <summary>
    ''' Holds 0 after accept. Cancel turns 0 into 1 but leaves any other value from the third
    ''' constructor unchanged. Closing by other means passes whatever find holds.
    ''' </summary>
    Dim find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Private strUser As String = ""

    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' The check keeps a nonzero value given to the three-argument constructor, so an ifind of
        ' 2 stays 2.
        If find = 0 Then
            find = 1
        End If

        Me.Close()
    End Sub

    Private Sub S10F_BELTEVIK_SoChiTietHangHoa_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Cursor = Cursors.WaitCursor
        ' Raised from FormClosing, so every close, including the window's close box, reports the
        ' current values.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, CStr(cboMaKho.aaValueCode), CStr(cboMaHang.aaValueCode), find)
        Cursor = Cursors.Default
    End Sub

#Region " . AutoMethod . "
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        find = 0
        ' This constructor creates its own security and data objects instead of receiving them.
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


    Private Sub S10F_BELTEVIK_SoChiTietHangHoa_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadData()
            ' Security setup runs only after LoadData succeeds. Any exception shows its message
            ' and closes the form as a cancel.
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            btnBoQua_Click(Nothing, Nothing)
        End Try

    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            If btnBoQua.Enabled And btnBoQua.Visible Then
                btnBoQua_Click(Nothing, Nothing)
            End If

        End If

        ' Escape and Ctrl+N act only while the matching button is enabled and visible.
        If (e.KeyCode = Keys.N) And e.Control Then
            If btnNhan.Enabled And btnNhan.Visible Then
                btnNhan_Click(Nothing, Nothing)
            End If

        End If

    End Sub

    Private Sub LoadData()
        Try
            ' On 17 March, the range becomes 1 March through 17 March at the current time.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now

            Dim oObject As New S00_DanhMuc.S00C_DanhMuc(o, lg)

            Dim dt As DataTable = oObject.GetCodeName_KhoHang()
            ' The blank Code/Name row is inserted at index 0 and selected, so the combo starts on
            ' an empty code.
            Dim Rnull As DataRow = dt.NewRow()
            Rnull("Code") = "" : Rnull("Name") = "" : dt.Rows.InsertAt(Rnull, 0)

            cboMaKho.aaDataSource = dt : cboMaKho.aaSelectIndex = 0

            dt = oObject.GetCodeName_HangHoa_NVL()
            Rnull = dt.NewRow()
            Rnull("Code") = "" : Rnull("Name") = "" : dt.Rows.InsertAt(Rnull, 0)

            cboMaHang.aaDataSource = dt : cboMaHang.aaSelectIndex = 0
        Catch ex As Exception
            ' Rethrown to the Load handler, which shows the message and cancels.
            Throw ex

        End Try

    End Sub

End Class
