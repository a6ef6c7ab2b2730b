Imports System.Reflection

''' <summary>
''' Drill-down on tests/data/drilldown.sql, November 2025: a double-click on a report row opens
''' the ledger / stock card of that partner / item or the document behind the row (lib/ChungTu windows),
''' and the stock count of S10F_BC_TonKho becomes receipt and issue lines.
''' </summary>
Public Class DrillDownTests
    Private Shared ReadOnly dDau As New Date(2025, 11, 1), dCuoi As New Date(2025, 11, 30)

    ''' <summary>Selects the (non-node) row whose column cot is gt, double-clicks the grid (a message box is
    ''' closed into ThongBao) and returns the one window this opened, or Nothing.</summary>
    Private Shared Function NhapDup(ByVal f As Form, ByVal cot As String, ByVal gt As String) As Form
        Dim g As C1.Win.C1FlexGrid.C1FlexGrid = Luoi(f)
        Dim truoc As Form() = Application.OpenForms.Cast(Of Form).ToArray()
        g.Row = Enumerable.Range(g.Rows.Fixed, g.Rows.Count - g.Rows.Fixed).First(Function(r) O2S(g(r, cot)) = gt AndAlso Not g.Rows(r).IsNode)
        ChayVaDongThongBao(Sub() GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g, {EventArgs.Empty}))
        Application.DoEvents()
        Return Application.OpenForms.Cast(Of Form).SingleOrDefault(Function(x) Not truoc.Contains(x))
    End Function

    Private Shared Sub DongMoi(ByVal truoc As Form())
        For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) Not truoc.Contains(x)).Reverse().ToArray()
            f.Close()
        Next
    End Sub

    ''' <summary>Opens the report, double-clicks each row SoCT = key and checks the document window's type
    ''' and lines (MaHang|MaKho|SoLuong) or, for a voucher without lines, its title and header.</summary>
    Private Shared Sub KiemTraChungTu(ByVal f As Form, ByVal ParamArray ct As Object())
        For i As Integer = 0 To ct.Length - 1 Step 3
            Dim w As Form = NhapDup(f, "SoCT", CStr(ct(i)))
            Try
                Assert.IsType(CType(ct(i + 1), Type), w)
                Dim cw As ChungTu.frmChungTu = CType(w, ChungTu.frmChungTu)
                Assert.Equal(CStr(ct(i)), cw.dtHeader.Rows(0)("ID1"))
                If cw.dtLines Is Nothing Then
                    Assert.Equal(CStr(ct(i + 2)), w.Text & "|" & Dong(cw.dtHeader, "HinhThuc", "SoTien")(0))
                Else
                    Assert.Equal(CType(ct(i + 2), String()), Dong(cw.dtLines, "MaHang", "MaKho", "SoLuong"))
                End If
            Finally
                w.Close()
            End Try
        Next
    End Sub

    ''' <summary>Receivables per customer and per customer group: the customer's row opens its ledger.</summary>
    <Fact>
    Public Sub CongNoPhaiThu_ChoKHVaTheoNhomKH_MoSoChiTietKH()
        Dim truoc As Form() = Application.OpenForms.Cast(Of Form).ToArray()
        Try
            For Each bc As String In {"S10F_BC_CongNoPhaiThuChoKH", "S10F_BC_CongNoPhaiThuTheoNhomKH"}
                Dim w As Form = NhapDup(MoBaoCao(bc, Chon(dDau, dCuoi, "cboMaKH", "KHDA")), "MaKH", "KHDA")
                Assert.Equal("S10F_BC_CongNoPhaiThuChiTiet", w.Name)
                Assert.Equal({"DBS-01|HDBH|450000|0", "DTC-01|TCN|0|200000", "TỔNG CỘNG:||450000|200000"}, Dong(w, "SoCT", "LoaiCT", "PSTang", "PSGiam"))
                w.Close()
            Next
        Finally
            DongMoi(truoc)
        End Try
    End Sub

    ''' <summary>Payables per supplier and per group: the supplier's row opens its ledger.</summary>
    <Fact>
    Public Sub CongNoPhaiTra_ChoNCCVaTheoNhomNCC_MoSoChiTietNCC()
        Dim truoc As Form() = Application.OpenForms.Cast(Of Form).ToArray()
        Try
            For Each bc As String In {"S10F_BC_CongNoPhaiTraChoNCC", "S10F_BC_CongNoPhaiTraTheoNhomNCC"}
                Dim w As Form = NhapDup(MoBaoCao(bc, Chon(dDau, dCuoi, "cboMaKH", "NCCDA")), "MaKH", "NCCDA")
                Assert.Equal("S10F_BC_CongNoPhaiTraChiTiet", w.Name)
                Assert.Equal({"DMH-01|HDMH|1100000|0", "DTN-01|TraHangNCC|0|110000", "DCC-01|CCN|0|500000", "TỔNG CỘNG:||1100000|610000"},
                             Dong(w, "SoCT", "LoaiCT", "PSTang", "PSGiam"))
                w.Close()
            Next
        Finally
            DongMoi(truoc)
        End Try
    End Sub

    ''' <summary>Customer ledger: the invoice opens the wholesale invoice, the receipt (cash) the cash receipt.</summary>
    <Fact>
    Public Sub CongNoPhaiThuChiTiet_MoHoaDonVaPhieuThu()
        Dim truoc As Form() = Application.OpenForms.Cast(Of Form).ToArray()
        Try
            KiemTraChungTu(MoBaoCao("S10F_BC_CongNoPhaiThuChiTiet", Chon(dDau, dCuoi, "cboMaKH", "KHDA")),
                           "DBS-01", GetType(S04_BanHang.S04F_HoaDonBanSi), {"HHDA|KDA|3"},
                           "DTC-01", GetType(S05T_ThuChiTien.S05F_PhieuThuTien), "Phiếu thu tiền mặt DTC-01|TM|200000")
        Finally
            DongMoi(truoc)
        End Try
    End Sub

    ''' <summary>Supplier ledger: purchase invoice, return to the supplier and the (bank) payment.</summary>
    <Fact>
    Public Sub CongNoPhaiTraChiTiet_MoHoaDonTraHangPhieuChi()
        Dim truoc As Form() = Application.OpenForms.Cast(Of Form).ToArray()
        Try
            KiemTraChungTu(MoBaoCao("S10F_BC_CongNoPhaiTraChiTiet", Chon(dDau, dCuoi, "cboMaKH", "NCCDA")),
                           "DMH-01", GetType(S03_MuaHang.S03F_HoaDonMuaHang), {"HHDA|KDA|10"},
                           "DTN-01", GetType(S03_MuaHang.S03F_PhieuTraHangNCC), {"HHDA|KDA|1"},
                           "DCC-01", GetType(S05T_ThuChiTien.S05F_PhieuChiTien), "Phiếu chi tiền gửi ngân hàng DCC-01|NHDA|500000")
        Finally
            DongMoi(truoc)
        End Try
    End Sub

    ''' <summary>The TỔNG CỘNG row of the sales journal, of both ledgers and of the reports whose row opens a
    ''' ledger or stock card opens nothing and shows no message.</summary>
    <Fact>
    Public Sub DongTongCong_KhongMoGiKhongBaoLoi()
        Dim truoc As Form() = Application.OpenForms.Cast(Of Form).ToArray()
        Try
            For Each k As String() In {({"S10F_BC_NhatKyBanHang", "cboMaKH", "KHDA", "SoPhieuNhap"}), ({"S10F_BC_CongNoPhaiThuChiTiet", "cboMaKH", "KHDA", "SoCT"}),
                                       ({"S10F_BC_CongNoPhaiTraChiTiet", "cboMaKH", "NCCDA", "SoCT"}), ({"S10F_BC_CongNoPhaiThuChoKH", "cboMaKH", "KHDA", "MaKH"}),
                                       ({"S10F_BC_CongNoPhaiThuTheoNhomKH", "cboMaKH", "KHDA", "MaKH"}), ({"S10F_BC_CongNoPhaiTraChoNCC", "cboMaKH", "NCCDA", "MaKH"}),
                                       ({"S10F_BC_CongNoPhaiTraTheoNhomNCC", "cboMaKH", "NCCDA", "MaKH"}), ({"S10F_BC_NhapXuatTon", "cboMaKho", "KDA", "MaHang"})}
                Dim f As Form = MoBaoCao(k(0), Chon(dDau, dCuoi, k(1), k(2)))
                Dim n As Integer = ThongBao.Count
                Assert.Null(NhapDup(f, k(3), "TỔNG CỘNG:"))
                Assert.Equal(n, ThongBao.Count)
            Next
        Finally
            DongMoi(truoc)
        End Try
    End Sub

    ''' <summary>Sales journal opens the wholesale invoice; purchase journal the invoice and the return.</summary>
    <Fact>
    Public Sub NhatKyBanHangVaMuaHang_MoHoaDon()
        Dim truoc As Form() = Application.OpenForms.Cast(Of Form).ToArray()
        Try
            Dim f As Form = MoBaoCao("S10F_BC_NhatKyBanHang", Chon(dDau, dCuoi, "cboMaKH", "KHDA"))
            Dim w As Form = NhapDup(f, "SoPhieuNhap", "DBS-01")
            Assert.IsType(Of S04_BanHang.S04F_HoaDonBanSi)(w)
            Assert.Equal({"HHDA|3|150000|450000"}, Dong(CType(w, ChungTu.frmChungTu).dtLines, "MaHang", "SoLuong", "DonGia", "ThanhTien"))
            w.Close()
            f = MoBaoCao("S10F_BC_NhatKyMuaHang", Chon(dDau, dCuoi, "cboMaKH", "NCCDA"))
            w = NhapDup(f, "SoPhieuNhap", "DMH-01")
            Assert.IsType(Of S03_MuaHang.S03F_HoaDonMuaHang)(w)
            Assert.Equal({"HHDA|10|100000|1000000"}, Dong(CType(w, ChungTu.frmChungTu).dtLines, "MaHang", "SoLuong", "DonGia", "ThanhTien"))
            w.Close()
            w = NhapDup(f, "SoPhieuNhap", "DTN-01")
            Assert.IsType(Of S03_MuaHang.S03F_PhieuTraHangNCC)(w)
            Assert.Equal({"HHDA|1|100000|100000"}, Dong(CType(w, ChungTu.frmChungTu).dtLines, "MaHang", "SoLuong", "DonGia", "ThanhTien"))
        Finally
            DongMoi(truoc)
        End Try
    End Sub

    ''' <summary>Stock card of HHDA in KDA: each of the seven document kinds opens its own window.</summary>
    <Fact>
    Public Sub TheKho_BayLoaiChungTu_MoDungCuaSo()
        Dim truoc As Form() = Application.OpenForms.Cast(Of Form).ToArray()
        Try
            KiemTraChungTu(MoBaoCao("S10F_BC_TheKho", Chon(dDau, dCuoi, "cboMaKho", "KDA", "cboMaHang", "HHDA")),
                           "DMH-01", GetType(S03_MuaHang.S03F_HoaDonMuaHang), {"HHDA|KDA|10"},
                           "DTN-01", GetType(S03_MuaHang.S03F_PhieuTraHangNCC), {"HHDA|KDA|1"},
                           "DPN-01", GetType(S01_Kho.S01F_PhieuNhapKho), {"HHDA|KDA|2", "HHDB|KDA|5"},
                           "DPX-01", GetType(S01_Kho.S01F_PhieuXuatKho), {"HHDA|KDA|1"},
                           "DPC-01", GetType(S01_Kho.S01F_PhieuChuyenKho), {"HHDA|KDA|2"},
                           "DBS-01", GetType(S04_BanHang.S04F_HoaDonBanSi), {"HHDA|KDA|3"},
                           "DBL-01", GetType(S04_BanHang.S04F_ChiTietHoaDonBan), {"HHDA|KDA|1"})
        Finally
            DongMoi(truoc)
        End Try
    End Sub

    ''' <summary>Stock in/out/balance: the item's row opens its stock card over all warehouses (the transfer
    ''' shows out of KDA and into KDB).</summary>
    <Fact>
    Public Sub NhapXuatTon_MoTheKhoCuaHang()
        Dim truoc As Form() = Application.OpenForms.Cast(Of Form).ToArray()
        Try
            Dim w As Form = NhapDup(MoBaoCao("S10F_BC_NhapXuatTon", Chon(dDau, dCuoi, "cboMaKho", "KDA")), "MaHang", "HHDA")
            Assert.Equal("S10F_BC_TheKho", w.Name)
            Assert.Equal({"DMH-01|KDA|10|0|10", "DTN-01|KDA|0|1|9", "DPN-01|KDA|2|0|11", "DPX-01|KDA|0|1|10", "DPC-01|KDB|2|0|12",
                          "DPC-01|KDA|0|2|10", "DBS-01|KDA|0|3|7", "DBL-01|KDA|0|1|6", "TỔNG CỘNG:||14|8|6"},
                         Dong(w, "SoCT", "MaKho", "SLNhap", "SLXuat", "SLTon"))
        Finally
            DongMoi(truoc)
        End Try
    End Sub

    ''' <summary>Stock count in KDA: HHDA counted 6 of 4 gives a receipt line of 2, HHDB counted 3 of 5 an
    ''' issue line of 2, both at the average cost on hand; the total row and a cleared count give none.</summary>
    <Fact>
    Public Sub TonKho_KiemKho_LapPhieuNhapVaXuat()
        Dim truoc As Form() = Application.OpenForms.Cast(Of Form).ToArray()
        Try
            Dim f As Form = MoBaoCao("S10F_BC_TonKho", Chon(dDau, dCuoi, "cboMaKho", "KDA"))
            Dim g As C1.Win.C1FlexGrid.C1FlexGrid = Luoi(f)
            Assert.Equal({"HHDA|4|400000", "HHDB|5|100000", "TỔNG CỘNG:|9|500000"}, Dong(g, "MaHang", "SLTon", "TienTon"))
            ' A count typed on the TỔNG CỘNG row gives it no difference, so it never becomes a line.
            Dim ghi As Action(Of Integer, String) = Sub(r, s)
                                                         Assert.True(g.StartEditing(r, g.Cols("SLKiemKho").Index))
                                                         Dim tb As TextBox = g.Controls.OfType(Of TextBox)().First()
                                                         tb.Text = s
                                                         tb.GetType().GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tb, {New KeyEventArgs(Keys.Enter)})
                                                     End Sub
            ghi(1, "6")
            ghi(2, "3")
            ghi(3, "5")
            Assert.Equal({"HHDA|6|2", "HHDB|3|-2", "TỔNG CỘNG:|5|"}, Dong(g, "MaHang", "SLKiemKho", "SLChenhLech"))
            For Each k As Object() In {({"lnkPhieuNhapKho", GetType(S01_Kho.S01F_PhieuNhapKho), "HHDA|KDA|2|100000|200000"}),
                                       ({"lnkPhieuXuatKho", GetType(S01_Kho.S01F_PhieuXuatKho), "HHDB|KDA|2|20000|40000"})}
                Dim lnk As LinkLabel = CType(DieuKhien(f, CStr(k(0))), LinkLabel)
                Dim mo As Form() = Application.OpenForms.Cast(Of Form).ToArray()
                lnk.GetType().GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lnk, {New LinkLabelLinkClickedEventArgs(lnk.Links(0))})
                Application.DoEvents()
                Dim w As Form = Application.OpenForms.Cast(Of Form).Single(Function(x) Not mo.Contains(x))
                Assert.IsType(CType(k(1), Type), w)
                Assert.Equal({CStr(k(2))}, Dong(CType(w, ChungTu.frmChungTu).dtLines, "MaHang", "MaKho", "SoLuong", "GiaVon", "ThanhTien"))
            Next
            ' A count cleared again clears its difference.
            ghi(1, "")
            Assert.Equal("HHDA||", Dong(g, "MaHang", "SLKiemKho", "SLChenhLech")(0))
        Finally
            DongMoi(truoc)
        End Try
    End Sub
End Class
