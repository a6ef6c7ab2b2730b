-- Sales report procedures. Parameters in the order the report forms add them; dates arrive as 'yyyyMMdd'.
-- A blank code means all. Lines are those of S04T_HoaDonBan/S04T_HoaDonBanCT (every LoaiCT) dated pTuNgay..pDenNgay.
-- Per item line: DoanhThu = ThanhTien (SoLuong*DonGia), TienVon = SoLuong*GiaVon,
-- TongTien = DoanhThu - ChietKhau - ChietKhau2 + ThueGTGT.

DROP PROCEDURE IF EXISTS S10S_BC_ChiTietHangBanTheoNhomHang;
DROP PROCEDURE IF EXISTS S10S_BC_BanHangNhomTheoKH;
DROP PROCEDURE IF EXISTS S10S_BC_ChiTietBanHangPTLaiLo;
DROP PROCEDURE IF EXISTS S10S_BC_ChiTietHangBanCoGiaVon;
DROP PROCEDURE IF EXISTS S10S_BC_ChiTietHangBanKhongGiaVon;
DROP PROCEDURE IF EXISTS S10S_BC_NhatKyBanHang;
DROP PROCEDURE IF EXISTS S10S_BC_DoanhSoTheoNVKD;
DROP PROCEDURE IF EXISTS S10S_BC_TinhHinhTH_DonHangBan;

-- items sold per item group under its parent group (a group without parent is its own parent);
-- cols 0-3 are the group keys the form subtotals on (g1, g3)
CREATE PROCEDURE S10S_BC_ChiTietHangBanTheoNhomHang(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pMaKho VARCHAR(50),
  pMaHang VARCHAR(50), pLang VARCHAR(10))
  SELECT IFNULL(nc.MaNhom, IFNULL(n.MaNhom, '')) AS MaNhomCha, IFNULL(nc.TenNhom, IFNULL(n.TenNhom, '')) AS TenNhomCha,
    IFNULL(n.MaNhom, '') AS MaNhom, IFNULL(n.TenNhom, '') AS TenNhom, c.MaHang, h.TenHang, h.DVT,
    SUM(c.SoLuong) AS SoLuong, IF(SUM(c.SoLuong) = 0, 0, ROUND(SUM(c.ThanhTien) / SUM(c.SoLuong), 2)) AS DonGia,
    SUM(c.ThanhTien) AS DoanhThu, SUM(c.ChietKhau) AS ChietKhau, SUM(c.ChietKhau2) AS ChietKhau2, SUM(c.ThueGTGT) AS ThueGTGT,
    SUM(c.SoLuong * c.GiaVon) AS TienVon, SUM(c.ThanhTien - c.ChietKhau - c.ChietKhau2 + c.ThueGTGT) AS TongTien
  FROM S04T_HoaDonBanCT c JOIN S04T_HoaDonBan d ON d.ID1 = c.ID1
  LEFT JOIN S00T_HangHoa h ON h.MaHang = c.MaHang LEFT JOIN S00T_NhomHang n ON n.MaNhom = h.MaNhom
  LEFT JOIN S00T_NhomHang nc ON nc.MaNhom = n.MaNhomCha
  WHERE d.NgayCT BETWEEN pTuNgay AND pDenNgay AND (pMaKH = '' OR d.MaKH = pMaKH)
    AND (pMaKho = '' OR c.MaKho = pMaKho) AND (pMaHang = '' OR c.MaHang = pMaHang)
  GROUP BY 1, 2, 3, 4, c.MaHang, h.TenHang, h.DVT
  ORDER BY 1, 3, c.MaHang;

-- items sold per customer under its customer group; cols 0-3 group keys, SoLuong col 7, ThanhTien col 9
CREATE PROCEDURE S10S_BC_BanHangNhomTheoKH(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pMaKho VARCHAR(50),
  pMaHang VARCHAR(50), pMaNhom VARCHAR(50), pLang VARCHAR(10))
  SELECT IFNULL(k.MaNhom, '') AS MaNhom, IFNULL(n.TenNhom, '') AS TenNhom, IFNULL(d.MaKH, '') AS MaKH,
    IFNULL(k.TenKH, '') AS TenKH, c.MaHang, h.TenHang, h.DVT, SUM(c.SoLuong) AS SoLuong,
    IF(SUM(c.SoLuong) = 0, 0, ROUND(SUM(c.ThanhTien) / SUM(c.SoLuong), 2)) AS DonGia, SUM(c.ThanhTien) AS ThanhTien
  FROM S04T_HoaDonBanCT c JOIN S04T_HoaDonBan d ON d.ID1 = c.ID1
  LEFT JOIN S00T_HangHoa h ON h.MaHang = c.MaHang LEFT JOIN S00T_KhachHang k ON k.MaKH = d.MaKH
  LEFT JOIN S00T_NhomKH n ON n.MaNhom = k.MaNhom
  WHERE d.NgayCT BETWEEN pTuNgay AND pDenNgay AND (pMaKH = '' OR d.MaKH = pMaKH)
    AND (pMaKho = '' OR c.MaKho = pMaKho) AND (pMaHang = '' OR c.MaHang = pMaHang) AND (pMaNhom = '' OR k.MaNhom = pMaNhom)
  GROUP BY 1, 2, 3, 4, c.MaHang, h.TenHang, h.DVT
  ORDER BY 1, 3, c.MaHang;

-- profit per item: DoanhThu net of line discounts, LaiGop = DoanhThu - TienVon, TyLeLai = LaiGop % of DoanhThu
CREATE PROCEDURE S10S_BC_ChiTietBanHangPTLaiLo(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pMaKho VARCHAR(50),
  pMaHang VARCHAR(50), pLang VARCHAR(10))
  SELECT MaHang, TenHang, DVT, SoLuong, IF(SoLuong = 0, 0, ROUND(DoanhThu / SoLuong, 2)) AS GiaBan, DoanhThu,
    IF(SoLuong = 0, 0, ROUND(TienVon / SoLuong, 2)) AS GiaVon, TienVon, DoanhThu - TienVon AS LaiGop,
    IF(DoanhThu = 0, 0, ROUND((DoanhThu - TienVon) * 100 / DoanhThu, 2)) AS TyLeLai
  FROM (SELECT c.MaHang, h.TenHang, h.DVT, SUM(c.SoLuong) AS SoLuong,
          SUM(c.ThanhTien - c.ChietKhau - c.ChietKhau2) AS DoanhThu, SUM(c.SoLuong * c.GiaVon) AS TienVon
        FROM S04T_HoaDonBanCT c JOIN S04T_HoaDonBan d ON d.ID1 = c.ID1 LEFT JOIN S00T_HangHoa h ON h.MaHang = c.MaHang
        WHERE d.NgayCT BETWEEN pTuNgay AND pDenNgay AND (pMaKH = '' OR d.MaKH = pMaKH)
          AND (pMaKho = '' OR c.MaKho = pMaKho) AND (pMaHang = '' OR c.MaHang = pMaHang)
        GROUP BY c.MaHang, h.TenHang, h.DVT) t
  ORDER BY MaHang;

-- items sold with cost per item group (group key col 0); ChietKhau = both line discounts; col 10 GiaVon not summed
CREATE PROCEDURE S10S_BC_ChiTietHangBanCoGiaVon(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pMaKho VARCHAR(50),
  pMaHang VARCHAR(50), pLang VARCHAR(10))
  SELECT IFNULL(n.MaNhom, '') AS MaNhom, IFNULL(n.TenNhom, '') AS TenNhom, c.MaHang, h.TenHang, h.DVT,
    SUM(c.SoLuong) AS SoLuong, SUM(c.ThanhTien) AS DoanhThu, SUM(c.ChietKhau + c.ChietKhau2) AS ChietKhau,
    SUM(c.ThueGTGT) AS ThueGTGT, SUM(c.SoLuong * c.GiaVon) AS TienVon,
    IF(SUM(c.SoLuong) = 0, 0, ROUND(SUM(c.SoLuong * c.GiaVon) / SUM(c.SoLuong), 2)) AS GiaVon,
    SUM(c.ThanhTien - c.ChietKhau - c.ChietKhau2 + c.ThueGTGT) AS TongTien
  FROM S04T_HoaDonBanCT c JOIN S04T_HoaDonBan d ON d.ID1 = c.ID1
  LEFT JOIN S00T_HangHoa h ON h.MaHang = c.MaHang LEFT JOIN S00T_NhomHang n ON n.MaNhom = h.MaNhom
  WHERE d.NgayCT BETWEEN pTuNgay AND pDenNgay AND (pMaKH = '' OR d.MaKH = pMaKH)
    AND (pMaKho = '' OR c.MaKho = pMaKho) AND (pMaHang = '' OR c.MaHang = pMaHang)
  GROUP BY 1, 2, c.MaHang, h.TenHang, h.DVT
  ORDER BY 1, c.MaHang;

CREATE PROCEDURE S10S_BC_ChiTietHangBanKhongGiaVon(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pMaKho VARCHAR(50),
  pMaHang VARCHAR(50), pLang VARCHAR(10))
  SELECT c.MaHang, h.TenHang, h.DVT, SUM(c.SoLuong) AS SoLuong,
    IF(SUM(c.SoLuong) = 0, 0, ROUND(SUM(c.ThanhTien) / SUM(c.SoLuong), 2)) AS DonGia, SUM(c.ThanhTien) AS DoanhThu,
    SUM(c.ChietKhau) AS ChietKhau, SUM(c.ChietKhau2) AS ChietKhau2, SUM(c.ThueGTGT) AS ThueGTGT,
    SUM(c.ThanhTien - c.ChietKhau - c.ChietKhau2 + c.ThueGTGT) AS TongTien
  FROM S04T_HoaDonBanCT c JOIN S04T_HoaDonBan d ON d.ID1 = c.ID1 LEFT JOIN S00T_HangHoa h ON h.MaHang = c.MaHang
  WHERE d.NgayCT BETWEEN pTuNgay AND pDenNgay AND (pMaKH = '' OR d.MaKH = pMaKH)
    AND (pMaKho = '' OR c.MaKho = pMaKho) AND (pMaHang = '' OR c.MaHang = pMaHang)
  GROUP BY c.MaHang, h.TenHang, h.DVT
  ORDER BY c.MaHang;

-- one row per invoice; SoPhieuNhap = voucher no. (SoCT); TienCK = line discounts + table discount;
-- pSoPhieu / pSoHoaDon: text contained in the voucher / invoice no., '' = any
CREATE PROCEDURE S10S_BC_NhatKyBanHang(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pSoPhieu VARCHAR(50),
  pSoHoaDon VARCHAR(50), pLang VARCHAR(10))
  SELECT d.SoCT AS SoPhieuNhap, d.NgayCT, d.SoHoaDon, d.MaKH, k.TenKH, d.DienGiai, d.TienHang, d.TienCK + d.CKBan AS TienCK,
    d.TienThue AS Thue, d.PhiPhucVu, d.TongTien, d.LoaiCT, d.ID1
  FROM S04T_HoaDonBan d LEFT JOIN S00T_KhachHang k ON k.MaKH = d.MaKH
  WHERE d.NgayCT BETWEEN pTuNgay AND pDenNgay AND (pMaKH = '' OR d.MaKH = pMaKH)
    AND (pSoPhieu = '' OR d.SoCT LIKE CONCAT('%', pSoPhieu, '%'))
    AND (pSoHoaDon = '' OR d.SoHoaDon LIKE CONCAT('%', pSoHoaDon, '%'))
  ORDER BY d.NgayCT, d.SoCT, d.ID1;

-- per salesperson with invoices in the range: DoanhSoBan = goods amount, DoanhSoThuc = after discounts,
-- GiamTru = goods returned (in the range) on that person's invoices, TongCong = DoanhSoThuc - GiamTru
CREATE PROCEDURE S10S_BC_DoanhSoTheoNVKD(pTuNgay DATE, pDenNgay DATE, pMaNV VARCHAR(50), pLang VARCHAR(10))
  SELECT t.MaNV, nv.TenNV, IFNULL(nv.ChiTieu, 0) AS ChiTieu, t.DoanhSoBan, t.DoanhSoThuc, t.GiamTru,
    t.DoanhSoThuc - t.GiamTru AS TongCong
  FROM (SELECT d.MaNV, SUM(d.TienHang) AS DoanhSoBan, SUM(d.TienHang - d.TienCK - d.CKBan) AS DoanhSoThuc,
          IFNULL((SELECT SUM(r.TienHang) FROM S04T_TraHang r JOIN S04T_HoaDonBan x ON x.ID1 = r.IDHoaDon
                  WHERE x.MaNV = d.MaNV AND r.NgayCT BETWEEN pTuNgay AND pDenNgay), 0) AS GiamTru
        FROM S04T_HoaDonBan d
        WHERE d.NgayCT BETWEEN pTuNgay AND pDenNgay AND IFNULL(d.MaNV, '') <> '' AND (pMaNV = '' OR d.MaNV = pMaNV)
        GROUP BY d.MaNV) t
  LEFT JOIN S00T_NhanVien nv ON nv.MaNV = t.MaNV
  ORDER BY t.MaNV;

-- lines of the orders dated in the range (order key col 0) against the invoices made from them (IDDonHang) up to pDenNgay;
-- pMaDDH: text contained in the order no., '' = any
CREATE PROCEDURE S10S_BC_TinhHinhTH_DonHangBan(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pMaDDH VARCHAR(50),
  pMaHang VARCHAR(50), pLang VARCHAR(10))
  SELECT t.MaDDH, t.NgayCT, t.MaHang, h.TenHang, h.DVT, t.SLDat, t.TienDat,
    IFNULL(SUM(c.SoLuong), 0) AS SLThucHien, IFNULL(SUM(c.ThanhTien), 0) AS TienThucHien,
    t.TenDDH, t.NgayGiao, t.MaKH, k.TenKH
  FROM (SELECT o.ID1, o.MaDDH, o.NgayCT, o.TenDDH, o.NgayGiao, o.MaKH, l.MaHang,
          SUM(l.SoLuong) AS SLDat, SUM(l.ThanhTien) AS TienDat
        FROM S04T_DonHangBan o JOIN S04T_DonHangBanCT l ON l.ID1 = o.ID1
        WHERE o.NgayCT BETWEEN pTuNgay AND pDenNgay AND (pMaKH = '' OR o.MaKH = pMaKH)
          AND (pMaDDH = '' OR o.MaDDH LIKE CONCAT('%', pMaDDH, '%')) AND (pMaHang = '' OR l.MaHang = pMaHang)
        GROUP BY o.ID1, o.MaDDH, o.NgayCT, o.TenDDH, o.NgayGiao, o.MaKH, l.MaHang) t
  LEFT JOIN S04T_HoaDonBan d ON d.IDDonHang = t.ID1 AND d.NgayCT <= pDenNgay
  LEFT JOIN S04T_HoaDonBanCT c ON c.ID1 = d.ID1 AND c.MaHang = t.MaHang
  LEFT JOIN S00T_HangHoa h ON h.MaHang = t.MaHang LEFT JOIN S00T_KhachHang k ON k.MaKH = t.MaKH
  GROUP BY t.ID1, t.MaDDH, t.NgayCT, t.MaHang, h.TenHang, h.DVT, t.SLDat, t.TienDat, t.TenDDH, t.NgayGiao, t.MaKH, k.TenKH
  ORDER BY t.MaDDH, t.ID1, t.MaHang;
