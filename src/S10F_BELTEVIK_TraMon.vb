' Filter dialog: on load it sets a date range for the current month so far, fills customer,
' warehouse and goods combos that each start with a blank entry, and then applies language and
' permissions through the security object. Every close, whichever way it happens, raises
' aaEventFinding with both dates, the three selected codes and the find flag. The buttons only set
' find and then close, so the listener reads find to tell OK from cancel.
Imports sg_Sercurity.sg_Sercurity
Imports sys_ConData
Imports sys_Utility
Imports S00_DanhMuc.S00C_DanhMuc
Public Class S10F_BELTEVIK_TraMon
    Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As DateTime, ByVal KhachHang As String, ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer)
    ''' <summary>
    ''' Flag sent with the event. OK sets it to 0, and cancel sets it to 1 only while it is still 0,
    ''' so a nonzero value given to the four-argument constructor survives a cancel.
    ''' </summary>
    Dim find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"

    Dim strUser As String = ""
    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub
    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        If find = 0 Then find = 1
        Me.Close()

    End Sub
    Private Sub S10F_BELTEVIK_TraMon_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        ' This runs on every close path, including a failed load, so listeners must check the flag
        ' rather than assume a choice was made.
        RaiseEvent aaEventFinding(Me.dtpTuNgay.aaValue, Me.dtpDenNgay.aaValue, Me.cboMaKH.aaValueCode, Me.cboMaKho.aaValueCode, Me.cboMaHang.aaValueCode, find)
        Me.Cursor = Cursors.Default
    End Sub
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        find = 0
        sec = New sg_Sercurity.sg_Sercurity()

        ' Add any initialization after the InitializeComponent() call.
        lg = "v"
        o = New sys_ConData.sys_ConData
    End Sub
    ''' <summary>
    ''' Uses the caller's data, security and language objects instead of creating new ones.
    ''' </summary>
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        find = 0
        sec = objSec
        lg = strLang
        o = objData
    End Sub
    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub


    Private Sub S10F_BELTEVIK_TraMon_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)

        Catch ex As Exception
            ' After a load failure the message is shown and the form closes as a cancel, which
            ' still raises the event with whatever the controls hold.
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Escape acts as cancel and Ctrl+N acts as OK, each only while its button is enabled and
    ''' visible.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            If Me.btnBoQua.Enabled And Me.btnBoQua.Visible Then
                Me.btnBoQua_Click(Nothing, Nothing)
            End If
        End If
        If e.KeyCode = Keys.N And e.Control = True Then
            If Me.btnNhan.Enabled And Me.btnNhan.Visible Then
                Me.btnNhan_Click(Nothing, Nothing)
            End If
        End If

    End Sub

    Private Sub LoadData()
        Try

            ' On the 15th of a month, the range runs from midnight on the 1st to the current time
            ' on the 15th.
            Me.dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            Me.dtpDenNgay.aaValue = Now
            Dim objDM As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            Dim dtKH, dtKho, dtHangHoa As DataTable
            Dim drKH, drKho, drHangHoa As DataRow
            'Khách hàng
            dtKH = objDM.GetCodeName_KhachHang()
            ' The blank row is inserted at index 0 and selected, so each combo starts with an
            ' empty code. The lookup tables must have Code and Name columns.
            drKH = dtKH.NewRow
            drKH("Code") = ""
            drKH("Name") = ""
            dtKH.Rows.InsertAt(drKH, 0)
            Me.cboMaKH.aaDataSource = dtKH
            Me.cboMaKH.aaSelectIndex = 0

            'Kho hang
            dtKho = objDM.GetCodeName_KhoHang()
            drKho = dtKho.NewRow
            drKho("Code") = ""
            drKho("Name") = ""
            dtKho.Rows.InsertAt(drKho, 0)
            Me.cboMaKho.aaDataSource = dtKho
            Me.cboMaKho.aaSelectIndex = 0

            'Hàng hoá
            dtHangHoa = objDM.GetCodeName_HangHoa_ThanhPham
            drHangHoa = dtHangHoa.NewRow
            drHangHoa("Code") = ""
            drHangHoa("Name") = ""
            dtHangHoa.Rows.InsertAt(drHangHoa, 0)
            Me.cboMaHang.aaDataSource = dtHangHoa
            Me.cboMaHang.aaSelectIndex = 0
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


End Class
