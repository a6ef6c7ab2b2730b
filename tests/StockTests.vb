''' <summary>
''' Purchase and stock reports on tests/data/stock.sql: May 2025, openings from April 2025.
''' Stock of the data: on 1/5 HH6A/K6A 8 (800,000), HH6B/K6A 20 (400,000); in May HH6A/K6A +5 bought
''' (600,000 with cost), -1 returned to the supplier (110,000), -3 moved to K6B (300,000); HH6A/K6B +3, -2 sold
''' (200,000); HH6B/K6A +10 bought (210,000), -4 issued (80,000), a cancelled transfer line of 5 ignored;
''' HH6C/K6B +10 bought (150,000), +2 received (30,000).
''' </summary>
Public Class StockTests
    Private Shared ReadOnly dDau As New Date(2025, 5, 1), dCuoi As New Date(2025, 5, 31)

    <Fact>
    Public Sub NhapMuaNhomTheoNCC_NhomTheoNCC_CoTongNhom()
        Dim f As Form = MoBaoCao("S10F_BC_NhapMuaNhomTheoNCC", Chon(dDau, dCuoi))
        Try
            Assert.Equal({"NCC6A||Nhà cung cấp 6A|15|700000", "NCC6A|HH6A|Cà phê 6|5|550000", "NCC6A|HH6C|Đường 6|10|150000",
                          "NCC6B||Nhà cung cấp 6B|10|210000", "NCC6B|HH6B|Sữa 6|10|210000", "|TỔNG CỘNG:||25|910000"},
                         Dong(f, "MaKH", "MaHang", "TenHang", "SoLuong", "ThanhTien"))
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>Returns to the supplier count negative; F6 with one supplier reloads: 820,000 - 121,000.</summary>
    <Fact>
    Public Sub NhatKyMuaHang_HoaDonVaTraHang_F6LocNCC()
        Dim f As Form = MoBaoCao("S10F_BC_NhatKyMuaHang", Chon(dDau, dCuoi))
        Try
            Dim cot As String() = {"SoPhieuNhap", "LoaiCT", "TienHang", "Thue", "ChiPhi", "TongTien"}
            Assert.Equal({"MH6-01|HDMH|700000|70000|50000|820000", "MH6-02|HDMH|210000|21000|0|231000",
                          "TN6-01|TraHangNCC|-110000|-11000|0|-121000", "TỔNG CỘNG:||800000|80000|50000|930000"}, Dong(f, cot))
            TimLai(f, Chon(dDau, dCuoi, "cboMaKH", "NCC6A"))
            Assert.Equal({"MH6-01|HDMH|700000|70000|50000|820000", "TN6-01|TraHangNCC|-110000|-11000|0|-121000",
                          "TỔNG CỘNG:||590000|59000|50000|699000"}, Dong(f, cot))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TongHopHangNhapMua_TheoMatHang_CoChiPhi()
        Dim f As Form = MoBaoCao("S10F_BC_TongHopHangNhapMua", Chon(dDau, dCuoi))
        Try
            Assert.Equal({"HH6A|5|110000|550000|50000|600000", "HH6B|10|21000|210000|0|210000", "HH6C|10|15000|150000|0|150000",
                          "TỔNG CỘNG:|25||910000|50000|960000"},
                         Dong(f, "MaHang", "SoLuong", "DonGia", "ThanhTien", "ChiPhi", "TongTien"))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TongHopHangXuatTraNCC_LocNCCVaKho()
        Dim f As Form = MoBaoCao("S10F_BC_TongHopHangXuatTraNCC", Chon(dDau, dCuoi, "cboMaKH", "NCC6A", "cboMaKho", "K6A"))
        Try
            Assert.Equal({"HH6A|Cà phê 6|1|110000", "TỔNG CỘNG:||1|110000"}, Dong(f, "MaHang", "TenHang", "SoLuong", "ThanhTien"))
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>Ordered against received through the invoices made on each order.</summary>
    <Fact>
    Public Sub TinhHinhTH_DonHangMua_DatVaThucHien()
        Dim f As Form = MoBaoCao("S10F_BC_TinhHinhTH_DonHangMua", Chon(dDau, dCuoi))
        Try
            Assert.Equal({"DHM6-01||Đơn 6A|06/05|18|1030000|15|700000", "DHM6-01|HH6A|Cà phê 6|06/05|8|880000|5|550000",
                          "DHM6-01|HH6C|Đường 6|06/05|10|150000|10|150000", "DHM6-02||Đơn 6B|12/05|10|210000|10|210000",
                          "DHM6-02|HH6B|Sữa 6|12/05|10|210000|10|210000", "|TỔNG CỘNG:|||28|1240000|25|910000"},
                         Dong(f, "MaDDH", "MaHang", "TenHang", "NgayGiao", "SLDat", "TienDat", "SLThucHien", "TienThucHien"))
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>All warehouses without transfers: in/out leave the transfer out, the closing stays (others'
    ''' items are skipped). F6 with K6A and transfers: the whole report with its total. A double-click on
    ''' an item opens its stock card over all warehouses.</summary>
    <Fact>
    Public Sub NhapXuatTon_NhomHang_CoCK_F6_MoTheKho()
        Dim f As Form = MoBaoCao("S10F_BC_NhapXuatTon", Chon(dDau, dCuoi, "chkCoCK", False))
        Dim fTheKho As Form = Nothing
        Try
            Dim cot As String() = {"MaNhom", "MaHang", "TenHang", "SLDK", "TienDK", "SLNhap", "TienNhap", "SLXuat", "TienXuat", "SLTon", "TienTon"}
            Assert.Equal({"NH6A||Đồ uống 6|28|1200000|15|810000|7|390000|36|1620000",
                          "NH6A|HH6A|Cà phê 6|8|800000|5|600000|3|310000|10|1090000", "NH6A|HH6B|Sữa 6|20|400000|10|210000|4|80000|26|530000",
                          "NH6B||Nguyên liệu 6|0|0|12|180000|0|0|12|180000", "NH6B|HH6C|Đường 6|0|0|12|180000|0|0|12|180000"},
                         Dong(f, cot).Where(Function(s) s.StartsWith("NH6")).ToArray())
            TimLai(f, Chon(dDau, dCuoi, "cboMaKho", "K6A", "chkCoCK", True))
            Dim g As C1.Win.C1FlexGrid.C1FlexGrid = Luoi(f)
            Assert.Equal({"NH6A||Đồ uống 6|28|1200000|15|810000|8|490000|35|1520000",
                          "NH6A|HH6A|Cà phê 6|8|800000|5|600000|4|410000|9|990000", "NH6A|HH6B|Sữa 6|20|400000|10|210000|4|80000|26|530000",
                          "|TỔNG CỘNG:||28|1200000|15|810000|8|490000|35|1520000"}, Dong(g, cot))
            g.Row = 2
            g.GetType().GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {EventArgs.Empty})
            Application.DoEvents()
            fTheKho = Application.OpenForms.Cast(Of Form).First(Function(x) x.Name = "S10F_BC_TheKho")
            Assert.Equal({"MH6-01|5|0|13", "TN6-01|0|1|12", "PCK6-01|3|0|15", "PCK6-01|0|3|12", "BH6-01|0|2|10", "TỔNG CỘNG:|8|6|10"},
                         Dong(fTheKho, "SoCT", "SLNhap", "SLXuat", "SLTon"))
        Finally
            If fTheKho IsNot Nothing Then fTheKho.Close()
            f.Close()
        End Try
    End Sub

    ''' <summary>Per item and warehouse: a receipt (PNK_HH) raises, an issue (PXK_HH) and a sale lower, a
    ''' transfer lowers K6A and raises K6B, a cancelled line moves nothing (no HH6B/K6B row).</summary>
    <Fact>
    Public Sub SoChiTietHangHoa_NhapXuatChuyenKho_DoiTonDungChieu()
        Dim f As Form = MoBaoCao("S10F_BC_SoChiTietHangHoa", Chon(dDau, dCuoi))
        Try
            Assert.Equal({"HH6A|K6A|8|800000|5|600000|4|410000|9|990000", "HH6A|K6B|0|0|3|300000|2|200000|1|100000",
                          "HH6B|K6A|20|400000|10|210000|4|80000|26|530000", "HH6C|K6B|0|0|12|180000|0|0|12|180000"},
                         Dong(f, "MaHang", "MaKho", "SLDK", "TienDK", "SLNhap", "TienNhap", "SLXuat", "TienXuat", "SLTon", "TienTon").Where(Function(s) s.StartsWith("HH6")).ToArray())
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>Opening quantity from the documents before the range (April: 10 opening - 2 issued = 8; from
    ''' 16/5 also May's +5 -1 = 12), then the running balance and the total row.</summary>
    <Fact>
    Public Sub TheKho_TonDauKyTuChungTuTruocKy_SoDuLuyKe()
        Dim f As Form = MoBaoCao("S10F_BC_TheKho", Chon(dDau, dCuoi, "cboMaKho", "K6A", "cboMaHang", "HH6A"))
        Try
            Assert.Equal(8D, CDec(DieuKhien(f, "txtDauKy").aaText))
            Dim cot As String() = {"SoCT", "LoaiCT", "SLNhap", "SLXuat", "SLTon"}
            Assert.Equal({"MH6-01|HDMH|5|0|13", "TN6-01|TraHangNCC|0|1|12", "PCK6-01|PCK|0|3|9", "TỔNG CỘNG:||5|4|9"}, Dong(f, cot))
            TimLai(f, Chon(New Date(2025, 5, 16), dCuoi, "cboMaKho", "K6A", "cboMaHang", "HH6A"))
            Assert.Equal(12D, CDec(DieuKhien(f, "txtDauKy").aaText))
            Assert.Equal({"PCK6-01|PCK|0|3|9", "TỔNG CỘNG:||0|3|9"}, Dong(f, cot))
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>Stock at 31/5 in K6A; a count typed into SLKiemKho gives SLChenhLech; F6 at 15/5 shows the
    ''' stock of that day.</summary>
    <Fact>
    Public Sub TonKho_TaiNgay_KiemKho()
        Dim f As Form = MoBaoCao("S10F_BC_TonKho", Chon(Nothing, dCuoi, "cboMaKho", "K6A"))
        Try
            Dim g As C1.Win.C1FlexGrid.C1FlexGrid = Luoi(f)
            Dim cot As String() = {"MaHang", "DVT", "SLTon", "TienTon", "SLKiemKho", "SLChenhLech"}
            Assert.Equal({"HH6A|kg|9|990000||", "HH6B|hộp|26|530000||", "TỔNG CỘNG:||35|1520000||"}, Dong(g, cot))
            Assert.True(g.StartEditing(1, g.Cols("SLKiemKho").Index, "7"c))
            Dim tb As TextBox = g.Controls.OfType(Of TextBox)().First()
            tb.GetType().GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(tb, {New KeyEventArgs(Keys.Enter)})
            Assert.Equal("HH6A|kg|9|990000|7|-2", Dong(g, cot)(0))
            TimLai(f, Chon(Nothing, New Date(2025, 5, 15), "cboMaKho", "", "cboMaHang", "HH6A"))
            Assert.Equal({"HH6A|kg|12|1290000||", "TỔNG CỘNG:||12|1290000||"}, Dong(f, cot))
        Finally
            f.Close()
        End Try
    End Sub
End Class
