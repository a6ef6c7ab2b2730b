''' <summary>
''' A filter dialog for a report: it collects a date range and optional customer, warehouse and item
''' codes, then hands them to its owner through aaEventFinding when the form closes. The
''' constructors set up the shared data, security and language objects and the initial find flag.
''' Load fills the three combos through LoadData and then applies language and permissions. The
''' buttons and shortcut keys only set find and close the form; FormClosing raises the event.
''' </summary>
Public Class S10F_BELTEVIK_BCChiTietHangBanTheoNhomHang
    Public Shadows Event aaEventFinding(ByVal TuNgay As Date, ByVal DenNgay As Date, _
                                        ByVal KhachHang As String, ByVal MaKho As String, ByVal MaHang As String, ByVal bFind As Integer)
    ''' <summary>
    ''' This is the flag passed as bFind. btnNhan sets it to 0, and btnBoQua sets it to 1 only when
    ''' it is 0, so a nonzero value preset by the ifind constructor survives. Closing the form any
    ''' other way passes whatever value it holds at that moment.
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

    ''' <summary>
    ''' Every close path reaches this handler, so the event always fires and subscribers must read
    ''' bFind to tell the outcomes apart. Each combo that is left untouched still has the blank
    ''' first row from LoadData selected.
    ''' </summary>
    Private Sub S10F_BELTEVIK_BCChiTietHangBanTheoNhomHang_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Cursor = Cursors.WaitCursor
        RaiseEvent aaEventFinding( _
            dtpTuNgay.aaValue, dtpDenNgay.aaValue, _
            CStr(cboMaKH.aaValueCode), CStr(cboMaKho.aaValueCode), CStr(cboMaHang.aaValueCode), find)
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' This constructor builds its own data and security objects with language "v". The other two
    ''' constructors reuse instances supplied by the caller.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        find = 0
        sec = New sg_Sercurity.sg_Sercurity
        lg = "v"
        o = New sys_ConData.sys_ConData
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub New(ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        find = 0
        sec = objSec
        lg = strLang
        o = objData
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub New(ByVal ifind As Integer, ByVal objData As sys_ConData.sys_ConData, ByVal objSec As sg_Sercurity.sg_Sercurity, ByVal strLang As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        find = ifind
        sec = objSec
        lg = strLang
        o = objData
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub S10F_BELTEVIK_BCChiTietHangBanTheoNhomHang_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Call LoadData()
            ' Language and permissions are applied only after LoadData has filled the controls.
            sec.aaSet_Control(Me, lg)
            sec.aaSetPermission(Me)
        Catch ex As Exception
            ' Any failure in loading data or applying language or permissions closes the form.
            ' This still raises aaEventFinding, with find marking the dialog as cancelled.
            MsgBox("Lỗi:" & ex.Message, MsgBoxStyle.OkOnly, "Thong Bao")
            btnBoQua_Click(Nothing, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Escape and Ctrl+N act only when the matching button is enabled and visible, so a button
    ''' disabled or hidden by permissions cannot be triggered from the keyboard.
    ''' </summary>
    Private Sub MyFrom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            If btnBoQua.Enabled And btnBoQua.Visible Then
                Call btnBoQua_Click(Nothing, Nothing)
            End If
        End If
        If e.KeyCode = Keys.N And e.Control Then
            If btnNhan.Enabled And btnNhan.Visible Then
                Call btnNhan_Click(Nothing, Nothing)
            End If
        End If
    End Sub
    Private Sub LoadData()
        Try
            ' The range defaults to the first day of the current month up to the current moment,
            ' time of day included.
            dtpTuNgay.aaValue = New Date(Now.Year, Now.Month, 1)
            dtpDenNgay.aaValue = Now()
            Dim myDanhMuc As New S00_DanhMuc.S00C_DanhMuc(o, lg)
            'Load CboKhachHang
            Dim datKH As DataTable
            datKH = myDanhMuc.GetCodeName_KhachHang
            Dim myRkh As DataRow
            ' A blank Code/Name row is inserted at index 0 and selected, so each filter starts
            ' unset. The same pattern repeats for warehouses and items, and each table must have
            ' Code and Name columns.
            myRkh = datKH.NewRow
            myRkh("Code") = ""
            myRkh("Name") = ""
            datKH.Rows.InsertAt(myRkh, 0)
            cboMaKH.aaDataSource = datKH
            cboMaKH.aaSelectIndex = 0
            'Load CboKho
            Dim datKho As DataTable
            datKho = myDanhMuc.GetCodeName_KhoHang
            Dim myRKho As DataRow
            myRKho = datKho.NewRow
            myRKho("Code") = ""
            myRKho("Name") = ""
            datKho.Rows.InsertAt(myRKho, 0)
            cboMaKho.aaDataSource = datKho
            cboMaKho.aaSelectIndex = 0
            'Load CboHangHoa
            Dim datHH As DataTable
            datHH = myDanhMuc.GetCodeName_HangHoa
            Dim myRHH As DataRow
            myRHH = datHH.NewRow
            myRHH("Code") = ""
            myRHH("Name") = ""
            datHH.Rows.InsertAt(myRHH, 0)
            cboMaHang.aaDataSource = datHH
            cboMaHang.aaSelectIndex = 0
        Catch ex As Exception
            ' Any failure propagates to the Load handler, which reports it and closes the form.
            Throw ex
        End Try
    End Sub

End Class
