Imports System.Globalization
Imports System.Reflection

''' <summary>
''' F8 (Excel export) and F9 (print preview) of the reports, opened as the launcher opens
''' them, over the whole of 2025 (every area's data set of tests/data), with the codes a dialog requires.
''' Criteria are "control=value;...": combos by code, num* by number, rad* checked.
''' </summary>
Public Class ExportTests
    ''' <summary>
    ''' Default criteria range used by Mo when no dates are given: the whole of 2025.
    ''' </summary>
    Private Shared ReadOnly dDau As New Date(2025, 1, 1), dCuoi As New Date(2025, 12, 31)
    ''' <summary>
    ''' Flags for reading the private instance fields of forms and dialogs by reflection.
    ''' </summary>
    Private Const BF As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>Opens the report; criteria on the form itself are set and searched with F6.</summary>
    Private Shared Function Mo(ByVal strForm As String, ByVal strTieuChi As String, Optional ByVal dTu As Date = Nothing, Optional ByVal dDen As Date = Nothing) As Form
        ' In a single-line If, both colon-separated statements belong to the Then. So dDen is
        ' replaced only when dTu is also missing; a caller passing just dTu leaves dDen as
        ' Nothing, which TieuChi then skips.
        If dTu = Nothing Then dTu = dDau : dDen = dCuoi
        Dim bHopThoai As Boolean = False, n As Integer = ThongBao.Count
        ' Splitting on both ';' and '=' yields a flat list of name/value pairs, which TieuChi
        ' walks two at a time. For example, "cboMaKho=K6A;cboMaHang=HH6A" becomes
        ' {"cboMaKho","K6A","cboMaHang","HH6A"}. An empty string gives an empty array and sets
        ' nothing.
        Dim ma As Object() = strTieuChi.Split({";"c, "="c}, StringSplitOptions.RemoveEmptyEntries)
        ' The callback runs only if a criteria dialog appears. It sets the criteria there before
        ' MoBaoCao presses Nhận, and the flag tells the code below that the form itself needs no
        ' criteria.
        Dim f As Form = MoBaoCao(strForm, Sub(d)
                                              bHopThoai = True
                                              TieuChi(d, dTu, dDen, ma)
                                          End Sub)
        Assert.Equal(n, ThongBao.Count)
        ' Reports without a dialog carry the criteria on the form. They are set there and searched
        ' with F6, and that search must raise no message box, since Bam returns Nothing when none
        ' appears.
        If Not bHopThoai Then
            TieuChi(f, dTu, dDen, ma)
            Assert.Null(Bam(NutBam(f, "btnF6")))
        End If
        Return f
    End Function

    ''' <summary>The report's result as the form keeps it for export and print (no total row).</summary>
    Private Shared Function KetQua(ByVal f As Form) As DataTable
        ' Reads the private dtDuLieu field. If the form has no such field, GetField returns
        ' Nothing and the call fails with a NullReferenceException rather than an assertion.
        Return CType(f.GetType().GetField("dtDuLieu", BF).GetValue(f), DataTable)
    End Function

    ''' <summary>
    ''' Returns the first open form matching the condition, or Nothing when none does.
    ''' </summary>
    Private Shared Function CuaSo(ByVal dieuKien As Func(Of Form, Boolean)) As Form
        Return Application.OpenForms.Cast(Of Form).FirstOrDefault(dieuKien)
    End Function

    ''' <summary>A value as the Excel stand-in shows it.</summary>
    Private Shared Function Chu(ByVal v As Object) As String
        ' A date with no time part is written as yyyy-MM-dd, otherwise with the time as well. The
        ' invariant culture keeps '.' as the decimal separator in numbers.
        If TypeOf v Is Date Then Return CDate(v).ToString(If(CDate(v).TimeOfDay.Ticks = 0, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"), CultureInfo.InvariantCulture)
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The sheet's rows, cells joined by |.</summary>
    Private Shared Function Dong(ByVal s As DataGridView) As String()
        ' Convert.ToString turns an empty cell (Nothing) into "", so empty cells still keep their
        ' place between the '|' separators.
        Return s.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) Convert.ToString(c.Value)))).ToArray()
    End Function

    Private Shared Function TenCongTy() As String
        Dim cs As String = Environment.GetEnvironmentVariable("S10_CONNECTION")
        If String.IsNullOrEmpty(cs) Then cs = "Server=127.0.0.1;Port=3310;Database=dbo;User ID=s10;Password=s10;CharSet=utf8mb4"
        Using cn As New MySqlConnector.MySqlConnection(cs)
            cn.Open()
            Return CStr(New MySqlConnector.MySqlCommand("SELECT CompanyName FROM S00T_CongTy LIMIT 1", cn).ExecuteScalar())
        End Using
    End Function

    ''' <summary>F8 and the sheet it shows: the company in A1, the headings in the result's column order, under
    ''' them every result row (STT, then the row from the next column), one of them holding strCo.</summary>
    Private Shared Function XuatExcel(ByVal f As Form, ByVal strCo As String) As String()
        Dim dt As DataTable = KetQua(f)
        ' Rows are required because F8 on an empty result opens no sheet at all (see
        ' F8_KhongCoDong_KhongMoExcel).
        Assert.True(dt.Rows.Count > 0, "no rows")
        Assert.Null(Bam(NutBam(f, "btnF8")))
        ' The sheet window is found by its title prefix, since it is a new form opened by F8.
        Dim w As Form = CuaSo(Function(x) x.Text.StartsWith("Excel - "))
        Assert.NotNull(w)
        Try
            Dim s() As String = Dong(CType(w.Controls("Sheet1"), DataGridView))
            Dim strCot As String = String.Join("|", dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
            ' The heading row may start with an extra STT column or directly with the result's
            ' column names, and cells after them are allowed. FindIndex gives -1 when neither
            ' matches.
            Dim h As Integer = Array.FindIndex(s, Function(x) x.StartsWith("STT|" & strCot) OrElse x.StartsWith(strCot))
            ' h must be above 0: row 0 holds the company name, so a heading found there or not
            ' found at all fails.
            Assert.True(h > 0, "headings " & strCot)
            Dim bSTT As Boolean = s(h).StartsWith("STT|" & strCot)
            ' Only forms named S10F_BC* are checked for the company in A1;
            ' S10F_ExportChiTietBanHang skips this check.
            If f.Name.StartsWith("S10F_BC") Then Assert.Equal(TenCongTy(), s(0).Split("|"c)(0))
            Dim mong As New List(Of String), thuc As New List(Of String)
            For i As Integer = 0 To dt.Rows.Count - 1
                ' The expected row is the running number, when the sheet has STT, followed by each
                ' value formatted by Chu. For example, i = 0 gives "1|NCC6A|…".
                mong.Add(If(bSTT, (i + 1) & "|", "") & String.Join("|", dt.Rows(i).ItemArray.Select(Function(v) Chu(v))))
                ' Data rows start right under the heading. Each sheet row is cut to the result's
                ' column count, plus one for STT, so extra cells to the right are ignored.
                thuc.Add(String.Join("|", s(h + 1 + i).Split("|"c).Take(dt.Columns.Count + If(bSTT, 1, 0))))
            Next
            Assert.Equal(mong, thuc)
            ' strCo must equal a whole cell of some data row; an empty strCo skips this check.
            If strCo <> "" Then Assert.Contains(strCo, thuc.SelectMany(Function(x) x.Split("|"c)))
            Return s
        Finally
            ' The sheet window is closed even when an assertion fails, so a later CuaSo search
            ' cannot find a leftover window.
            w.Close()
        End Try
    End Function

    ''' <summary>
    ''' Each case gives the form, its criteria and a code that must appear as a cell of the exported
    ''' rows.
    ''' </summary>
    <Theory>
    <InlineData("S10F_BCChiTietHangBanTheoNhomHang", "", "HH4A")>
    <InlineData("S10F_BCDoanhSoNhaHang", "", "HD8-01")>
    <InlineData("S10F_BCDoanhSoNhaHang", "radNVPhucVu=1", "HD8-02")>
    <InlineData("S10F_BCDoanhSoNhaHang", "radKhuVuc=1", "HD8-03")>
    <InlineData("S10F_BCDoanhSoNhaHang", "radHinhThucTT=1", "HD8-01")>
    <InlineData("S10F_BCDoanhThuNhomTheoNam", "numNam01=2025;numNam02=2025", "2025")>
    <InlineData("S10F_BCDoanhThuNhomTheoNgay", "", "2025-03-10")>
    <InlineData("S10F_BCDoanhThuNhomTheoThang", "numThang01=1;numNam01=2025;numThang02=12;numNam02=2025", "2025")>
    <InlineData("S10F_BCTongHopNhaHang", "", "HD8-02")>
    <InlineData("S10F_BC_BKChungTuTheoMaPhi", "", "C8-02")>
    <InlineData("S10F_BC_BanHangNhomTheoKH", "", "KH4A")>
    <InlineData("S10F_BC_ChiPhiNhomTheoPB", "", "CP8A")>
    <InlineData("S10F_BC_ChiTietBanHangPTLaiLo", "", "HH4A")>
    <InlineData("S10F_BC_ChiTietHangBanCoGiaVon", "", "HH4A")>
    <InlineData("S10F_BC_ChiTietHangBanKhongGiaVon", "", "HH4A")>
    <InlineData("S10F_BC_CongNoPhaiThuChiTiet", "cboMaKH=KH7A", "HD7-02")>
    <InlineData("S10F_BC_CongNoPhaiThuChoKH", "", "KH7A")>
    <InlineData("S10F_BC_CongNoPhaiThuTheoChungTu", "", "HD7-02")>
    <InlineData("S10F_BC_CongNoPhaiThuTheoNhomKH", "", "KH7A")>
    <InlineData("S10F_BC_CongNoPhaiTraChiTiet", "cboMaKH=NCC7A", "MH7-02")>
    <InlineData("S10F_BC_CongNoPhaiTraChoNCC", "", "NCC7A")>
    <InlineData("S10F_BC_CongNoPhaiTraTheoChungTu", "", "MH7-02")>
    <InlineData("S10F_BC_CongNoPhaiTraTheoNhomNCC", "", "NCC7A")>
    <InlineData("S10F_BC_CongNoTraGop", "", "HD7-04")>
    <InlineData("S10F_BC_DoanhSoTheoNVKD", "", "NV4A")>
    <InlineData("S10F_BC_KetQuaKinhDoanh", "", "01")>
    <InlineData("S10F_BC_NhapMuaNhomTheoNCC", "", "NCC6A")>
    <InlineData("S10F_BC_NhapXuatTon", "", "HH6A")>
    <InlineData("S10F_BC_NhatKyBanHang", "", "BH4-001")>
    <InlineData("S10F_BC_NhatKyMuaHang", "", "MH6-01")>
    <InlineData("S10F_BC_SoChiTietHangHoa", "", "HH6C")>
    <InlineData("S10F_BC_SoQuyTienMat", "cboHinhThuc=TM", "T8-02")>
    <InlineData("S10F_BC_SoQuyTienNH", "cboHinhThuc=NH8A", "T8-12")>
    <InlineData("S10F_BC_THChiPhiCuaDN", "", "CP8A")>
    <InlineData("S10F_BC_TheKho", "cboMaKho=K6A;cboMaHang=HH6A", "MH6-01")>
    <InlineData("S10F_BC_TinhHinhTH_DonHangBan", "", "DDH4-001")>
    <InlineData("S10F_BC_TinhHinhTH_DonHangMua", "", "DHM6-01")>
    <InlineData("S10F_BC_TonKho", "cboMaKho=K6A", "HH6A")>
    <InlineData("S10F_BC_TongHopHangNhapMua", "", "HH6C")>
    <InlineData("S10F_BC_TongHopHangXuatTraNCC", "", "HH6A")>
    <InlineData("S10F_BC_TongHopHangXuatTraTuKH", "", "HH5A")>
    <InlineData("S10F_BC_TraMon", "", "TM8-03")>
    <InlineData("S10F_ExportChiTietBanHang", "", "HD5-03")>
    Public Sub F8_XuatExcel_SheetCoDongBaoCao(ByVal strForm As String, ByVal strTieuChi As String, ByVal strCo As String)
        Dim f As Form = Mo(strForm, strTieuChi)
        Try
            XuatExcel(f, strCo)
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>Rules on a report of 3 rows: a line below the template's two data rows (a signature line added
    ''' to this test's copy of the template) moves down by the inserted row; each DataRow starts in column B.</summary>
    <Fact>
    Public Sub F8_QuyTac_ChenDongVaDongTuCotDau()
        ' The template is read from the build output folder, so the test edits only the copy the
        ' running forms load.
        Dim strMau As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BaoCao", "Excels", "S10F_BC_NhapMuaNhomTheoNCC.xls")
        Dim strGoc As String = File.ReadAllText(strMau)
        Dim f As Form = Mo("S10F_BC_NhapMuaNhomTheoNCC", "", New Date(2025, 5, 1), New Date(2025, 5, 31))
        Try
            ' The line is appended after the form opens but before F8, so the export reads the
            ' modified template.
            File.AppendAllText(strMau, "Người lập biểu" & vbLf)
            Assert.Equal(3, KetQua(f).Rows.Count)
            Dim s() As String = XuatExcel(f, "NCC6B")
            ' Data begins at sheet row 7. The first row holds STT 1, supplier NCC6A, its name, and
            ' then the item.
            Assert.Equal({"1", "NCC6A", "Nhà cung cấp 6A", "HH6A"}, s(7).Split("|"c).Take(4))
            ' The third row, at index 9, is numbered 3 and belongs to NCC6B.
            Assert.Equal("3|NCC6B", String.Join("|", s(9).Split("|"c).Take(2)))
            ' Eleven rows in all: the appended line lands at index 10, right after the three data
            ' rows, and nothing follows it.
            Assert.Equal(11, s.Length)
            Assert.Equal("Người lập biểu", s(10).Split("|"c)(0))
        Finally
            ' The template's original text is written back even on failure, so other tests see the
            ' unmodified file.
            File.WriteAllText(strMau, strGoc)
            f.Close()
        End Try
    End Sub

    ''' <summary>A range without rows: F8 opens no Excel.</summary>
    <Fact>
    Public Sub F8_KhongCoDong_KhongMoExcel()
        ' No data exists in January 2001, so the result is empty.
        Dim f As Form = Mo("S10F_BC_NhapMuaNhomTheoNCC", "", New Date(2001, 1, 1), New Date(2001, 1, 31))
        Try
            Assert.Equal(0, KetQua(f).Rows.Count)
            Assert.Null(Bam(NutBam(f, "btnF8")))
            Assert.Null(CuaSo(Function(x) x.Text.StartsWith("Excel - ")))
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>S10F_BCDoanhThuNgay saves the grid (headings, rows and total row) to the file its save dialog
    ''' names, answered here with a temporary file, and says where.</summary>
    <Fact>
    Public Sub F8_DoanhThuNgay_LuuVaoTepCuaHopThoai()
        Dim f As Form = Mo("S10F_BCDoanhThuNgay", "", New Date(2025, 3, 1), New Date(2025, 3, 31))
        ' A GUID in "N" format gives a unique temporary file name.
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "S10-" & Guid.NewGuid().ToString("N") & ".xls")
        ' The save dialog is modal and blocks the F8 click until it closes. This timer, which
        ' ticks inside the dialog's message loop, is what fills it in and confirms it.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ' The dialog's form is recognised by a private owner field holding
                               ' the SaveFileDialog. The ?. operator yields Nothing for forms
                               ' without that field, so they do not match.
                               Dim d As Form = CuaSo(Function(x) TypeOf x.GetType().GetField("owner", BF)?.GetValue(x) Is SaveFileDialog)
                               If d Is Nothing Then Return
                               ' The timer stops first so the same dialog is not filled in and
                               ' confirmed twice.
                               t.Stop()
                               Dim sf As Object = d.GetType().GetField("owner", BF).GetValue(d)
                               ' The file name is typed into the dialog's name box and confirmed
                               ' with its save button, both reached through private FileDialog
                               ' fields.
                               CType(GetType(FileDialog).GetField("fileNameComboBox", BF).GetValue(sf), Control).Text = strFile
                               CType(GetType(FileDialog).GetField("openSaveButton", BF).GetValue(sf), Button).PerformClick()
                           End Sub
        Try
            t.Start()
            ' The message box raised after saving must name the chosen file.
            Assert.Contains(strFile, Bam(NutBam(f, "btnF8")))
            Dim s As String() = File.ReadAllLines(strFile)
            ' Lines are tab-separated. Dropping the first field and keeping the next two must give
            ' exactly the heading, two dated rows and the total row, which has an empty STT.
            Assert.Equal({"STTu|NoiDung", "1|03/03/2025", "2|10/03/2025", "|TỔNG CỘNG:"}, s.Select(Function(x) String.Join("|", x.Split(ControlChars.Tab).Skip(1).Take(2))))
            ' The total row ends with the summed amount, written with two decimals.
            Assert.EndsWith("391200.00", s(3))
        Finally
            t.Dispose()
            File.Delete(strFile)
            f.Close()
        End Try
    End Sub

    ''' <summary>F9 and its preview: titled with the report, holding the result's rows (no total row).</summary>
    Private Shared Function XemIn(ByVal f As Form) As POSReport.frmReport
        Dim dt As DataTable = KetQua(f)
        Assert.True(dt.Rows.Count > 0, "no rows")
        Assert.Null(Bam(NutBam(f, "btnF9")))
        ' Single fails when no preview or more than one is open, which is why every F9 test closes
        ' its previews in Finally.
        Dim v As POSReport.frmReport = Application.OpenForms.OfType(Of POSReport.frmReport).Single()
        Assert.Equal(f.Name, v.Text)
        ' Result values are formatted with the preview's own aaDinhDang, and both sides are
        ' sorted. So the preview's row order does not matter, but it must hold exactly the
        ' result's rows, with no total row.
        Assert.Equal(dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(x) v.aaDinhDang(x)))).OrderBy(Function(x) x),
                     v.g.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))).OrderBy(Function(x) x))
        Return v
    End Function

    Private Shared Sub DongXemIn()
        ' ToList takes a copy, because closing a form removes it from OpenForms while the loop
        ' runs.
        For Each v As Form In Application.OpenForms.OfType(Of POSReport.frmReport).ToList()
            v.Close()
        Next
    End Sub

    ''' <summary>F9 of each report with a visible F9 (not S10F_BCDoanhThuNgay and the S10F_BCDoanhThuNhomTheo*
    ''' forms): the preview holds the rows and the criteria (the end date).</summary>
    <Theory>
    <InlineData("S10F_BCChiTietHangBanTheoNhomHang", "")>
    <InlineData("S10F_BCDoanhSoNhaHang", "")>
    <InlineData("S10F_BCTongHopNhaHang", "")>
    <InlineData("S10F_BC_BKChungTuTheoMaPhi", "")>
    <InlineData("S10F_BC_BanHangNhomTheoKH", "")>
    <InlineData("S10F_BC_ChiPhiNhomTheoPB", "")>
    <InlineData("S10F_BC_ChiTietBanHangPTLaiLo", "")>
    <InlineData("S10F_BC_ChiTietHangBanCoGiaVon", "")>
    <InlineData("S10F_BC_ChiTietHangBanKhongGiaVon", "")>
    <InlineData("S10F_BC_CongNoPhaiThuChiTiet", "cboMaKH=KH7A")>
    <InlineData("S10F_BC_CongNoPhaiThuChoKH", "")>
    <InlineData("S10F_BC_CongNoPhaiThuTheoChungTu", "")>
    <InlineData("S10F_BC_CongNoPhaiThuTheoNhomKH", "")>
    <InlineData("S10F_BC_CongNoPhaiTraChiTiet", "cboMaKH=NCC7A")>
    <InlineData("S10F_BC_CongNoPhaiTraChoNCC", "")>
    <InlineData("S10F_BC_CongNoPhaiTraTheoChungTu", "")>
    <InlineData("S10F_BC_CongNoPhaiTraTheoNhomNCC", "")>
    <InlineData("S10F_BC_CongNoTraGop", "")>
    <InlineData("S10F_BC_DoanhSoTheoNVKD", "")>
    <InlineData("S10F_BC_KetQuaKinhDoanh", "")>
    <InlineData("S10F_BC_NhapMuaNhomTheoNCC", "")>
    <InlineData("S10F_BC_NhapXuatTon", "")>
    <InlineData("S10F_BC_NhatKyBanHang", "")>
    <InlineData("S10F_BC_NhatKyMuaHang", "")>
    <InlineData("S10F_BC_SoChiTietHangHoa", "")>
    <InlineData("S10F_BC_SoQuyTienMat", "cboHinhThuc=TM")>
    <InlineData("S10F_BC_SoQuyTienNH", "cboHinhThuc=NH8A")>
    <InlineData("S10F_BC_THChiPhiCuaDN", "")>
    <InlineData("S10F_BC_TheKho", "cboMaKho=K6A;cboMaHang=HH6A")>
    <InlineData("S10F_BC_TinhHinhTH_DonHangBan", "")>
    <InlineData("S10F_BC_TinhHinhTH_DonHangMua", "")>
    <InlineData("S10F_BC_TonKho", "cboMaKho=K6A")>
    <InlineData("S10F_BC_TongHopHangNhapMua", "")>
    <InlineData("S10F_BC_TongHopHangXuatTraNCC", "")>
    <InlineData("S10F_BC_TongHopHangXuatTraTuKH", "")>
    <InlineData("S10F_BC_TraMon", "")>
    Public Sub F9_XemIn_CoDongVaTieuChi(ByVal strForm As String, ByVal strTieuChi As String)
        Dim f As Form = Mo(strForm, strTieuChi)
        Try
            ' With the default FormatDate of dd/MM/yyyy, the title must show the end date of the
            ' 2025 range.
            Assert.Contains("31/12/2025", XemIn(f).lblTieuDe.Text)
        Finally
            DongXemIn()
            f.Close()
        End Try
    End Sub

    ''' <summary>Dates and numbers of the preview follow S00T_ThamSo's FormatDate and FormatNumReport (changed
    ''' while the report opens, then restored).</summary>
    <Fact>
    Public Sub F9_DinhDangTheoThamSo()
        ' ChuanBi runs only once per run. Calling it before the UPDATE ensures the database build
        ' cannot happen later and overwrite the changed settings.
        ChuanBi()
        ' The CASE gives FormatDate the date pattern; every other selected name, here only
        ' FormatNumReport, gets the number pattern.
        ChayLenh("UPDATE S00T_ThamSo SET GiaTri = CASE TenThamSo WHEN 'FormatDate' THEN 'yyyy.MM.dd' ELSE '#,##0.000' END WHERE TenThamSo IN ('FormatDate', 'FormatNumReport')")
        Dim f As Form = Nothing
        Try
            f = Mo("S10F_BC_TonKho", "cboMaKho=K6A")
        Finally
            ' Both settings are restored right after opening, even if opening fails, so later
            ' tests see the default formats. The checks below expect the preview to keep the
            ' formats read while the form opened.
            ChayLenh("UPDATE S00T_ThamSo SET GiaTri = CASE TenThamSo WHEN 'FormatDate' THEN 'dd/MM/yyyy' ELSE '#,##0.##' END WHERE TenThamSo IN ('FormatDate', 'FormatNumReport')")
        End Try
        Try
            Dim v As POSReport.frmReport = XemIn(f)
            ' The end date must follow the changed pattern: 2025-12-31 is shown as 2025.12.31.
            Assert.Contains("DenNgay: 2025.12.31", v.lblTieuDe.Text)
            ' First row: item HH6A, quantity 9 shown as "9.000", and amount 990000 shown as
            ' "990,000.000" under #,##0.000.
            Assert.Equal({"HH6A", "9.000", "990,000.000"}, {v.g(0, 0).Value, v.g(v.g.Columns("SLTon").Index, 0).Value, v.g(v.g.Columns("TienTon").Index, 0).Value})
        Finally
            DongXemIn()
            f.Close()
        End Try
    End Sub
End Class
