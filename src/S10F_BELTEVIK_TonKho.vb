' A dialog for choosing a date, a warehouse and an item, which reports the choice to its owner
' through aaEventFinding when it closes. On load it fills both combo boxes from S00C_DanhMuc
' lookups, each with a blank first row, then applies the language and permission settings from the
' security object. The find field carries the outcome: btnNhan sets it to 0, btnBoQua sets it to 1
' only if it is still 0, and every close raises the event with its current value.
Imports sg_Controls
Imports sg_Sercurity
Imports sys_ConData
Imports System.Data.SqlClient


Public Class S10F_BELTEVIK_TonKho
    ''' <summary>
    ''' Outcome code sent with the event; a nonzero value given to the four-argument constructor
    ''' survives btnBoQua, so a form built with 2 still reports 2.
    ''' </summary>
    Dim find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Dim strUser As String = ""
    Public Event aaEventFinding(ByVal DenNgay As Date, ByVal MaKho As String, ByVal TenKho As String, ByVal MaHang As String, ByVal bFind As Integer)

    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        Me.find = 0
        Me.Close()
    End Sub

    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        If Me.find = 0 Then Me.find = 1
        Me.Close()
    End Sub


    Private Sub S10F_BELTEVIK_TonKho_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        ' Raised from FormClosing, so listeners also get the selection when the window is closed
        ' from its title bar, in which case find is reported unchanged.
        RaiseEvent aaEventFinding(dtpDenNgay.aaValue, CStr(cboMaKho.aaValueCode), CStr(cboMaKho.aaValueName), CStr(cboMaHang.aaValueCode), Me.find)
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Creates its own security and data objects and uses language "v".
    ''' </summary>
    Sub New()
        InitializeComponent()
        Me.find = 0
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
    End Sub
    Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        InitializeComponent()
        Me.find = 0
        sec = objSec
        lg = strLang
        o = objData
    End Sub

    Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        InitializeComponent()
        Me.find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub
    Private Sub S10F_BELTEVIK_TonKho_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Call LoadData()
            Call sec.aaSet_Control(Me, lg)
            Call sec.aaSetPermission(Me)
        Catch ex As Exception
            ' Any failure while loading or applying permissions closes the dialog as cancelled.
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            btnBoQua_Click(Nothing, Nothing)

        End Try
    End Sub
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' The keys only act when the target button is enabled and visible, so keyboard
            ' shortcuts respect whatever the permission settings have hidden or disabled.
            If btnBoQua.Enabled And btnBoQua.Visible Then btnBoQua_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.N And e.Control Then
            If btnNhan.Enabled And btnNhan.Visible Then btnNhan_Click(Nothing, Nothing)
        End If
    End Sub
    Private Sub LoadData()
        Try
            dtpDenNgay.aaValue = Now
            Dim daT As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim dT As DataTable = daT.GetCodeName_KhoHang
            Dim drr As DataRow = dT.NewRow
            drr("Code") = ""
            drr("Name") = ""
            ' The blank row sits at index 0 and is selected, so by default the event sends empty
            ' codes.
            dT.Rows.InsertAt(drr, 0)
            cboMaKho.aaDataSource = dT
            cboMaKho.aaSelectIndex = 0
            Dim dt2 As DataTable = daT.GetCodeName_HangHoa_NVL
            Dim drr2 As DataRow = dt2.NewRow
            drr2("Code") = ""
            drr2("Name") = ""
            dt2.Rows.InsertAt(drr2, 0)
            cboMaHang.aaDataSource = dt2
            cboMaHang.aaSelectIndex = 0

        Catch ex As Exception
            ' Rethrown so the Load handler shows the message and closes the dialog through
            ' btnBoQua.
            Throw (ex)
        End Try
        
    End Sub
   
End Class
