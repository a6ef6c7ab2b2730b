' Shows a filter dialog for a sales-detail report, collecting a date range plus optional customer,
' warehouse and item codes. On load it sets the default dates, fills the three combos from lookup
' tables with an empty first row, then applies language and permission settings through the
' security object. Each close raises aaEventFinding, passing the current selections and the find
' flag. The flag records how the dialog ended: 0 after confirm, 1 after cancel.
Option Strict Off
Imports System.Data
Imports sys_ConData
Imports System
Imports System.Data.SqlClient
Imports sg_Sercurity.sg_Sercurity

Public Class S10F_BELTEVIK_ChiTietHangBanKhongGiaVon
#Region "Khai bao bien"
    ''' <summary>
    ''' Raised from FormClosing with the chosen filters; the last argument tells listeners whether
    ''' the dialog was confirmed or cancelled.
    ''' </summary>
    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, _
                                ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer)
    ''' <summary>
    ''' Outcome flag: the confirm button sets 0 and cancel sets 1 only when it is 0. A nonzero ifind
    ''' from the third constructor therefore survives a cancel, and closing by other means leaves
    ''' the value unchanged.
    ''' </summary>
    Dim find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Dim strUser As String = ""
#End Region

#Region "Khoi tao"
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

    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)

        InitializeComponent()
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub
#End Region

#Region "Su kien"

    Private Sub btnNhan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' Only a zero flag becomes 1, so a nonzero value passed at construction is kept.
        If find = 0 Then
            find = 1
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Every way of closing ends here, including the title-bar button, so listeners always receive
    ''' the current control values.
    ''' </summary>
    Private Sub S10F_BELTEVIK_ChiTietHangBanKhongGiaVon_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, cboMaKH.aaValueCode, cboMaKho.aaValueCode, cboMaHang.aaValueCode, find)
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub S10F_BELTEVIK_ChiTietHangBanKhongGiaVon_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)

        Catch ex As Exception
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            ' A load failure closes the form as a cancel, which raises the event with the cancel
            ' flag.
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape AndAlso btnBoQua.Enabled And btnBoQua.Visible Then
            btnBoQua_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.N And e.Control AndAlso btnNhan.Enabled And btnNhan.Visible Then
            btnNhan_Click(Nothing, Nothing)
        End If
    End Sub

#End Region

#Region "Thu tuc xu ly"
    Private Sub LoadData()
        Try
            ' The default range runs from the first day of the current month to now. For example,
            ' opened on the 17th it covers the 1st through the 17th.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now

            Dim o As New S00_DanhMuc.S00C_DanhMuc(Me.o, lg)
            Dim dt, dtrow As DataTable
            Dim r As DataRow
            dt = o.GetCodeName_KhachHang

            ' A row with empty Code and Name is inserted at index 0 and selected, so no customer
            ' is chosen at first. The warehouse and item lists below get the same treatment.
            r = dt.NewRow
            r.Item("Code") = ""
            r.Item("Name") = ""
            dt.Rows.InsertAt(r, 0)
            cboMaKH.aaDataSource = dt
            cboMaKH.aaSelectIndex = 0

            dtrow = o.GetCodeName_KhoHang
            r = dtrow.NewRow
            r.Item("Code") = ""
            r.Item("Name") = ""
            dtrow.Rows.InsertAt(r, 0)
            cboMaKho.aaDataSource = dtrow
            cboMaKho.aaSelectIndex = 0

            Dim dtr As DataTable
            Dim rr As DataRow
            dtr = o.GetCodeName_HangHoa

            rr = dtr.NewRow
            rr.Item("Code") = ""
            rr.Item("Name") = ""
            dtr.Rows.InsertAt(rr, 0)
            cboMaHang.aaDataSource = dtr
            cboMaHang.aaSelectIndex = 0
        Catch ex As Exception
            ' Rethrowing hands any lookup error to the Load handler's message box.
            Throw ex
        End Try
    End Sub

#End Region


End Class
