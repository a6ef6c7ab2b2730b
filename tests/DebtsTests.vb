''' <summary>
''' Receivable and payable reports on tests/data/debts.sql, July 2025. KH7A: opening entry 1,000,000 and June
''' HD7-01 (500,000, 100,000 paid at sale) and receipt 300,000 -> opening 1,100,000; July HD7-02 800,000, return TH7-01
''' 50,000, receipt T7-02 200,000. KH7B: HD7-03 600,000 paid at sale. KH7C instalments: HD7-00 (June, 600,000) and HD7-04
''' (July, 1,200,000, deposit 200,000). NCC7A: opening 2,000,000, June MH7-01 1,000,000, payment 500,000 -> 2,500,000;
''' July MH7-02 1,500,000, return 100,000, payment 400,000. NCC7B: MH7-03 700,000 paid in full.
''' Other data sets' partners carry balances into July too, so reports over all partners are read for the 7 codes only.
''' </summary>
Public Class DebtsTests
    Private Shared ReadOnly dDau As New Date(2025, 7, 1), dCuoi As New Date(2025, 7, 31)

    ''' <summary>The opening balance comes from the documents before the range: moving the start past HD7-02 moves it in.</summary>
    <Fact>
    Public Sub PhaiThuChiTiet_SoDuDauKyVaCuoiKy()
        Dim f As Form = MoBaoCao("S10F_BC_CongNoPhaiThuChiTiet", Chon(dDau, dCuoi, "cboMaKH", "KH7A"))
        Try
            Assert.Equal({"HD7-02|HDBH|800000|0", "TH7-01|TraHangKH|0|50000", "T7-02|TKH|0|200000", "TỔNG CỘNG:||800000|250000"},
                         Dong(f, "SoCT", "LoaiCT", "PSTang", "PSGiam"))
            Assert.Equal({1100000D, 1650000D}, {CDec(DieuKhien(f, "txtDauKy").aaText), CDec(DieuKhien(f, "txtCuoiKy").aaText)})
            Assert.Equal("Khách 7A", DieuKhien(f, "lblTenKhach").Text)
            TimLai(f, Chon(New Date(2025, 7, 6), dCuoi, "cboMaKH", "KH7A"))
            Assert.Equal({"TH7-01|0|50000", "T7-02|0|200000", "TỔNG CỘNG:|0|250000"}, Dong(f, "SoCT", "PSTang", "PSGiam"))
            Assert.Equal({1900000D, 1650000D}, {CDec(DieuKhien(f, "txtDauKy").aaText), CDec(DieuKhien(f, "txtCuoiKy").aaText)})
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>Nhận with no customer shows "Bạn chưa chọn khách hàng" and keeps the dialog open.</summary>
    <Fact>
    Public Sub PhaiThuChiTiet_TuChoiKhachHangTrong()
        Dim bConMo As Boolean = False, strThongBao As String = Nothing
        Dim f As Form = MoBaoCao("S10F_BC_CongNoPhaiThuChiTiet",
            Sub(d)
                DieuKhien(d, "cboMaKH").aaValueCode = ""
                strThongBao = Bam(NutBam(d, "btnNhan"))
                bConMo = CType(d, Form).Visible
                TieuChi(d, dDau, dCuoi, "cboMaKH", "KH7B")
            End Sub)
        Try
            Assert.True(bConMo)
            Assert.Equal("Bạn chưa chọn khách hàng", strThongBao)
            Assert.Equal({"HD7-03|600000|600000", "TỔNG CỘNG:|600000|600000"}, Dong(f, "SoCT", "PSTang", "PSGiam"))
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>An invoice raises the balance (range up to 07/07) and the return and receipt after it lower it (F6, whole month).</summary>
    <Fact>
    Public Sub PhaiThuChoKH_HoaDonTangPhieuThuGiam()
        Dim cot As String() = {"MaKH", "TenKH", "DuDK", "PSTang", "PSGiam", "DuCK"}
        Dim f As Form = MoBaoCao("S10F_BC_CongNoPhaiThuChoKH", Chon(dDau, New Date(2025, 7, 7)))
        Try
            Assert.Equal({"KH7A|Khách 7A|1100000|800000|0|1900000", "KH7C|Khách 7C|300000|0|0|300000"},
                         Dong(f, cot).Where(Function(s) s.StartsWith("KH7")).ToArray())
            TimLai(f, Chon(dDau, dCuoi))
            Dim kq As String() = Dong(f, cot)
            Assert.Equal({"KH7A|Khách 7A|1100000|800000|250000|1650000", "KH7B|Khách 7B|0|600000|600000|0",
                          "KH7C|Khách 7C|300000|1200000|850000|650000"}, kq.Where(Function(s) s.StartsWith("KH7")).ToArray())
            Assert.StartsWith("TỔNG CỘNG:|", kq.Last())
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>HienthiHDdaTT 0 leaves out HD7-03 (paid at sale), 1 shows it; the voucher-number filter keeps one invoice.</summary>
    <Fact>
    Public Sub PhaiThuTheoChungTu_HoaDonDaThanhToan()
        Dim cot As String() = {"SoCT", "MaKH", "TongTien", "DaThu", "ConLai"}
        Assert.Equal({"HD7-02|KH7A|800000|250000|550000", "HD7-04|KH7C|1200000|750000|450000"},
                     Bang("S10F_BC_CongNoPhaiThuTheoChungTu", Chon(dDau, dCuoi), cot))
        Assert.Equal({"HD7-02|KH7A|800000|250000|550000", "HD7-03|KH7B|600000|600000|0", "HD7-04|KH7C|1200000|750000|450000"},
                     Bang("S10F_BC_CongNoPhaiThuTheoChungTu", Chon(dDau, dCuoi, "txtHienThiHD", "1"), cot))
        Assert.Equal({"HD7-04|KH7C|1200000|750000|450000"}, Bang("S10F_BC_CongNoPhaiThuTheoChungTu", Chon(dDau, dCuoi, "txtSoPhieu", "HD7-04"), cot))
    End Sub

    ''' <summary>"Hiển thị HD đã TT" takes digits only: x, 1, 2 and Backspace typed into it leave "1", and Nhận
    ''' shows the paid invoice with no message; left blank, Nhận leaves it out.</summary>
    <Fact>
    Public Sub PhaiThuTheoChungTu_OChiNhanSo()
        Dim strO As String = Nothing, n As Integer = ThongBao.Count
        Dim f As Form = MoBaoCao("S10F_BC_CongNoPhaiThuTheoChungTu",
            Sub(d)
                TieuChi(d, dDau, dCuoi)
                Dim o As Object = DieuKhien(d, "txtHienThiHD")
                o.aaText = ""
                Dim tb As TextBox = CType(o, Control).Controls.OfType(Of TextBox)().First()
                For Each ch As Char In "x12" & ControlChars.Back
                    tb.GetType().GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(tb, {Message.Create(tb.Handle, &H102, New IntPtr(AscW(ch)), IntPtr.Zero)})
                Next
                strO = o.aaText
            End Sub)
        Try
            Assert.Equal("1", strO)
            Assert.Equal(n, ThongBao.Count)
            Assert.Contains("HD7-03", Dong(f, "SoCT"))
            f.Close()
            ' Left blank, the field reads as 0: Nhận still delivers the criteria, without the paid invoice.
            f = MoBaoCao("S10F_BC_CongNoPhaiThuTheoChungTu", Chon(dDau, dCuoi, "txtHienThiHD", ""))
            Assert.DoesNotContain("HD7-03", Dong(f, "SoCT"))
            Assert.Equal(n, ThongBao.Count)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PhaiThuTheoNhomKH_TongNhom()
        Assert.Equal({"|Nhóm 7A|1100000|1400000|850000|1650000", "KH7A|Khách 7A|1100000|800000|250000|1650000",
                      "KH7B|Khách 7B|0|600000|600000|0", "TỔNG CỘNG:||1100000|1400000|850000|1650000"},
                     Bang("S10F_BC_CongNoPhaiThuTheoNhomKH", Chon(dDau, dCuoi, "cboNhomKH", "N7A"), "MaKH", "TenKH", "DuDK", "PSTang", "PSGiam", "DuCK"))
    End Sub

    <Fact>
    Public Sub PhaiTraChiTiet_SoDuDauKyVaCuoiKy()
        Dim f As Form = MoBaoCao("S10F_BC_CongNoPhaiTraChiTiet", Chon(dDau, dCuoi, "cboMaKH", "NCC7A"))
        Try
            Assert.Equal({"MH7-02|HDMH|1500000|0", "TN7-01|TraHangNCC|0|100000", "C7-02|CKH|0|400000", "TỔNG CỘNG:||1500000|500000"},
                         Dong(f, "SoCT", "LoaiCT", "PSTang", "PSGiam"))
            Assert.Equal({2500000D, 3500000D}, {CDec(DieuKhien(f, "txtDauKy").aaText), CDec(DieuKhien(f, "txtCuoiKy").aaText)})
            Assert.Equal("Nhà cung cấp 7A", DieuKhien(f, "lblTenKhach").Text)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PhaiTraChoNCC_TungNhaCungCap()
        Dim kq As String() = Bang("S10F_BC_CongNoPhaiTraChoNCC", Chon(dDau, dCuoi), "MaKH", "DuDK", "PSTang", "PSGiam", "DuCK")
        Assert.Equal({"NCC7A|2500000|1500000|500000|3500000", "NCC7B|0|700000|700000|0"}, kq.Where(Function(s) s.StartsWith("NCC7")).ToArray())
        Assert.StartsWith("TỔNG CỘNG:|", kq.Last())
    End Sub

    ''' <summary>MH7-03 is paid in full and left out; MH7-02 owes 1,500,000 less its return and payment.</summary>
    <Fact>
    Public Sub PhaiTraTheoChungTu_ConLai()
        Assert.Equal({"MH7-02|NCC7A|1500000|500000|1000000"},
                     Bang("S10F_BC_CongNoPhaiTraTheoChungTu", Chon(dDau, dCuoi), "SoCT", "MaKH", "TongTien", "DaTra", "ConLai"))
    End Sub

    <Fact>
    Public Sub PhaiTraTheoNhomNCC_TongNhom()
        Assert.Equal({"|Nhóm 7A|2500000|1500000|500000|3500000", "NCC7A|Nhà cung cấp 7A|2500000|1500000|500000|3500000",
                      "TỔNG CỘNG:||2500000|1500000|500000|3500000"},
                     Bang("S10F_BC_CongNoPhaiTraTheoNhomNCC", Chon(dDau, dCuoi, "cboNhomKH", "N7A"), "MaKH", "TenKH", "DuDK", "PSTang", "PSGiam", "DuCK"))
    End Sub

    ''' <summary>HD7-00 (June) brings what was owed at 01/07; HD7-04 its amount and deposit; receipts by instalment number.</summary>
    <Fact>
    Public Sub TraGop_DaTraVaConLai()
        Assert.Equal({"KH7C|Khách 7C||300000|1200000|200000|300000|350000|650000",
                      "KH7C|Khách 7C|HD7-00|300000|0|0|0|100000|200000", "KH7C|Khách 7C|HD7-04|0|1200000|200000|300000|250000|450000",
                      "TỔNG CỘNG:|||300000|1200000|200000|300000|350000|650000"},
                     Bang("S10F_BC_CongNoTraGop", Chon(dDau, dCuoi, "cboMaKH", "KH7C"), "MaKH", "TenKH", "SoCT", "NoDK", "PSTang", "TienCoc", "Lan1", "Lan2", "ConLai"))
    End Sub
End Class
