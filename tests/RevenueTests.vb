''' <summary>
''' Revenue, customer returns, sales-line export and birthday reports on tests/data/revenue.sql.
''' March 2025: 03/03 HD5-01 (goods 200,000, discount 5,000, VAT 19,500, total 214,500) and restaurant bill HD5-02
''' (goods 100,000, table discount 10,000, time 20,000, service 5,000, VAT 10,000, total 125,000); 10/03 HD5-03
''' (50,000, discounts 3,000, VAT 4,700, total 51,700). Returns TH5-01 (HH5A 2) and TH5-02 (HH5B 1, HH5C 1).
''' Revenue columns: TienHang = goods + time, TienCK = line + table discounts.
''' </summary>
Public Class RevenueTests
    Private Shared ReadOnly dDau As New Date(2025, 3, 1), dCuoi As New Date(2025, 3, 31)

    <Fact>
    Public Sub DoanhThuNgay_MotDongMoiNgay_TongMoiCot_F6TimLai()
        Dim f As Form = MoBaoCao("S10F_BCDoanhThuNgay", Chon(dDau, dCuoi))
        Dim cot As String() = {"STTu", "NoiDung", "SoHoaDon", "TienHang", "TienThue", "TienCK", "PhiPhucVu", "TongTien"}
        Assert.Equal({"1|03/03/2025|2|320000|29500|15000|5000|339500", "2|10/03/2025|1|50000|4700|3000|0|51700",
                      "|TỔNG CỘNG:|3|370000|34200|18000|5000|391200"}, Dong(f, cot))
        ' F6 pressed while its dialog is still open brings that dialog forward: its Nhận reloads the report.
        NutBam(f, "btnF6").PerformClick()
        TimLai(f, Chon(New Date(2025, 3, 4), dCuoi))
        Assert.Equal({"1|10/03/2025|1|50000|4700|3000|0|51700", "|TỔNG CỘNG:|1|50000|4700|3000|0|51700"}, Dong(f, cot))
        f.Close()
    End Sub

    <Fact>
    Public Sub DoanhThuNhomTheoNgay_F6_TheoNgay_CoTong()
        Dim f As Form = MoBaoCao("S10F_BCDoanhThuNhomTheoNgay")
        TieuChi(f, dDau, dCuoi)
        NutBam(f, "btnF6").PerformClick()
        Assert.Equal({"03/03|320000|29500|15000|5000|339500", "10/03|50000|4700|3000|0|51700", "|370000|34200|18000|5000|391200"},
                     Dong(f, "Ngay", "TienHang", "TienThue", "TienCK", "PhiPhucVu", "TongTien"))
        f.Close()
    End Sub

    ''' <summary>Months 12/2030 - 1/2031 across the year end; the invoices of 30/11/2030 and 1/2/2031 stay out.</summary>
    <Fact>
    Public Sub DoanhThuNhomTheoThang_QuaCuoiNam()
        Dim f As Form = MoBaoCao("S10F_BCDoanhThuNhomTheoThang")
        DieuKhien(f, "numThang01").Value = 12 : DieuKhien(f, "numNam01").Value = 2030
        DieuKhien(f, "numThang02").Value = 1 : DieuKhien(f, "numNam02").Value = 2031
        NutBam(f, "btnF6").PerformClick()
        Assert.Equal({"12|2030|30000|3000|0|33000", "1|2031|50000|4500|5000|49500", "||80000|7500|5000|82500"},
                     Dong(f, "Thang", "Nam", "TienHang", "TienThue", "TienCK", "TongTien"))
        f.Close()
    End Sub

    <Fact>
    Public Sub DoanhThuNhomTheoNam_QuaCuoiNam()
        Dim f As Form = MoBaoCao("S10F_BCDoanhThuNhomTheoNam")
        DieuKhien(f, "numNam01").Value = 2030 : DieuKhien(f, "numNam02").Value = 2031
        NutBam(f, "btnF6").PerformClick()
        Assert.Equal({"2030|50000|5000|0|55000", "2031|60000|5500|5000|60500", "|110000|10500|5000|115500"},
                     Dong(f, "Nam", "TienHang", "TienThue", "TienCK", "TongTien"))
        f.Close()
    End Sub

    ''' <summary>Revenue 375,000 (goods, time, service); deductions 18,000 discounts + 95,000 returned goods;
    ''' cost 190,000 sold - 52,000 returned; expenses only the payment with an expense code (30,000).</summary>
    <Fact>
    Public Sub KetQuaKinhDoanh_CacChiTieu()
        Dim f As Form = MoBaoCao("S10F_BC_KetQuaKinhDoanh", Chon(dDau, dCuoi))
        Assert.Equal({"01|375000", "02|113000", "10|262000", "11|138000", "20|124000", "25|30000", "30|94000"}, Dong(f, "MaSo", "SoTien"))
        f.Close()
    End Sub

    <Fact>
    Public Sub TongHopHangXuatTraTuKH_NhomHang_TongNhom_LocKHKho()
        Dim f As Form = MoBaoCao("S10F_BC_TongHopHangXuatTraTuKH", Chon(dDau, dCuoi))
        Dim cot As String() = {"MaNhom", "MaHang", "TenHang", "SoLuong", "DoanhThu", "ThueGTGT", "TienVon", "TongTien"}
        Assert.Equal({"NH5A||Đồ uống 5|3|45000|4500|22000|49500", "NH5A|HH5A|Nước cam 5|2|20000|2000|12000|22000",
                      "NH5A|HH5B|Sinh tố 5|1|25000|2500|10000|27500", "NH5B||Món ăn 5|1|50000|5000|30000|55000",
                      "NH5B|HH5C|Cơm gà 5|1|50000|5000|30000|55000", "|TỔNG CỘNG:||4|95000|9500|52000|104500"}, Dong(f, cot))
        TimLai(f, Chon(dDau, dCuoi, "cboMaKH", "KH5B", "cboMaKho", "K5"))
        Assert.Equal({"NH5B||Món ăn 5|1|50000|5000|30000|55000", "NH5B|HH5C|Cơm gà 5|1|50000|5000|30000|55000",
                      "|TỔNG CỘNG:||1|50000|5000|30000|55000"}, Dong(f, cot))
        f.Close()
    End Sub

    <Fact>
    Public Sub ExportChiTietBanHang_F6_DongHoaDon()
        Dim f As Form = MoBaoCao("S10F_ExportChiTietBanHang")
        TieuChi(f, dDau, dCuoi)
        NutBam(f, "btnF6").PerformClick()
        Assert.Equal({"03/03|HD5-01|HH5A|10|104500", "03/03|HD5-01|HH5C|2|110000", "03/03|HD5-02|HH5B|4|110000", "10/03|HD5-03|HH5A|5|51700"},
                     Dong(f, "NgayCT", "SoCT", "MaHang", "SoLuong", "TongTien"))
        f.Close()
    End Sub

    ''' <summary>The launcher shows the reminder for next month (KH5N is born on the 15th of it).</summary>
    <Fact>
    Public Sub NhacNhoSinhNhat_Launcher_ThangSau()
        Dim f As Form = MoBaoCao("S10F_NhacNhoSinhNhat")
        Assert.NotNull(f)
        Dim d As Date = Date.Today.AddMonths(1)
        Assert.Equal(New Date(d.Year, d.Month, 1), CDate(DieuKhien(f, "dtpTuNgay").aaValue))
        Assert.Contains("KH5N", Dong(f, "MaKH"))
        f.Close()
    End Sub

    ''' <summary>Birthdays by day and month whatever the birth year: 20/12/2025 - 10/01/2026 takes KH5C (28/12/2001) and
    ''' KH5D (5/1/1970); F6 on 20/03 - 31/03 takes KH5B (31/3/1995) but neither KH5A (15/3) nor KH5E (1/4).</summary>
    <Fact>
    Public Sub NhacNhoSinhNhat_NgayThang_QuaCuoiNam_F6()
        KiemThu.ChuanBi()
        Dim f As New S10_BaoCao.S10F_NhacNhoSinhNhat(New sys_ConData.sys_ConData, New Date(2025, 12, 20), New Date(2026, 1, 10), "v")
        Assert.True(f.aaKiemTraDanhSachSinhNhat())
        f.Show()
        Application.DoEvents()
        Assert.Equal({"KH5C|28/12", "KH5D|05/01"}, Dong(f, "MaKH", "NgaySinh").Where(Function(s) s.StartsWith("KH5")).ToArray())
        TieuChi(f, New Date(2025, 3, 20), New Date(2025, 3, 31))
        NutBam(f, "btnF6").PerformClick()
        Assert.Equal({"KH5B"}, Dong(f, "MaKH").Where(Function(s) s.StartsWith("KH5")).ToArray())
        f.Close()
    End Sub
End Class
