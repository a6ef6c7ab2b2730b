' Shows a filter dialog for a sales detail report: a date range and customer, warehouse and item
' pickers, each combo filled from a catalog lookup with a blank first row. Load fills the controls
' and then hands the form to the security object for language and permissions. Every close,
' whether by button, Escape, Ctrl+N, the window's close box or a load failure, goes through
' FormClosing. FormClosing raises aaEventFinding with the current selections and the find flag,
' where 0 means accept and 1 means skip.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Drawing

Imports sys_InheritsForm.Template_4
Imports sg_Sercurity.sg_Sercurity
Imports sys_ConData.sys_ConData
Imports sg_Controls
Imports sys_ExportExcel
Public Class S10F_BELTEVIK_ChiTietHangBanCoGiaVon
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        find = 0
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData()
    End Sub

    Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        find = 0
        sec = objSec
        lg = strLang
        o = objData
    End Sub

    'Khai báo thuộc tính của form
#Region "Khai báo thuộc tính và sự kiện"


    Private find As Integer
    ''' <summary>
    ''' ifind is the starting find value. Closing by the window's close box never changes find, so
    ''' the event reports this value in that case.
    ''' </summary>
    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub

#End Region

    'Truyền giá trị ra form cha
#Region "Truyền giá trị ra form cha"

    'find = 0: nhận // find = 1: bỏ qua
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer)
    ''' <summary>
    ''' Close triggers FormClosing, which reports find = 0 together with the chosen filters.
    ''' </summary>
    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' Only 0 becomes 1, so any other value passed to the constructor is kept and reported
        ' unchanged.
        If find = 0 Then
            find = 1
        End If
        Me.Close()
    End Sub

    Private Sub S10F_BELTEVIK_ChiTietHangBanCoGiaVon_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Cursor = Cursors.WaitCursor
        ' Runs on every close, so the parent gets the selections even when the user cancels and
        ' must check bFind.
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, cboMaKH.aaValueCode, cboMaKho.aaValueCode, cboMaHang.aaValueCode, find)
        Cursor = Cursors.Default
    End Sub

#End Region

    Dim strUser As String = ""

    Private sec As sg_Sercurity.sg_Sercurity
    Public lg As String = "v"
    Private o As sys_ConData.sys_ConData

#Region "Các sự kiện"

    Private Sub S10F_BELTEVIK_ChiTietHangBanCoGiaVon_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            ' Closing here still raises aaEventFinding, passed back as a cancel.
            MessageBox.Show(ex.Message)
            ' Calling the cancel handler closes the form during Load.
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Escape cancels and Ctrl+N accepts, but only while the matching button is enabled and
        ' visible.
        If (e.KeyCode = Keys.Escape And btnBoQua.Enabled And btnBoQua.Visible) Then btnBoQua_Click(Nothing, Nothing)
        If (e.KeyCode = Keys.N And e.Control And btnNhan.Enabled And btnNhan.Visible) Then btnNhan_Click(Nothing, Nothing)
    End Sub
#End Region

#Region "Các hàm"

    Private Sub LoadData()
        Try
            ' If today is the 15th, the range runs from the 1st of this month to the current date
            ' and time.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
            Dim MyData As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim rTong As DataRow
            Dim dtTEN As DataTable = MyData.GetCodeName_KhachHang()
            ' Each lookup table needs Code and Name columns. A blank row is inserted at index 0
            ' and selected, so the event reports an empty code unless the user picks an entry.
            rTong = dtTEN.NewRow
            rTong("Code") = ""
            rTong("Name") = ""
            dtTEN.Rows.InsertAt(rTong, 0)
            cboMaKH.aaDataSource = dtTEN
            cboMaKH.aaSelectIndex = 0


            Dim rTong2 As DataRow
            Dim dtTEN2 As DataTable = MyData.GetCodeName_KhoHang()
            rTong2 = dtTEN2.NewRow
            rTong2("Code") = ""
            rTong2("Name") = ""
            dtTEN2.Rows.InsertAt(rTong2, 0)
            cboMaKho.aaDataSource = dtTEN2
            cboMaKho.aaSelectIndex = 0

            Dim rTong3 As DataRow
            Dim dtTEN3 As DataTable = MyData.GetCodeName_HangHoa()
            rTong3 = dtTEN3.NewRow
            rTong3("Code") = ""
            rTong3("Name") = ""
            dtTEN3.Rows.InsertAt(rTong3, 0)
            cboMaHang.aaDataSource = dtTEN3
            cboMaHang.aaSelectIndex = 0
        Catch ex As Exception

            ' Rethrown so the Load handler shows the message and closes the form as a cancel.
            Throw ex
        End Try
    End Sub
#End Region
End Class
