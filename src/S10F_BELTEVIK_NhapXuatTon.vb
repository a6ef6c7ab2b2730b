' A filter dialog that collects a date range, a warehouse code, an item code and a checkbox flag,
' then reports them to the caller through aaEventFinding when the form closes. Load fills the date
' pickers and both combos, then applies language text and permissions through the security object.
' OK and Cancel only set find and close; the FormClosing handler raises the event with the
' selections and find. A load failure closes the form through the Cancel path.
Imports sg_Sercurity
Imports sys_ConData
Imports sg_Controls
Public Class S10F_BELTEVIK_NhapXuatTon
    '#Region "Khai bao bien"
    Private find As Integer             'Bien xac nhan nguoi su dung nhan nut find hay nut Bỏ qua
    Private sec As sg_Sercurity.sg_Sercurity    'Khai bao bien su dung Sercurity
    ''' <summary>
    ''' This object is handed to the catalog class in LoadData, so the lookup lists come from the
    ''' caller's data object, or from a new one under the parameterless constructor.
    ''' </summary>
    Private o As sys_ConData.sys_ConData
    Public lg As String = "v" 'Bien ngon ngu

#Region "Bien - Thu tuc su kien"
    '--- Khai bao bien su kien tu choi chon ---
    Private strUser As String = ""

#End Region

#Region "Khai bao su kien - Thu tuc su kien"
    ' ===================================================
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, _
                                ByVal MaKho As String, ByVal MaHang As String, ByVal CoCK As String, ByVal bFind As Integer)
    ' ====================================================
#End Region

#Region "Khai bao bien form"

    Private Sub btnNhan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        ' Zero marks confirmation, and the close that follows passes it to listeners through
        ' FormClosing.
        find = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' Only a zero becomes 1; a nonzero value preset through the ifind constructor is kept and
        ' reported as is.
        If find = 0 Then
            find = 1
        End If
        Me.Close()
    End Sub

#End Region

#Region "Khai bao su kien form"

    ''' <summary>
    ''' Runs on every close, including the window's close box, which reports find unchanged, so
    ''' listeners must check bFind.
    ''' </summary>
    Private Sub S10F_BELTEVIK_NhapXuatTon_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        Dim CoCK As Integer
        If chkCoCK.aaChecked = True Then
            CoCK = 1
        Else
            CoCK = 0
        End If
        ' CoCK is an Integer passed to a String parameter, so listeners receive "1" or "0".
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, cboMaKho.aaValueCode, cboMaHang.aaValueCode, CoCK, Me.find)
        Me.Cursor = Cursors.Default
    End Sub
#End Region

#Region "Cac ham khoi tao"
    Public Sub New()
        ' Khoi tao form
        InitializeComponent()
        find = 0
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
    End Sub

    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        ' Khoi tao form
        InitializeComponent()
        find = 0
        sec = objSec
        lg = strLang
        o = objData
    End Sub

    ''' <summary>
    ''' Lets the caller preset find, which FormClosing reports unless a button overwrites it.
    ''' </summary>
    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        ' Khoi tao form
        InitializeComponent()
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub

    Private Sub S10F_BELTEVIK_NhapXuatTon_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Call LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            ' This close still raises aaEventFinding through FormClosing, with find set as for
            ' Cancel.
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' The shortcuts call the same handlers as the buttons, but only while that button is
        ' enabled and visible, so permission settings also govern them.
        If e.KeyCode = Keys.Escape And btnBoQua.Enabled = True And btnBoQua.Visible = True Then
            btnBoQua_Click(Nothing, Nothing)
        End If

        If e.KeyCode = Keys.N And e.Control = True And btnNhan.Enabled = True And btnNhan.Visible = True Then
            btnNhan_Click(Nothing, Nothing)
        End If
    End Sub

#End Region

#Region "Cac thu tuc xu ly tren form"

    Private Sub LoadData() 'Hàm nạp dữ liệu cho các control trên form
        Try
            ' The default range runs from the first day of the current month to now; on 15 March
            ' it gives 1 March to 15 March, with the current time kept on the end date.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
            Dim obj1 As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim dtKho As DataTable = obj1.GetCodeName_KhoHang
            Dim myNewRow1 As DataRow
            myNewRow1 = dtKho.NewRow
            myNewRow1("Code") = ""
            myNewRow1("Name") = ""
            ' A blank row goes in at position 0 and is selected, so the combo opens with no
            ' warehouse chosen; the item list below gets the same treatment.
            dtKho.Rows.InsertAt(myNewRow1, 0)
            cboMaKho.aaDataSource = dtKho
            cboMaKho.aaSelectIndex = 0

            Dim dtHang As DataTable = obj1.GetCodeName_HangHoa_NVL
            Dim myNewRow As DataRow
            myNewRow = dtHang.NewRow
            myNewRow("Code") = ""
            myNewRow("Name") = ""
            dtHang.Rows.InsertAt(myNewRow, 0)
            cboMaHang.aaDataSource = dtHang
            cboMaHang.aaSelectIndex = 0
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

End Class
