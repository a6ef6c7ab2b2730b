' A filter dialog that collects a date range, a customer, a document number and a goods item, and
' reports them through aaEventFinding when it closes. On load it sets the dates to the current
' month and fills both combo boxes from S00C_DanhMuc, each starting with a blank row. Nhan and
' BoQua set the find flag before closing. FormClosing then raises the event with the control
' values and that flag, so every close path reports to the listener.
Imports S00_DanhMuc
Public Class S10F_BELTEVIK_TinhHinhTH_DonHangBan
    Inherits sys_InheritsForm.Template_4

#Region "-----frm_S09F_BELTEVIK_ChungTu"
    Public Event aaEventFinding(ByVal TuNgay As Date, _
                                ByVal DenNgay As Date, _
                                ByVal KhachHang As String, _
                                ByVal SoPhieu As String, _
                                ByVal MaHang As String, _
                                ByVal bFind As Integer) 'bFind = 0: Nhan; bFind = 1: Boqua
    ''' <summary>
    ''' Sent as bFind: Nhan sets 0, and BoQua sets 1 only when it is still 0.
    ''' </summary>
    Private find As Integer
    Private sec As sg_Sercurity.sg_Sercurity
    Private o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Private strUser As String = ""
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
        ' This call is required by the Windows Form Designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.
        find = 0
        sec = objSec
        lg = strLang
        o = objData

    End Sub
    ''' <summary>
    ''' Lets the caller seed find; a non-zero seed survives BoQua unchanged.
    ''' </summary>
    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        find = ifind
        sec = objSec
        lg = strLang
        o = objData

    End Sub

    Private Sub S10F_BELTEVIK_TinhHinhTH_DonHangBan_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The combos are filled before sec.aaSet_Control and aaSetPermission act on the form's
            ' controls.
            Call LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            ' This close still raises aaEventFinding through FormClosing, marked as not confirmed.
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Escape and Ctrl+N act only while their button is both enabled and visible, matching what
        ' a click could do.
        If e.KeyCode = Keys.Escape AndAlso btnBoQua.Enabled And btnBoQua.Visible Then
            btnBoQua_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.N And e.Control Then
            If btnNhan.Enabled And btnNhan.Visible Then
                btnNhan_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub
    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' Example: find 0 becomes 1, while a seeded 2 stays 2.
        If find = 0 Then find = 1
        Me.Close()
    End Sub

    Private Sub S10F_BELTEVIK_TinhHinhTH_DonHangBan_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Any close raises the event, including one not made through either button. That leaves
        ' find unchanged, so with its starting 0 the close reports the same as Nhan.
        Me.Cursor = Cursors.WaitCursor
        RaiseEvent aaEventFinding(dtpTuNgay.aaValue, dtpDenNgay.aaValue, CStr(cboMaKH.aaValueCode), txtMaDDH.aaText, CStr(cboHangHoa.aaValueCode), find)
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub LoadData()
        Try
            ' Example: on 15 March, TuNgay becomes 1 March and DenNgay becomes the current date
            ' and time.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now
            Dim objDM As New S00C_DanhMuc(o, lg)
            Dim dt As DataTable
            Dim dr As DataRow
            Dim dt_Kho As DataTable
            Dim dr_Kho As DataRow

            ''KhachHang
            dt = objDM.GetCodeName_KhachHang
            ' A blank Code/Name row is inserted at index 0 and selected, so an untouched combo
            ' passes "" as its code.
            dr = dt.NewRow
            dr.Item("Code") = ""
            dr.Item("Name") = ""
            dt.Rows.InsertAt(dr, 0)
            cboMaKH.aaDataSource = dt
            cboMaKH.aaSelectIndex = 0

            ''MaHang
            dt_Kho = objDM.GetCodeName_HangHoa()
            dr_Kho = dt_Kho.NewRow
            dr_Kho.Item("Code") = ""
            dr_Kho.Item("Name") = ""
            dt_Kho.Rows.InsertAt(dr_Kho, 0)
            cboHangHoa.aaDataSource = dt_Kho
            cboHangHoa.aaSelectIndex = 0

        Catch ex As Exception
            ' The error is rethrown to the Load handler, which shows the message and closes the
            ' form.
            Throw ex

        End Try
    End Sub
#End Region

End Class
