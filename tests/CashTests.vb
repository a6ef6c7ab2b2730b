''' <summary>
''' Cash, bank, expense and restaurant reports on tests/data/cash.sql: September 2025, openings from
''' August 2025. Cash TM in September: +500,000 -150,000 -80,000 +300,000 -120,000 (its opening may include
''' other data sets' TM documents, so only the moves are asserted); bank NH8A: 2,300,000 on 1/9, +700,000 -250,000.
''' Expenses: CP8A/BP8A 150,000, CP8B/BP8A 80,000, CP8A/BP8B 120,000, CP8B/BP8B 250,000.
''' Bills HD8-01 (2/9, clerk NV8A, waiter NV8C, KV8A, TM) 355,000; HD8-02 (2/9, NV8B, NV8C, KV8B, NH8A) 210,000;
''' HD8-03 (5/9, NV8A, NV8B, KV8B, TM) 110,000.
''' </summary>
Public Class CashTests
    Private Shared ReadOnly dDau As New Date(2025, 9, 1), dCuoi As New Date(2025, 9, 30)

    ''' <summary>Dong of the form's grid with node (group) rows marked by a leading "+".</summary>
    Private Shared Function Cay(ByVal f As Form, ByVal ParamArray cot As String()) As String()
        Dim g As C1.Win.C1FlexGrid.C1FlexGrid = Luoi(f)
        Return Dong(g, cot).Select(Function(s, i) If(g.Rows(g.Rows.Fixed + i).IsNode, "+", "") & s).ToArray()
    End Function

    ''' <summary>Cash book: receipts raise and payments lower the running balance from the opening balance; the
    ''' total row closes with opening + receipts - payments.</summary>
    <Fact>
    Public Sub SoQuyTienMat_SoDuLuyKe()
        Dim f As Form = MoBaoCao("S10F_BC_SoQuyTienMat", Chon(dDau, dCuoi))
        Dim g = Luoi(f)
        Dim dk As Decimal = CDec(DieuKhien(f, "txtTienDK").aaText)
        Assert.Equal({"T8-02|500000|0", "C8-02|0|150000", "C8-03|0|80000", "T8-03|300000|0", "C8-04|0|120000",
                      "TỔNG CỘNG:|800000|350000"}, Cay(f, "SoCT", "PSNo", "PSCo"))
        Dim du As Decimal = dk
        For r As Integer = 1 To g.Rows.Count - 2
            du += CDec(g(r, "PSNo")) - CDec(g(r, "PSCo"))
            Assert.Equal(du, CDec(g(r, "SoDu")))
        Next
        Assert.Equal(dk + 450000D, du)
        Assert.Equal(du, CDec(g(g.Rows.Count - 1, "SoDu")))
        f.Close()
    End Sub

    ''' <summary>Bank book of one account with the opening balance of its August documents; F6 switches account.</summary>
    <Fact>
    Public Sub SoQuyTienNH_TheoTaiKhoan_F6DoiTaiKhoan()
        Dim f As Form = MoBaoCao("S10F_BC_SoQuyTienNH", Chon(dDau, dCuoi, "cboHinhThuc", "NH8A"))
        Assert.Equal(2300000D, CDec(DieuKhien(f, "txtTienDK").aaText))
        Assert.Equal({"T8-12|700000|0|3000000", "C8-12|0|250000|2750000", "TỔNG CỘNG:|700000|250000|2750000"},
                     Cay(f, "SoCT", "PSNo", "PSCo", "SoDu"))
        Assert.Equal("NH8A", DieuKhien(f, "lblMaNH").Text)
        TimLai(f, Chon(dDau, dCuoi, "cboHinhThuc", "NH8B"))
        Assert.Equal(0D, CDec(DieuKhien(f, "txtTienDK").aaText))
        Assert.Equal({"T8-13|55000|0|55000", "TỔNG CỘNG:|55000|0|55000"}, Cay(f, "SoCT", "PSNo", "PSCo", "SoDu"))
        f.Close()
    End Sub

    ''' <summary>Expense vouchers by code, then one expense code alone.</summary>
    <Fact>
    Public Sub BKChungTuTheoMaPhi_TatCa_MotMaPhi()
        Dim f As Form = MoBaoCao("S10F_BC_BKChungTuTheoMaPhi", Chon(dDau, dCuoi))
        Assert.Equal({"CP8A|C8-02|150000", "CP8A|C8-04|120000", "CP8B|C8-12|250000", "CP8B|C8-03|80000", "|TỔNG CỘNG:|600000"},
                     Cay(f, "MaPhi", "SoCT", "TongTien"))
        TimLai(f, Chon(dDau, dCuoi, "cboMaPhi", "CP8A"))
        Assert.Equal({"CP8A|C8-02|150000", "CP8A|C8-04|120000", "|TỔNG CỘNG:|270000"}, Cay(f, "MaPhi", "SoCT", "TongTien"))
        f.Close()
    End Sub

    ''' <summary>Expenses per department with a subtotal per department, then one department and one code alone.</summary>
    <Fact>
    Public Sub ChiPhiNhomTheoPB_NhomPhongBan_MotPhongBan()
        Dim f As Form = MoBaoCao("S10F_BC_ChiPhiNhomTheoPB", Chon(dDau, dCuoi))
        Assert.Equal({"+|Phòng 8A|230000", "CP8A|Điện nước 8A|150000", "CP8B|Văn phòng phẩm 8B|80000",
                      "+|Phòng 8B|370000", "CP8A|Điện nước 8A|120000", "CP8B|Văn phòng phẩm 8B|250000", "TỔNG CỘNG:||600000"},
                     Cay(f, "MaPhi", "TenPhi", "ThanhTien"))
        TimLai(f, Chon(dDau, dCuoi, "cboPhongBan", "BP8B", "cboMaPhi", "CP8B"))
        Assert.Equal({"+|Phòng 8B|250000", "CP8B|Văn phòng phẩm 8B|250000", "TỔNG CỘNG:||250000"},
                     Cay(f, "MaPhi", "TenPhi", "ThanhTien"))
        f.Close()
    End Sub

    <Fact>
    Public Sub THChiPhiCuaDN_TongTheoMaPhi()
        Dim f As Form = MoBaoCao("S10F_BC_THChiPhiCuaDN", Chon(dDau, dCuoi))
        Assert.Equal({"CP8A|270000", "CP8B|330000", "TỔNG CỘNG:|600000"}, Cay(f, "MaPhi", "ThanhTien"))
        TimLai(f, Chon(dDau, dCuoi, "cboMaPhi", "CP8B"))
        Assert.Equal({"CP8B|330000", "TỔNG CỘNG:|330000"}, Cay(f, "MaPhi", "ThanhTien"))
        f.Close()
    End Sub

    ''' <summary>Restaurant sales in each grouping (clerk, waiter, area, payment type), then clerk and waiter filters.</summary>
    <Fact>
    Public Sub DoanhSoNhaHang_BonCachNhom()
        Dim f As Form = MoBaoCao("S10F_BCDoanhSoNhaHang", Chon(dDau, dCuoi, "radNVLapPhieu", True))
        Assert.Equal({"+NV8A - Thu ngân 8A|465000|20000|400000", "HD8-01|355000|20000|300000", "HD8-03|110000|0|100000",
                      "+NV8B - Nhân viên 8B|210000|0|200000", "HD8-02|210000|0|200000", "TỔNG CỘNG:|675000|20000|600000"},
                     Cay(f, "MaHD", "TongTien", "TienGio", "TienHang"))
        TimLai(f, Chon(dDau, dCuoi, "radNVPhucVu", True))
        Assert.Equal({"+NV8B - Nhân viên 8B||110000", "KV8B|HD8-03|110000", "+NV8C - Phục vụ 8C||565000",
                      "KV8A|HD8-01|355000", "KV8B|HD8-02|210000", "|TỔNG CỘNG:|675000"}, Cay(f, "KhuVuc", "MaHD", "TongTien"))
        TimLai(f, Chon(dDau, dCuoi, "radKhuVuc", True))
        Assert.Equal({"+Sân vườn 8A|355000", "HD8-01|355000", "+Tầng 8B|320000", "HD8-02|210000", "HD8-03|110000",
                      "TỔNG CỘNG:|675000"}, Cay(f, "MaHD", "TongTien"))
        TimLai(f, Chon(dDau, dCuoi, "radHinhThucTT", True))
        Assert.Equal({"+Ngân hàng 8A||210000", "KV8B|HD8-02|210000", "+Tiền mặt||465000", "KV8A|HD8-01|355000",
                      "KV8B|HD8-03|110000", "|TỔNG CỘNG:|675000"}, Cay(f, "KhuVuc", "MaHD", "TongTien"))
        TimLai(f, Chon(dDau, dCuoi, "radNVLapPhieu", True, "cboMaNV", "NV8A", "cboNVPhucVu", "NV8C"))
        Assert.Equal({"+NV8A - Thu ngân 8A|355000", "HD8-01|355000", "TỔNG CỘNG:|355000"}, Cay(f, "MaHD", "TongTien"))
        f.Close()
    End Sub

    ''' <summary>Restaurant summary: dish lines subtotalled per bill clerk and per bill (a bill's table discount, service
    ''' and time charge on its first line); then one clerk. (The form never subtotals CK, so CK is not read.)</summary>
    <Fact>
    Public Sub TongHopNhaHang_NhanVienVaHoaDon()
        Dim f As Form = MoBaoCao("S10F_BCTongHopNhaHang", Chon(dDau, dCuoi))
        Dim cot As String() = {"Nhom", "MaHD", "TenHang", "SoLuong", "CKTienHang", "CKBan", "PhucVu", "Total"}
        Assert.Equal({"+NV8A - Thu ngân 8A|||4|4000|0|15000|465000", "+|HD8-01||3|4000|0|15000|355000",
                      "NV8A - Thu ngân 8A|HD8-01|Lẩu 8A|2|4000|0|15000|245000", "NV8A - Thu ngân 8A|HD8-01|Gà 8B|1|0|0|0|110000",
                      "+|HD8-03||1|0|0|0|110000", "NV8A - Thu ngân 8A|HD8-03|Gà 8B|1|0|0|0|110000",
                      "+NV8B - Nhân viên 8B|||2|0|20000|10000|210000", "+|HD8-02||2|0|20000|10000|210000",
                      "NV8B - Nhân viên 8B|HD8-02|Lẩu 8A|2|0|20000|10000|210000"}, Cay(f, cot))
        TimLai(f, Chon(dDau, dCuoi, "cboMaNV", "NV8B"))
        Assert.Equal({"+NV8B - Nhân viên 8B|||2|0|20000|10000|210000", "+|HD8-02||2|0|20000|10000|210000",
                      "NV8B - Nhân viên 8B|HD8-02|Lẩu 8A|2|0|20000|10000|210000"}, Cay(f, cot))
        f.Close()
    End Sub

    ''' <summary>Returned dishes grouped by bill with quantity and amount subtotals; then one dish alone.</summary>
    <Fact>
    Public Sub TraMon_NhomTheoHoaDon_MotMon()
        Dim f As Form = MoBaoCao("S10F_BC_TraMon", Chon(dDau, dCuoi))
        Assert.Equal({"+HD8-01||2|200000", "HD8-01|TM8-01|1|100000", "HD8-01|TM8-02|1|100000", "+HD8-03||2|200000",
                      "HD8-03|TM8-03|2|200000", "|TỔNG CỘNG:|4|400000"}, Cay(f, "MaHD", "ID2", "SoLuong", "TongTien"))
        TimLai(f, Chon(dDau, dCuoi, "cboMaHang", "HH8B"))
        Assert.Equal({"+HD8-01||1|100000", "HD8-01|TM8-02|1|100000", "+HD8-03||2|200000", "HD8-03|TM8-03|2|200000",
                      "|TỔNG CỘNG:|3|300000"}, Cay(f, "MaHD", "ID2", "SoLuong", "TongTien"))
        f.Close()
    End Sub
End Class
