' Collects the filter for a restaurant sales report: a date range, two employee codes and a
' grouping choice. It returns them through aaEventFinding, which is raised from FormClosing, so
' any way of closing the form reports the current selection. The accept and cancel buttons only
' set the find flag and close the form. On Load, LoadData fills the controls before sec applies
' language and permissions.
Imports sys_ConData.sys_ConData
Imports S00_DanhMuc.S00C_DanhMuc
Public Class S10F_BELTEVIK_BCDoanhSoNhaHang
#Region " Event Inherits "

    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal MaNV As String, ByVal NVPhucVu As String, ByVal Type As Integer, ByVal bFind As Integer)

    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        find = 0
        Me.Close()
    End Sub
    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' Only a 0 becomes 1 here. Any other value preset through the third constructor is kept.
        If find = 0 Then find = 1
        Me.Close()
    End Sub


    Private Sub S10F_BELTEVIK_BCDoanhSoNhaHang_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Cursor = Cursors.WaitCursor ' Chuyen con tro thanh hinh mui ten dang quay

        ' Stays 0 when no radio button is checked, the same value radNVLapPhieu gives.
        Dim Type As Integer = 0
        If Me.radNVLapPhieu.Checked Then
            Type = 0
        ElseIf Me.radNVPhucVu.Checked Then
            Type = 1
        ElseIf Me.radKhuVuc.Checked Then
            Type = 2
        ElseIf Me.radHinhThucTT.Checked Then
            Type = 3
        End If
        '---------------------------------------
        RaiseEvent aaEventFinding(Me.dtpTuNgay.aaValue, Me.dtpDenNgay.aaValue, CStr(Me.cboMaNV.aaValueCode), CStr(Me.cboNVPhucVu.aaValueCode), Type, Me.find)

        Me.Cursor = Cursors.Default ' Chuyen con tro thanh hinh mui ten binh thuong
    End Sub
#End Region
#Region "Khai bao bien"
    ''' <summary>
    ''' 0 after accept and 1 after cancel. FormClosing reads it when raising the event.
    ''' </summary>
    Private find As Integer
    Dim sec As sg_Sercurity.sg_Sercurity
    Public lg As String = "v"
    Dim o As sys_ConData.sys_ConData
    Private strUser As String = ""
#End Region

#Region "Phuong thuc dung"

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
    ''' Lets the caller preset find, which btnBoQua_Click overwrites only when it is 0.
    ''' </summary>
    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        InitializeComponent()
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub

#End Region

    Private Sub S10F_BELTEVIK_BCDoanhSoNhaHang_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' A load failure closes the form as a cancel, so listeners receive find = 1 unless it
            ' was preset.
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub

    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape AndAlso (Me.btnBoQua.Enabled And Me.btnBoQua.Visible) Then
            Me.btnBoQua_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.N And e.Control = True AndAlso (Me.btnNhan.Enabled And Me.btnNhan.Visible) Then
            Me.btnNhan_Click(Nothing, Nothing)
        End If
    End Sub
#Region "Nap ban dau"

    Private Sub LoadData()
        Try
            ' Defaults to the current month so far, for example from the 1st to the 17th when
            ' opened on the 17th.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now

            Dim objDanhMuc As New S00_DanhMuc.S00C_DanhMuc(Me.o, Me.lg)

            Dim dt As DataTable = objDanhMuc.GetCodeName_NhanVien
            Dim dr As DataRow = dt.NewRow
            dr("Code") = "" : dr("Name") = ""
            ' The blank row at index 0 acts as the empty choice for both employee lists.
            dt.Rows.InsertAt(dr, 0)

            cboMaNV.aaDataSource = dt
            cboMaNV.aaSelectIndex = 0

            ' Uses the same DataTable as cboMaNV, so this list also holds the blank row.
            cboNVPhucVu.aaDataSource = dt

        Catch ex As Exception
            ' Rethrown to the catch in the Load handler.
            Throw ex
        End Try
    End Sub

#End Region
End Class
