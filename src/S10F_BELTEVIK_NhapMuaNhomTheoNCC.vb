' Shows a filter dialog where the user picks a date range and codes from three lookup lists, then
' returns those choices through the aaEventFinding event when the form closes. The find field
' carries the outcome: the accept button sets it to 0, the cancel path sets it to 1 only while it
' is still 0, and the FormClosing handler raises the event with whatever find holds. Load fills
' the lists before applying the security object's control and permission setup.
#Region "- Name Space -"
Imports System.Windows.Forms
Imports sys_InheritsForm.Template_4
Imports sg_Sercurity.sg_Sercurity
Imports S00_DanhMuc.S00C_DanhMuc
#End Region
Public Class S10F_BELTEVIK_NhapMuaNhomTheoNCC
    Inherits Template_4
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, _
                                            ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer)

    ''' <summary>
    ''' Result flag sent with the event: 0 after accept, otherwise the constructor's value, or 1
    ''' from cancel.
    ''' </summary>
    Dim find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Dim strUser As String = ""
#Region "- Form Event -"

    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub


    ''' <summary>
    ''' A nonzero find, as preset by the third constructor, is left unchanged, so only a 0 becomes
    ''' 1.
    ''' </summary>
    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        If find = 0 Then
            find = 1
        End If
        Me.Close()
    End Sub


    ''' <summary>
    ''' Runs on every close, including the window's own close box, so the event fires even when
    ''' neither button was pressed.
    ''' </summary>
    Private Sub S10F_BELTEVIK_NhapMuaNhomTheoNCC_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, cboMaKH.aaValueCode, _
                                        cboMaKho.aaValueCode, cboMaHang.aaValueCode, find)
        Me.Cursor = Cursors.Default
    End Sub
#End Region

#Region "- Init Class -"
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
    ''' Lets the caller preset find, which is what the event reports if the form closes without the
    ''' accept button.
    ''' </summary>
    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        InitializeComponent()

        find = ifind
        sec = objSec
        lg = strLang

        o = objData
    End Sub
#End Region

#Region "- Form Load -"

    Private Sub S10F_BELTEVIK_NhapMuaNhomTheoNCC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, Me.lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            btnBoQua_Click(Nothing, Nothing)
            Exit Sub
        End Try
    End Sub
#End Region

#Region "- My Form KeyDown -"

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape AndAlso btnBoQua.Enabled = True And btnBoQua.Visible = True Then
            btnBoQua_Click(Nothing, Nothing)
        End If

        If e.KeyCode = Keys.N And e.Control = True AndAlso btnNhan.Enabled = True And btnNhan.Visible = True Then
            btnNhan_Click(Nothing, Nothing)
        End If
    End Sub
#End Region

#Region "- Load Data -"

    Private Sub LoadData()
        Try
            ' The range runs from the first of the current month to now; on the 15th it covers the
            ' 1st through the 15th, with the end date keeping the current time.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now


            'Nha cung cap
            Dim c As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim dtNCC As DataTable = c.GetCodeName_NhaCungCap
            Dim row As DataRow = dtNCC.NewRow
            row("Code") = ""
            row("Name") = ""
            ' The blank Code/Name row at index 0 is selected below, so the list starts on an empty
            ' entry instead of the first record; the two lists below repeat this.
            dtNCC.Rows.InsertAt(row, 0)
            cboMaKH.aaDataSource = dtNCC
            cboMaKH.aaSelectIndex = 0

            'Kho hang
            Dim dtKho As DataTable = c.GetCodeName_KhoHang
            Dim row1 As DataRow = dtKho.NewRow
            row1("Code") = ""
            row1("Name") = ""
            dtKho.Rows.InsertAt(row1, 0)
            cboMaKho.aaDataSource = dtKho
            cboMaKho.aaSelectIndex = 0

            'Hang Hoa
            Dim dtHH As DataTable = c.GetCodeName_HangHoa_NVL
            Dim row2 As DataRow = dtHH.NewRow
            row2("Code") = ""
            row2("Name") = ""
            dtHH.Rows.InsertAt(row2, 0)
            cboMaHang.aaDataSource = dtHH
            cboMaHang.aaSelectIndex = 0
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

End Class
