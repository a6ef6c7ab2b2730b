-- Receivable and payable reports. Balances follow the rules at the top of schema.sql:
-- opening balances come from S10F_LayCongNoDK_PhaiThu / _PhaiTra (common.sql), the moves of the
-- period from the two views below, which list the same documents one row each.
-- Dates arrive as 'yyyyMMdd' text and are bound to DATE parameters; a blank code means all.

-- receivable moves: opening entries and invoices raise (an invoice's TienCoc, paid on the spot, lowers),
-- customer returns and receipts lower
DROP VIEW IF EXISTS S10V_CongNoPhaiThu;
CREATE VIEW S10V_CongNoPhaiThu AS
  SELECT MaKH, NgayCT, 0 AS Thu, '' AS SoCT, '' AS SoHoaDon, 'Số dư đầu kỳ' AS DienGiai, SoTien AS PSTang, 0 AS PSGiam,
    'SDDK' AS LoaiCT, CAST(ID AS CHAR) AS ID1 FROM S00T_SoDuDauKy WHERE Loai = 'PHAITHU'
  UNION ALL SELECT MaKH, NgayCT, 1, SoCT, SoHoaDon, DienGiai, TongTien, TienCoc, LoaiCT, ID1 FROM S04T_HoaDonBan
  UNION ALL SELECT MaKH, NgayCT, 2, SoCT, SoHoaDon, DienGiai, 0, TongTien, LoaiCT, ID1 FROM S04T_TraHang
  UNION ALL SELECT MaKH, NgayCT, 3, SoCT, '', DienGiai, 0, SoTien, LoaiCT, ID1 FROM S05T_ThuChiTien
    WHERE LoaiCT IN ('TCN', 'TKH', 'TTK');

-- payable moves: opening entries and purchase invoices raise, returns to the supplier and payments lower
DROP VIEW IF EXISTS S10V_CongNoPhaiTra;
CREATE VIEW S10V_CongNoPhaiTra AS
  SELECT MaKH, NgayCT, 0 AS Thu, '' AS SoCT, '' AS SoHoaDon, 'Số dư đầu kỳ' AS DienGiai, SoTien AS PSTang, 0 AS PSGiam,
    'SDDK' AS LoaiCT, CAST(ID AS CHAR) AS ID1 FROM S00T_SoDuDauKy WHERE Loai = 'PHAITRA'
  UNION ALL SELECT MaKH, NgayCT, 1, SoCT, SoHoaDon, DienGiai, TongTien, 0, LoaiCT, ID1 FROM S03T_HoaDonMua
  UNION ALL SELECT MaKH, NgayCT, 2, SoCT, SoHoaDon, DienGiai, 0, TongTien, LoaiCT, ID1 FROM S03T_TraHangNCC
  UNION ALL SELECT MaKH, NgayCT, 3, SoCT, '', DienGiai, 0, SoTien, LoaiCT, ID1 FROM S05T_ThuChiTien
    WHERE LoaiCT IN ('CCN', 'CKH', 'CTK');

-- ledger of one customer; the form adds the opening balance and the total row
DROP PROCEDURE IF EXISTS S10S_BC_CongNoPhaiThuChiTiet;
CREATE PROCEDURE S10S_BC_CongNoPhaiThuChiTiet(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pLang VARCHAR(10))
  SELECT NgayCT, SoCT, SoHoaDon, DienGiai, PSTang, PSGiam, LoaiCT, ID1 FROM S10V_CongNoPhaiThu
  WHERE MaKH = pMaKH AND NgayCT BETWEEN pTuNgay AND pDenNgay ORDER BY NgayCT, Thu, SoCT;

DROP PROCEDURE IF EXISTS S10S_BC_CongNoPhaiTraChiTiet;
CREATE PROCEDURE S10S_BC_CongNoPhaiTraChiTiet(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pLang VARCHAR(10))
  SELECT NgayCT, SoCT, SoHoaDon, DienGiai, PSTang, PSGiam, LoaiCT, ID1 FROM S10V_CongNoPhaiTra
  WHERE MaKH = pMaKH AND NgayCT BETWEEN pTuNgay AND pDenNgay ORDER BY NgayCT, Thu, SoCT;

-- summary per customer / supplier: opening, increase, decrease, closing; partners with nothing to show are left out
DROP PROCEDURE IF EXISTS S10S_BC_CongNoPhaiThuChoKH;
CREATE PROCEDURE S10S_BC_CongNoPhaiThuChoKH(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pLang VARCHAR(10))
  SELECT MaKH, TenKH, DuDK, PSTang, PSGiam, DuDK + PSTang - PSGiam AS DuCK FROM (
    SELECT k.MaKH, k.TenKH, S10F_LayCongNoDK_PhaiThu(k.MaKH, pTuNgay) AS DuDK,
      IFNULL(SUM(v.PSTang), 0) AS PSTang, IFNULL(SUM(v.PSGiam), 0) AS PSGiam
    FROM S00T_KhachHang k LEFT JOIN S10V_CongNoPhaiThu v ON v.MaKH = k.MaKH AND v.NgayCT BETWEEN pTuNgay AND pDenNgay
    WHERE k.LaKH = 1 AND (IFNULL(pMaKH, '') = '' OR k.MaKH = pMaKH) GROUP BY k.MaKH, k.TenKH) t
  WHERE DuDK <> 0 OR PSTang <> 0 OR PSGiam <> 0 ORDER BY MaKH;

DROP PROCEDURE IF EXISTS S10S_BC_CongNoPhaiTraChoNCC;
CREATE PROCEDURE S10S_BC_CongNoPhaiTraChoNCC(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pLang VARCHAR(10))
  SELECT MaKH, TenKH, DuDK, PSTang, PSGiam, DuDK + PSTang - PSGiam AS DuCK FROM (
    SELECT k.MaKH, k.TenKH, S10F_LayCongNoDK_PhaiTra(k.MaKH, pTuNgay) AS DuDK,
      IFNULL(SUM(v.PSTang), 0) AS PSTang, IFNULL(SUM(v.PSGiam), 0) AS PSGiam
    FROM S00T_KhachHang k LEFT JOIN S10V_CongNoPhaiTra v ON v.MaKH = k.MaKH AND v.NgayCT BETWEEN pTuNgay AND pDenNgay
    WHERE k.LaNCC = 1 AND (IFNULL(pMaKH, '') = '' OR k.MaKH = pMaKH) GROUP BY k.MaKH, k.TenKH) t
  WHERE DuDK <> 0 OR PSTang <> 0 OR PSGiam <> 0 ORDER BY MaKH;

-- the same per group; the form groups on column 1 (MaNhom) and sums result columns 5-8 by position
DROP PROCEDURE IF EXISTS S10S_BC_CongNoPhaiThuTheoNhomKH;
CREATE PROCEDURE S10S_BC_CongNoPhaiThuTheoNhomKH(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pNhomKH VARCHAR(50),
  pLang VARCHAR(10))
  SELECT MaNhom, TenNhom, MaKH, TenKH, DiaChi, DuDK, PSTang, PSGiam, DuDK + PSTang - PSGiam AS DuCK FROM (
    SELECT IFNULL(k.MaNhom, '') AS MaNhom, IFNULL(n.TenNhom, '') AS TenNhom, k.MaKH, k.TenKH, IFNULL(k.DiaChi, '') AS DiaChi,
      S10F_LayCongNoDK_PhaiThu(k.MaKH, pTuNgay) AS DuDK, IFNULL(SUM(v.PSTang), 0) AS PSTang, IFNULL(SUM(v.PSGiam), 0) AS PSGiam
    FROM S00T_KhachHang k LEFT JOIN S00T_NhomKH n ON n.MaNhom = k.MaNhom
      LEFT JOIN S10V_CongNoPhaiThu v ON v.MaKH = k.MaKH AND v.NgayCT BETWEEN pTuNgay AND pDenNgay
    WHERE k.LaKH = 1 AND (IFNULL(pMaKH, '') = '' OR k.MaKH = pMaKH) AND (IFNULL(pNhomKH, '') = '' OR k.MaNhom = pNhomKH)
    GROUP BY k.MaNhom, n.TenNhom, k.MaKH, k.TenKH, k.DiaChi) t
  WHERE DuDK <> 0 OR PSTang <> 0 OR PSGiam <> 0 ORDER BY MaNhom, MaKH;

DROP PROCEDURE IF EXISTS S10S_BC_CongNoPhaiTraTheoNhomNCC;
CREATE PROCEDURE S10S_BC_CongNoPhaiTraTheoNhomNCC(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pNhomKH VARCHAR(50),
  pLang VARCHAR(10))
  SELECT MaNhom, TenNhom, MaKH, TenKH, DiaChi, DuDK, PSTang, PSGiam, DuDK + PSTang - PSGiam AS DuCK FROM (
    SELECT IFNULL(k.MaNhom, '') AS MaNhom, IFNULL(n.TenNhom, '') AS TenNhom, k.MaKH, k.TenKH, IFNULL(k.DiaChi, '') AS DiaChi,
      S10F_LayCongNoDK_PhaiTra(k.MaKH, pTuNgay) AS DuDK, IFNULL(SUM(v.PSTang), 0) AS PSTang, IFNULL(SUM(v.PSGiam), 0) AS PSGiam
    FROM S00T_KhachHang k LEFT JOIN S00T_NhomKH n ON n.MaNhom = k.MaNhom
      LEFT JOIN S10V_CongNoPhaiTra v ON v.MaKH = k.MaKH AND v.NgayCT BETWEEN pTuNgay AND pDenNgay
    WHERE k.LaNCC = 1 AND (IFNULL(pMaKH, '') = '' OR k.MaKH = pMaKH) AND (IFNULL(pNhomKH, '') = '' OR k.MaNhom = pNhomKH)
    GROUP BY k.MaNhom, n.TenNhom, k.MaKH, k.TenKH, k.DiaChi) t
  WHERE DuDK <> 0 OR PSTang <> 0 OR PSGiam <> 0 ORDER BY MaNhom, MaKH;

-- invoices of the period with what has been paid on them up to DenNgay (cash at the invoice, linked receipts
-- and returns); pHienthiHDdaTT 0 leaves out the invoices paid in full; pTypeBC 1 (print) sorts by customer
DROP PROCEDURE IF EXISTS S10S_BC_CongNoPhaiThu_TheoChungTu;
CREATE PROCEDURE S10S_BC_CongNoPhaiThu_TheoChungTu(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pSoPhieuNhap VARCHAR(50),
  pSoHoaDon VARCHAR(50), pHienthiHDdaTT INT, pTypeBC INT, pLang VARCHAR(10))
  SELECT NgayCT, SoCT, SoHoaDon, MaKH, TenKH, DienGiai, TongTien, DaThu, TongTien - DaThu AS ConLai, ID1 FROM (
    SELECT h.NgayCT, h.SoCT, h.SoHoaDon, h.MaKH, k.TenKH, h.DienGiai, h.TongTien, h.TienCoc
      + IFNULL((SELECT SUM(t.SoTien) FROM S05T_ThuChiTien t WHERE t.IDHoaDon = h.ID1 AND t.LoaiCT IN ('TCN', 'TKH', 'TTK')
                AND t.NgayCT <= pDenNgay), 0)
      + IFNULL((SELECT SUM(r.TongTien) FROM S04T_TraHang r WHERE r.IDHoaDon = h.ID1 AND r.NgayCT <= pDenNgay), 0) AS DaThu, h.ID1
    FROM S04T_HoaDonBan h LEFT JOIN S00T_KhachHang k ON k.MaKH = h.MaKH
    WHERE h.NgayCT BETWEEN pTuNgay AND pDenNgay AND (IFNULL(pMaKH, '') = '' OR h.MaKH = pMaKH)
      AND h.SoCT LIKE CONCAT('%', IFNULL(pSoPhieuNhap, ''), '%') AND IFNULL(h.SoHoaDon, '') LIKE CONCAT('%', IFNULL(pSoHoaDon, ''), '%')) t
  WHERE pHienthiHDdaTT <> 0 OR TongTien - DaThu > 0
  ORDER BY CASE WHEN pTypeBC = 1 THEN MaKH END, NgayCT, SoCT;

-- the payable twin; its caller sends pLang before pTypeBC
DROP PROCEDURE IF EXISTS S10S_BC_CongNoPhaiTra_TheoChungTu;
CREATE PROCEDURE S10S_BC_CongNoPhaiTra_TheoChungTu(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pSoPhieuNhap VARCHAR(50),
  pSoHoaDon VARCHAR(50), pHienthiHDdaTT INT, pLang VARCHAR(10), pTypeBC INT)
  SELECT NgayCT, SoCT, SoHoaDon, MaKH, TenKH, DienGiai, TongTien, DaTra, TongTien - DaTra AS ConLai, ID1 FROM (
    SELECT h.NgayCT, h.SoCT, h.SoHoaDon, h.MaKH, k.TenKH, h.DienGiai, h.TongTien,
      IFNULL((SELECT SUM(t.SoTien) FROM S05T_ThuChiTien t WHERE t.IDHoaDon = h.ID1 AND t.LoaiCT IN ('CCN', 'CKH', 'CTK')
              AND t.NgayCT <= pDenNgay), 0)
      + IFNULL((SELECT SUM(r.TongTien) FROM S03T_TraHangNCC r WHERE r.IDHoaDon = h.ID1 AND r.NgayCT <= pDenNgay), 0) AS DaTra, h.ID1
    FROM S03T_HoaDonMua h LEFT JOIN S00T_KhachHang k ON k.MaKH = h.MaKH
    WHERE h.NgayCT BETWEEN pTuNgay AND pDenNgay AND (IFNULL(pMaKH, '') = '' OR h.MaKH = pMaKH)
      AND h.SoCT LIKE CONCAT('%', IFNULL(pSoPhieuNhap, ''), '%') AND IFNULL(h.SoHoaDon, '') LIKE CONCAT('%', IFNULL(pSoHoaDon, ''), '%')) t
  WHERE pHienthiHDdaTT <> 0 OR TongTien - DaTra > 0
  ORDER BY CASE WHEN pTypeBC = 1 THEN MaKH END, NgayCT, SoCT;

-- instalment sales (TraGop = 1), one row per invoice, grouped by customer (result column 0). An invoice of the
-- period shows its amount (PSTang) and deposit; an older one shows what was still owed at TuNgay (NoDK).
-- Lan1..Lan12 = receipts of the period by instalment number (S05T_ThuChiTien.LanTra, linked by IDHoaDon).
-- The form sums result columns 6-8 and 11-22 by position and recomputes ConLai on its subtotal rows.
DROP PROCEDURE IF EXISTS S10S_BC_CongNoTraGop;
CREATE PROCEDURE S10S_BC_CongNoTraGop(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pLang VARCHAR(10))
  SELECT MaKH, TenKH, SoCT, NgayCT, SoHoaDon, DienGiai, NoDK, PSTang, TienCoc,
    NoDK + PSTang - TienCoc - Lan1 - Lan2 - Lan3 - Lan4 - Lan5 - Lan6 - Lan7 - Lan8 - Lan9 - Lan10 - Lan11 - Lan12 AS ConLai,
    NgayTraCuoi, Lan1, Lan2, Lan3, Lan4, Lan5, Lan6, Lan7, Lan8, Lan9, Lan10, Lan11, Lan12 FROM (
    SELECT h.MaKH, k.TenKH, h.SoCT, h.NgayCT, h.SoHoaDon, h.DienGiai,
      IF(h.NgayCT < pTuNgay, h.TongTien - h.TienCoc - IFNULL(p.TruocKy, 0), 0) AS NoDK,
      IF(h.NgayCT < pTuNgay, 0, h.TongTien) AS PSTang, IF(h.NgayCT < pTuNgay, 0, h.TienCoc) AS TienCoc, p.NgayTraCuoi,
      IFNULL(p.Lan1, 0) AS Lan1, IFNULL(p.Lan2, 0) AS Lan2, IFNULL(p.Lan3, 0) AS Lan3, IFNULL(p.Lan4, 0) AS Lan4,
      IFNULL(p.Lan5, 0) AS Lan5, IFNULL(p.Lan6, 0) AS Lan6, IFNULL(p.Lan7, 0) AS Lan7, IFNULL(p.Lan8, 0) AS Lan8,
      IFNULL(p.Lan9, 0) AS Lan9, IFNULL(p.Lan10, 0) AS Lan10, IFNULL(p.Lan11, 0) AS Lan11, IFNULL(p.Lan12, 0) AS Lan12
    FROM S04T_HoaDonBan h LEFT JOIN S00T_KhachHang k ON k.MaKH = h.MaKH
    LEFT JOIN (SELECT IDHoaDon, MAX(NgayCT) AS NgayTraCuoi, SUM(IF(NgayCT < pTuNgay, SoTien, 0)) AS TruocKy,
        SUM(IF(NgayCT >= pTuNgay AND LanTra = 1, SoTien, 0)) AS Lan1, SUM(IF(NgayCT >= pTuNgay AND LanTra = 2, SoTien, 0)) AS Lan2,
        SUM(IF(NgayCT >= pTuNgay AND LanTra = 3, SoTien, 0)) AS Lan3, SUM(IF(NgayCT >= pTuNgay AND LanTra = 4, SoTien, 0)) AS Lan4,
        SUM(IF(NgayCT >= pTuNgay AND LanTra = 5, SoTien, 0)) AS Lan5, SUM(IF(NgayCT >= pTuNgay AND LanTra = 6, SoTien, 0)) AS Lan6,
        SUM(IF(NgayCT >= pTuNgay AND LanTra = 7, SoTien, 0)) AS Lan7, SUM(IF(NgayCT >= pTuNgay AND LanTra = 8, SoTien, 0)) AS Lan8,
        SUM(IF(NgayCT >= pTuNgay AND LanTra = 9, SoTien, 0)) AS Lan9, SUM(IF(NgayCT >= pTuNgay AND LanTra = 10, SoTien, 0)) AS Lan10,
        SUM(IF(NgayCT >= pTuNgay AND LanTra = 11, SoTien, 0)) AS Lan11, SUM(IF(NgayCT >= pTuNgay AND LanTra = 12, SoTien, 0)) AS Lan12
      FROM S05T_ThuChiTien WHERE LoaiCT IN ('TCN', 'TKH', 'TTK') AND LanTra BETWEEN 1 AND 12 AND NgayCT <= pDenNgay
      GROUP BY IDHoaDon) p ON p.IDHoaDon = h.ID1
    WHERE h.TraGop = 1 AND h.NgayCT <= pDenNgay AND (IFNULL(pMaKH, '') = '' OR h.MaKH = pMaKH)) t
  WHERE NoDK <> 0 OR PSTang <> 0
  ORDER BY MaKH, NgayCT, SoCT;
