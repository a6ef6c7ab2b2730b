''' <summary>
''' Sales reports on tests/data/sales.sql, January 2025: HD4-1 05/01 KH4A NV4A (HH4A 10 x 100,000 discount 50,000;
''' HH4C 5 x 200,000 discount2 20,000), HD4-2 12/01 KH4B NV4B in K4B (HH4A 4, HH4B 2; table discount 10,000),
''' HD4-3 20/01 retail KH4C (HH4D 3, service 10,000); HD4-4 01/02 lies outside. Return TH4-1 25/01 on HD4-1;
''' orders DDH4-001 (03/01, fulfilled by HD4-1 and HD4-4) and DDH4-002 (15/01, HD4-2).
''' </summary>
Public Class SalesTests
    ''' <summary>
    ''' The range covers January only, so HD4-4 dated 01/02 never reaches these reports, while
    ''' HD4-1, HD4-2, HD4-3 and the return TH4-1 of 25/01 all fall inside it.
    ''' </summary>
    Private Shared ReadOnly dDau As New Date(2025, 1, 1), dCuoi As New Date(2025, 1, 31)

    <Fact>
    Public Sub ChiTietHangBanTheoNhomHang_NhomChaNhomHang()
        ' a group without parent (N4H3) is its own parent; TienVon has the total only
        Assert.Equal({"|Nhóm hàng 4-3|3|240000|0||240000", "|Nhóm hàng 4-3|3|240000|0||240000", "HH4D|Hàng 4D|3|240000|0|150000|240000",
                      "|Nhóm cha 4|21|2500000|20000||2673000", "|Nhóm hàng 4-1|16|1500000|0||1595000",
                      "HH4A|Hàng 4A|14|1400000|0|840000|1485000", "HH4B|Hàng 4B|2|100000|0|60000|110000",
                      "|Nhóm hàng 4-2|5|1000000|20000||1078000", "HH4C|Hàng 4C|5|1000000|20000|750000|1078000",
                      "TỔNG CỘNG:||24|2740000|20000|1800000|2913000"},
                     Bang("S10F_BCChiTietHangBanTheoNhomHang", Chon(dDau, dCuoi), "MaHang", "TenHang", "SoLuong", "DoanhThu", "ChietKhau2", "TienVon", "TongTien"))
    End Sub

    <Fact>
    Public Sub BanHangNhomTheoKH_NhomKhachHang()
        ' A customer-group row adds up its customers and leaves DonGia blank: Nhóm khách 4A has 15
        ' + 6 = 21 units and 2,000,000 + 500,000 = 2,500,000. The TỔNG CỘNG row then adds both
        ' groups: 21 + 3 = 24 and 2,740,000.
        Assert.Equal({"|Nhóm khách 4A|21||2500000", "|Khách 4A|15||2000000", "HH4A|Hàng 4A|10|100000|1000000", "HH4C|Hàng 4C|5|200000|1000000",
                      "|Khách 4B|6||500000", "HH4A|Hàng 4A|4|100000|400000", "HH4B|Hàng 4B|2|50000|100000",
                      "|Nhóm khách 4B|3||240000", "|Khách 4C|3||240000", "HH4D|Hàng 4D|3|80000|240000", "TỔNG CỘNG:||24||2740000"},
                     Bang("S10F_BC_BanHangNhomTheoKH", Chon(dDau, dCuoi), "MaHang", "TenHang", "SoLuong", "DonGia", "ThanhTien"))
    End Sub

    ''' <summary>
    ''' TyLeLai is LaiGop / DoanhThu × 100, rounded to two places. For HH4A, DoanhThu is 1,400,000 -
    ''' 50,000 = 1,350,000, and 510,000 / 1,350,000 gives 37.78. For HH4C, 230,000 / 980,000 gives
    ''' 23.47. The total row leaves the rate blank.
    ''' </summary>
    <Fact>
    Public Sub ChiTietBanHangPTLaiLo_LaiGop()
        ' DoanhThu net of line discounts, LaiGop = DoanhThu - TienVon, TyLeLai in %
        Assert.Equal({"HH4A|14|1350000|840000|510000|37.78", "HH4B|2|100000|60000|40000|40", "HH4C|5|980000|750000|230000|23.47",
                      "HH4D|3|240000|150000|90000|37.5", "TỔNG CỘNG:|24|2670000|1800000|870000|"},
                     Bang("S10F_BC_ChiTietBanHangPTLaiLo", Chon(dDau, dCuoi), "MaHang", "SoLuong", "DoanhThu", "TienVon", "LaiGop", "TyLeLai"))
    End Sub

    <Fact>
    Public Sub ChiTietHangBanCoGiaVon_TheoNhomHang()
        ' GiaVon is the unit cost TienVon / SoLuong (HH4A 840,000 / 14 = 60,000) and is blank on
        ' group and total rows. TongTien is DoanhThu - ChietKhau + ThueGTGT, e.g. 1,400,000 -
        ' 50,000 + 135,000 = 1,485,000.
        Assert.Equal({"|Nhóm hàng 4-1|16|1500000|50000|145000|900000||1595000", "HH4A|Hàng 4A|14|1400000|50000|135000|840000|60000|1485000",
                      "HH4B|Hàng 4B|2|100000|0|10000|60000|30000|110000", "|Nhóm hàng 4-2|5|1000000|20000|98000|750000||1078000",
                      "HH4C|Hàng 4C|5|1000000|20000|98000|750000|150000|1078000", "|Nhóm hàng 4-3|3|240000|0|0|150000||240000",
                      "HH4D|Hàng 4D|3|240000|0|0|150000|50000|240000", "TỔNG CỘNG:||24|2740000|70000|243000|1800000||2913000"},
                     Bang("S10F_BC_ChiTietHangBanCoGiaVon", Chon(dDau, dCuoi), "MaHang", "TenHang", "SoLuong", "DoanhThu", "ChietKhau", "ThueGTGT", "TienVon", "GiaVon", "TongTien"))
    End Sub

    <Fact>
    Public Sub ChiTietHangBanKhongGiaVon_TheoMatHang()
        ' Line discounts and the second discount sit in separate columns, so HH4C's 20,000 shows
        ' only under ChietKhau2. Its TongTien is still reduced: 1,000,000 - 20,000 + 98,000 =
        ' 1,078,000.
        Assert.Equal({"HH4A|14|1400000|50000|0|135000|1485000", "HH4B|2|100000|0|0|10000|110000", "HH4C|5|1000000|0|20000|98000|1078000",
                      "HH4D|3|240000|0|0|0|240000", "TỔNG CỘNG:|24|2740000|50000|20000|243000|2913000"},
                     Bang("S10F_BC_ChiTietHangBanKhongGiaVon", Chon(dDau, dCuoi), "MaHang", "SoLuong", "DoanhThu", "ChietKhau", "ChietKhau2", "ThueGTGT", "TongTien"))
    End Sub

    ''' <summary>
    ''' BH4-001 has TienCK 70,000 = 50,000 + 20,000, and TongTien 2,000,000 - 70,000 + 193,000 =
    ''' 2,123,000. The retail bill BL4-001 has no SoHoaDon, and its 10,000 service charge is added
    ''' to its total.
    ''' </summary>
    <Fact>
    Public Sub NhatKyBanHang_MoiHoaDonMotDong()
        ' TienCK = line discounts + table discount
        Assert.Equal({"BH4-001|05/01|0004001|Khách 4A|2000000|70000|193000|0|2123000|HDBH", "BH4-002|12/01|0004002|Khách 4B|500000|10000|50000|0|540000|HDBH",
                      "BL4-001|20/01||Khách 4C|240000|0|0|10000|250000|HDBLe", "TỔNG CỘNG:||||2740000|80000|243000|10000|2913000|"},
                     Bang("S10F_BC_NhatKyBanHang", Chon(dDau, dCuoi), "SoPhieuNhap", "NgayCT", "SoHoaDon", "TenKH", "TienHang", "TienCK", "Thue", "PhiPhucVu", "TongTien", "LoaiCT"))
    End Sub

    <Fact>
    Public Sub DoanhSoTheoNVKD_F6ChonMotNhanVien()
        Dim cot As String() = {"MaNV", "TenNV", "ChiTieu", "DoanhSoBan", "DoanhSoThuc", "GiamTru", "TongCong"}
        ' The form stays open for the F6 step, so the Finally block closes it even when an
        ' assertion fails; otherwise later tests that inspect Application.OpenForms would still
        ' see it.
        Dim f As Form = MoBaoCao("S10F_BC_DoanhSoTheoNVKD", Chon(dDau, dCuoi))
        Try
            ' GiamTru = goods returned on the salesperson's invoices; TongCong = DoanhSoThuc - GiamTru
            Assert.Equal({"NV4A|Nhân viên 4A|5000000|2240000|2170000|100000|2070000", "NV4B|Nhân viên 4B|2000000|500000|490000|0|490000",
                          "TỔNG CỘNG:||7000000|2740000|2660000|100000|2560000"}, Dong(f, cot))
            ' Calls the form's protected OnKeyDown through reflection, which acts like pressing F6
            ' on the open report.
            f.GetType().GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {New KeyEventArgs(Keys.F6)})
            ' Pumps pending messages so the criteria dialog opened by F6 is shown before it is
            ' searched for.
            Application.DoEvents()
            ' First throws if no visible form named with this prefix is open, which fails the
            ' test.
            Dim dlg As Form = Application.OpenForms.Cast(Of Form)().First(Function(x) x.Visible AndAlso x.Name.StartsWith("S10F_BELTEVIK_"))
            TieuChi(dlg, dDau, dCuoi, "cboMaNV", "NV4B")
            ' Clicking btnNhan on the dialog reloads the report in f, so the next assertion reads
            ' f again rather than a new form.
            NutBam(dlg, "btnNhan").PerformClick()
            Application.DoEvents()
            Assert.Equal({"NV4B|Nhân viên 4B|2000000|500000|490000|0|490000", "TỔNG CỘNG:||2000000|500000|490000|0|490000"}, Dong(f, cot))
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>
    ''' An order row sums its items: DDH4-001 has 15 + 5 = 20 ordered and 10 + 5 = 15 delivered.
    ''' HH4A is only partly delivered within January.
    ''' </summary>
    <Fact>
    Public Sub TinhHinhTH_DonHangBan_DatVaThucHien()
        ' HD4-4 (01/02) for DDH4-001 lies after the end date
        Assert.Equal({"DDH4-001||Đơn hàng 4A|10/01|20|2500000|15|2000000", "DDH4-001|HH4A|Hàng 4A|10/01|15|1500000|10|1000000",
                      "DDH4-001|HH4C|Hàng 4C|10/01|5|1000000|5|1000000", "DDH4-002||Đơn hàng 4B|25/01|6|300000|2|100000",
                      "DDH4-002|HH4B|Hàng 4B|25/01|6|300000|2|100000", "|TỔNG CỘNG:|||26|2800000|17|2100000"},
                     Bang("S10F_BC_TinhHinhTH_DonHangBan", Chon(dDau, dCuoi), "MaDDH", "MaHang", "TenHang", "NgayGiao", "SLDat", "TienDat", "SLThucHien", "TienThucHien"))
    End Sub

    ''' <summary>
    ''' Each assertion narrows a report through one filter control passed to Chon and reads back
    ''' only a few columns.
    ''' </summary>
    <Fact>
    Public Sub Loc_MotKhachHang_Kho_MatHang_NhomKH_SoHoaDon()
        ' With only KH4A, HH4A keeps just HD4-1's 10 units. Its TongTien drops from 1,485,000 to
        ' 1,045,000.
        Assert.Equal({"HH4A|10|1045000", "HH4C|5|1078000", "TỔNG CỘNG:|15|2123000"},
                     Bang("S10F_BC_ChiTietHangBanKhongGiaVon", Chon(dDau, dCuoi, "cboMaKH", "KH4A"), "MaHang", "SoLuong", "TongTien"))
        ' K4B holds only HD4-2. LaiGop for HH4A is 400,000 - 4 × 60,000 = 160,000, using the unit
        ' cost from the unfiltered report.
        Assert.Equal({"HH4A|4|400000|160000", "HH4B|2|100000|40000", "TỔNG CỘNG:|6|500000|200000"},
                     Bang("S10F_BC_ChiTietBanHangPTLaiLo", Chon(dDau, dCuoi, "cboMaKho", "K4B"), "MaHang", "SoLuong", "DoanhThu", "LaiGop"))
        Assert.Equal({"|5|1078000", "HH4C|5|1078000", "TỔNG CỘNG:|5|1078000"},
                     Bang("S10F_BC_ChiTietHangBanCoGiaVon", Chon(dDau, dCuoi, "cboMaHang", "HH4C"), "MaHang", "SoLuong", "TongTien"))
        ' The filtered customer group still gives two blank-MaHang rows, one for the group and one
        ' for Khách 4C, before the item row.
        Assert.Equal({"|3|240000", "|3|240000", "HH4D|3|240000", "TỔNG CỘNG:|3|240000"},
                     Bang("S10F_BC_BanHangNhomTheoKH", Chon(dDau, dCuoi, "cboNhomKH", "N4KB"), "MaHang", "SoLuong", "ThanhTien"))
        Assert.Equal({"BH4-002|540000", "TỔNG CỘNG:|540000"},
                     Bang("S10F_BC_NhatKyBanHang", Chon(dDau, dCuoi, "txtSoHoaDon", "0004002"), "SoPhieuNhap", "TongTien"))
        Assert.Equal({"DDH4-002||6", "DDH4-002|HH4B|6", "|TỔNG CỘNG:|6"},
                     Bang("S10F_BC_TinhHinhTH_DonHangBan", Chon(dDau, dCuoi, "txtMaDDH", "DDH4-002"), "MaDDH", "MaHang", "SLDat"))
    End Sub

    <Fact>
    Public Sub NgayNgoaiKhoang_BiBoQua()
        ' 06/01-28/02: HD4-1 (05/01) out, HD4-4 (01/02) in
        Assert.Equal({"HH4A|11", "HH4B|2", "HH4D|3", "TỔNG CỘNG:|16"},
                     Bang("S10F_BC_ChiTietHangBanKhongGiaVon", Chon(New Date(2025, 1, 6), New Date(2025, 2, 28)), "MaHang", "SoLuong"))
        ' until 24/01: return TH4-1 (25/01) out
        Assert.Equal({"NV4A|0|2170000", "NV4B|0|490000", "TỔNG CỘNG:|0|2660000"},
                     Bang("S10F_BC_DoanhSoTheoNVKD", Chon(dDau, New Date(2025, 1, 24)), "MaNV", "GiamTru", "TongCong"))
        ' until 04/01: order DDH4-002 (15/01) out, invoice HD4-1 (05/01) not yet made
        Assert.Equal({"|20|0", "HH4A|15|0", "HH4C|5|0", "TỔNG CỘNG:|20|0"},
                     Bang("S10F_BC_TinhHinhTH_DonHangBan", Chon(dDau, New Date(2025, 1, 4)), "MaHang", "SLDat", "SLThucHien"))
    End Sub

    <Fact>
    Public Sub BoQua_DongBaoCao()
        ' Here the action given to MoBaoCao clicks btnBoQua on the criteria dialog instead of
        ' filling it in.
        MoBaoCao("S10F_BC_NhatKyBanHang", Sub(d) NutBam(d, "btnBoQua").PerformClick())
        ' After btnBoQua, no visible report form of that name may remain open.
        Assert.DoesNotContain(Application.OpenForms.Cast(Of Form)(), Function(x) x.Name = "S10F_BC_NhatKyBanHang" AndAlso x.Visible)
    End Sub
End Class
