' Shows a filter dialog for a receivables report grouped by customer group. It fills the date
' range and the customer and customer-group combos, then applies the language and permission
' settings. However it closes, FormClosing raises aaEventFinding with the chosen dates, both codes
' and the find flag. Nhận leaves find at 0, while Bỏ qua turns a zero into 1.
Imports sys_ConData
Imports sg_Sercurity.sg_Sercurity
Imports sg_Controls

Imports S00_DanhMuc.S00C_DanhMuc
Imports S10_BaoCao.S10C_Baocao
Public Class S10F_BELTEVIK_CongNoPhaiThuTheoNhomKH

    Public Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, ByVal KhachHang As String, ByVal NhomKH As String, ByVal bFind As Integer)
    '=========================================================================================
    Private Sub S10F_BELTEVIK_CongNoPhaiThuTheoNhomKH_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '--Them doan code ben duoi nay khi can kiem tra khi bam vao nut Dong
        Me.Cursor = Cursors.WaitCursor
        ' Closing with the window's close box skips both buttons, so find keeps its constructor
        ' value (0 by default), the same value Nhận sends.
        RaiseEvent aaEventFinding(Me.dtpTuNgay.aaValue, Me.dtpDenNgay.aaValue, Me.cboMaKH.aaValueCode, Me.cboNhomKH.aaValueCode, find)
        Me.Cursor = Cursors.Default
    End Sub
    '----------------------------------------
    Private Sub btnNhan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNhan.Click
        ' Setting find before Close matters because Close triggers FormClosing, which reads find
        ' when it raises the event.
        Me.find = 0
        Me.Close()
    End Sub
    '----------------------------------------
    Private Sub btnBoQua_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBoQua.Click
        ' A non-zero find passed to the third constructor is kept as it is, and only a zero
        ' becomes 1.
        If find = 0 Then find = 1
        Me.Close()
    End Sub
    '=========================================================================================
    Private find As Integer
    Private sec As sg_Sercurity.sg_Sercurity
    Dim o As sys_ConData.sys_ConData
    Public lg As String = "v"
    Private strUser As String = ""
    '----------------------------------------------
    Sub New()

        InitializeComponent()
        find = 0

        ' This constructor creates its own security and data objects and uses "v" as the language,
        ' instead of taking them from a caller.
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
    End Sub
    '-----------------------------------
    Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        InitializeComponent()
        find = 0
        sec = objSec
        lg = strLang
        o = objData
    End Sub
    Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        InitializeComponent()
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
    End Sub

    Private Sub S10F_BELTEVIK_CongNoPhaiThuTheoNhomKH_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Call LoadData()
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            ' Closing here still raises aaEventFinding, with find set to the cancel result as
            ' Bỏ qua would set it.
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            btnBoQua_Click(Nothing, Nothing)
        End Try
    End Sub
    '------------------------------------------------------
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Escape cancels only while Bỏ qua is enabled and visible, so permissions that hide the
        ' button also block the shortcut.
        If e.KeyCode = Windows.Forms.Keys.Escape AndAlso Me.btnBoQua.Enabled And Me.btnBoQua.Visible Then
            btnBoQua_Click(Nothing, Nothing)
        End If
        ' Ctrl+N accepts under the same enabled-and-visible rule for Nhận.
        If e.KeyCode = Windows.Forms.Keys.N And e.Control = True AndAlso Me.btnNhan.Enabled And Me.btnNhan.Visible Then
            btnNhan_Click(Nothing, Nothing)
        End If

    End Sub
    '--------------------------------------
    Private Sub LoadData()
        Try
            ' Called on the 15th of a month, this gives the 1st of that month through the current
            ' date and time.
            Me.dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            Me.dtpDenNgay.aaValue = Now

            Dim objTable As New S00_DanhMuc.S00C_DanhMuc(Me.o, Me.lg)
            Dim dtTable As DataTable
            Dim dtRow As DataRow
            '---Customer--
            dtTable = objTable.GetCodeName_KhachHang
            ' A blank Code/Name row is put at index 0 and selected, so neither filter starts with
            ' a real customer or group chosen.
            dtRow = dtTable.NewRow
            dtRow("Code") = ""
            dtRow("Name") = ""
            dtTable.Rows.InsertAt(dtRow, 0)
            Me.cboMaKH.aaDataSource = dtTable
            Me.cboMaKH.aaSelectIndex = 0

            '---NhomKH--
            dtTable = objTable.GetCodeName_NhomKH
            dtRow = dtTable.NewRow
            dtRow("Code") = ""
            dtRow("Name") = ""
            dtTable.Rows.InsertAt(dtRow, 0)
            Me.cboNhomKH.aaDataSource = dtTable
            Me.cboNhomKH.aaSelectIndex = 0

        Catch ex As Exception
            ' The error goes back to the Load handler, which shows it and closes the form as a
            ' cancel.
            Throw ex
        End Try
    End Sub

End Class
