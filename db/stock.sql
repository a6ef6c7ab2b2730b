-- Purchase and stock reports. Stock moves follow the rules at the top of schema.sql, the same
-- as S10F_TinhSLTonKho_DK (common.sql): the view below lists every move one row each (a transfer twice:
-- out of MaKho, into MaKhoNhap; cancelled lines Huy=1 left out). Value: openings SoTien, purchase
-- ThanhTien+ChiPhi, customer return and sale SoLuong*GiaVon, return to supplier and vouchers ThanhTien.
-- Dates arrive as 'yyyyMMdd' text and are bound to DATE parameters; a blank code means all.

DROP VIEW IF EXISTS S10V_NhapXuatKho;
CREATE VIEW S10V_NhapXuatKho AS
  SELECT CAST(ID AS CHAR) AS ID1, 'SDDK' AS LoaiCT, '' AS SoCT, NgayCT, '' AS MaKH, 'Số dư đầu kỳ' AS DienGiai, MaHang,
    MaKho, SoLuong AS SLNhap, SoTien AS TienNhap, 0 AS SLXuat, 0 AS TienXuat, 0 AS CK FROM S00T_SoDuDauKy WHERE Loai = 'KHO'
  UNION ALL SELECT d.ID1, d.LoaiCT, d.SoCT, d.NgayCT, d.MaKH, d.DienGiai, c.MaHang, c.MaKho, c.SoLuong, c.ThanhTien + c.ChiPhi, 0, 0, 0
    FROM S03T_HoaDonMuaCT c JOIN S03T_HoaDonMua d ON d.ID1 = c.ID1
  UNION ALL SELECT d.ID1, d.LoaiCT, d.SoCT, d.NgayCT, d.MaKH, d.DienGiai, c.MaHang, c.MaKho, 0, 0, c.SoLuong, c.ThanhTien, 0
    FROM S03T_TraHangNCCCT c JOIN S03T_TraHangNCC d ON d.ID1 = c.ID1
  UNION ALL SELECT d.ID1, d.LoaiCT, d.SoCT, d.NgayCT, d.MaKH, d.DienGiai, c.MaHang, c.MaKho, 0, 0, c.SoLuong, CAST(c.SoLuong * c.GiaVon AS DECIMAL(18,2)), 0
    FROM S04T_HoaDonBanCT c JOIN S04T_HoaDonBan d ON d.ID1 = c.ID1
  UNION ALL SELECT d.ID1, d.LoaiCT, d.SoCT, d.NgayCT, d.MaKH, d.DienGiai, c.MaHang, c.MaKho, c.SoLuong, CAST(c.SoLuong * c.GiaVon AS DECIMAL(18,2)), 0, 0, 0
    FROM S04T_TraHangCT c JOIN S04T_TraHang d ON d.ID1 = c.ID1
  UNION ALL SELECT d.ID1, d.LoaiCT, d.SoCT, d.NgayCT, d.MaKH, d.DienGiai, c.MaHang, c.MaKho,
    IF(d.LoaiCT IN ('PNK', 'PNK_HH'), c.SoLuong, 0), IF(d.LoaiCT IN ('PNK', 'PNK_HH'), c.ThanhTien, 0),
    IF(d.LoaiCT IN ('PNK', 'PNK_HH'), 0, c.SoLuong), IF(d.LoaiCT IN ('PNK', 'PNK_HH'), 0, c.ThanhTien), d.LoaiCT = 'PCK'
    FROM S01T_PhieuKhoCT c JOIN S01T_PhieuKho d ON d.ID1 = c.ID1
    WHERE c.Huy = 0 AND d.LoaiCT IN ('PNK', 'PNK_HH', 'PXK', 'PXK_HH', 'PCK')
  UNION ALL SELECT d.ID1, d.LoaiCT, d.SoCT, d.NgayCT, d.MaKH, d.DienGiai, c.MaHang, c.MaKhoNhap, c.SoLuong, c.ThanhTien, 0, 0, 1
    FROM S01T_PhieuKhoCT c JOIN S01T_PhieuKho d ON d.ID1 = c.ID1 WHERE c.Huy = 0 AND d.LoaiCT = 'PCK';

-- purchases per supplier and item; the form groups on column 1 (MaKH), sums result columns 5 and 7
DROP PROCEDURE IF EXISTS S10S_BC_NhapMuaNhomTheoNCC;
CREATE PROCEDURE S10S_BC_NhapMuaNhomTheoNCC(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pMaKho VARCHAR(50),
  pMaHang VARCHAR(50), pLang VARCHAR(10))
  SELECT IFNULL(d.MaKH, '') AS MaKH, IFNULL(k.TenKH, '') AS TenKH, c.MaHang, h.TenHang, h.DVT, SUM(c.SoLuong) AS SoLuong,
    IF(SUM(c.SoLuong) = 0, 0, ROUND(SUM(c.ThanhTien) / SUM(c.SoLuong), 2)) AS DonGia, SUM(c.ThanhTien) AS ThanhTien
  FROM S03T_HoaDonMuaCT c JOIN S03T_HoaDonMua d ON d.ID1 = c.ID1
  LEFT JOIN S00T_HangHoa h ON h.MaHang = c.MaHang LEFT JOIN S00T_KhachHang k ON k.MaKH = d.MaKH
  WHERE d.NgayCT BETWEEN pTuNgay AND pDenNgay AND (pMaKH = '' OR d.MaKH = pMaKH)
    AND (pMaKho = '' OR c.MaKho = pMaKho) AND (pMaHang = '' OR c.MaHang = pMaHang)
  GROUP BY 1, 2, c.MaHang, h.TenHang, h.DVT ORDER BY 1, c.MaHang;

-- purchase journal: invoices, and returns to suppliers with negative amounts
DROP PROCEDURE IF EXISTS S10S_BC_NhatKyMuaHang;
CREATE PROCEDURE S10S_BC_NhatKyMuaHang(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pSoPhieu VARCHAR(50),
  pSoHoaDon VARCHAR(50), pLang VARCHAR(10))
  SELECT t.NgayCT, t.SoCT AS SoPhieuNhap, t.SoHoaDon, t.MaKH, k.TenKH, t.DienGiai, t.TienHang, t.Thue, t.ChiPhi, t.TongTien,
    t.LoaiCT, t.ID1
  FROM (SELECT ID1, LoaiCT, SoCT, SoHoaDon, NgayCT, MaKH, DienGiai, TienHang, TienThue AS Thue, ChiPhi, TongTien
        FROM S03T_HoaDonMua
        UNION ALL SELECT ID1, LoaiCT, SoCT, SoHoaDon, NgayCT, MaKH, DienGiai, -TienHang, -TienThue, 0, -TongTien
        FROM S03T_TraHangNCC) t
  LEFT JOIN S00T_KhachHang k ON k.MaKH = t.MaKH
  WHERE t.NgayCT BETWEEN pTuNgay AND pDenNgay AND (pMaKH = '' OR t.MaKH = pMaKH)
    AND (pSoPhieu = '' OR t.SoCT LIKE CONCAT('%', pSoPhieu, '%'))
    AND (pSoHoaDon = '' OR t.SoHoaDon LIKE CONCAT('%', pSoHoaDon, '%'))
  ORDER BY t.NgayCT, t.SoCT;

-- purchased goods per item; TongTien = ThanhTien + ChiPhi (the value taken into stock)
DROP PROCEDURE IF EXISTS S10S_BC_TongHopHangNhapMua;
CREATE PROCEDURE S10S_BC_TongHopHangNhapMua(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pMaKho VARCHAR(50),
  pMaHang VARCHAR(50), pLang VARCHAR(10))
  SELECT c.MaHang, h.TenHang, h.DVT, SUM(c.SoLuong) AS SoLuong,
    IF(SUM(c.SoLuong) = 0, 0, ROUND(SUM(c.ThanhTien) / SUM(c.SoLuong), 2)) AS DonGia, SUM(c.ThanhTien) AS ThanhTien,
    SUM(c.ChiPhi) AS ChiPhi, SUM(c.ThanhTien + c.ChiPhi) AS TongTien
  FROM S03T_HoaDonMuaCT c JOIN S03T_HoaDonMua d ON d.ID1 = c.ID1 LEFT JOIN S00T_HangHoa h ON h.MaHang = c.MaHang
  WHERE d.NgayCT BETWEEN pTuNgay AND pDenNgay AND (pMaKH = '' OR d.MaKH = pMaKH)
    AND (pMaKho = '' OR c.MaKho = pMaKho) AND (pMaHang = '' OR c.MaHang = pMaHang)
  GROUP BY c.MaHang, h.TenHang, h.DVT ORDER BY c.MaHang;

-- goods returned to suppliers per item
DROP PROCEDURE IF EXISTS S10S_BC_TongHopHangXuatTraNCC;
CREATE PROCEDURE S10S_BC_TongHopHangXuatTraNCC(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pMaKho VARCHAR(50),
  pMaHang VARCHAR(50), pLang VARCHAR(10))
  SELECT c.MaHang, h.TenHang, h.DVT, SUM(c.SoLuong) AS SoLuong,
    IF(SUM(c.SoLuong) = 0, 0, ROUND(SUM(c.ThanhTien) / SUM(c.SoLuong), 2)) AS DonGia, SUM(c.ThanhTien) AS ThanhTien
  FROM S03T_TraHangNCCCT c JOIN S03T_TraHangNCC d ON d.ID1 = c.ID1 LEFT JOIN S00T_HangHoa h ON h.MaHang = c.MaHang
  WHERE d.NgayCT BETWEEN pTuNgay AND pDenNgay AND (pMaKH = '' OR d.MaKH = pMaKH)
    AND (pMaKho = '' OR c.MaKho = pMaKho) AND (pMaHang = '' OR c.MaHang = pMaHang)
  GROUP BY c.MaHang, h.TenHang, h.DVT ORDER BY c.MaHang;

-- purchase orders of the range against the purchase invoices made on them up to DenNgay;
-- the form groups on column 1 (MaDDH), sums result columns 5-8
DROP PROCEDURE IF EXISTS S10S_BC_TinhHinhTH_DonHangMua;
CREATE PROCEDURE S10S_BC_TinhHinhTH_DonHangMua(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pMaDDH VARCHAR(50),
  pMaHang VARCHAR(50), pLang VARCHAR(10))
  SELECT t.MaDDH, t.NgayCT, t.MaHang, h.TenHang, h.DVT, t.SLDat, t.TienDat,
    IFNULL(SUM(c.SoLuong), 0) AS SLThucHien, IFNULL(SUM(c.ThanhTien), 0) AS TienThucHien,
    t.TenDDH, t.NgayGiao, t.MaKH, k.TenKH
  FROM (SELECT o.ID1, o.MaDDH, o.NgayCT, o.TenDDH, o.NgayGiao, o.MaKH, l.MaHang,
          SUM(l.SoLuong) AS SLDat, SUM(l.ThanhTien) AS TienDat
        FROM S03T_DonHangMua o JOIN S03T_DonHangMuaCT l ON l.ID1 = o.ID1
        WHERE o.NgayCT BETWEEN pTuNgay AND pDenNgay AND (pMaKH = '' OR o.MaKH = pMaKH)
          AND (pMaDDH = '' OR o.MaDDH LIKE CONCAT('%', pMaDDH, '%')) AND (pMaHang = '' OR l.MaHang = pMaHang)
        GROUP BY o.ID1, o.MaDDH, o.NgayCT, o.TenDDH, o.NgayGiao, o.MaKH, l.MaHang) t
  LEFT JOIN S03T_HoaDonMua d ON d.IDDonHang = t.ID1 AND d.NgayCT <= pDenNgay
  LEFT JOIN S03T_HoaDonMuaCT c ON c.ID1 = d.ID1 AND c.MaHang = t.MaHang
  LEFT JOIN S00T_HangHoa h ON h.MaHang = t.MaHang LEFT JOIN S00T_KhachHang k ON k.MaKH = t.MaKH
  GROUP BY t.ID1, t.MaDDH, t.NgayCT, t.MaHang, h.TenHang, h.DVT, t.SLDat, t.TienDat, t.TenDDH, t.NgayGiao, t.MaKH, k.TenKH
  ORDER BY t.MaDDH, t.ID1, t.MaHang;

-- opening, in, out, closing per item under its item group (column 1, MaNhom); pCoCK '0' leaves the
-- transfers out of the in/out of the range
DROP PROCEDURE IF EXISTS S10S_BC_NhapXuatTon;
CREATE PROCEDURE S10S_BC_NhapXuatTon(pTuNgay DATE, pDenNgay DATE, pMaKho VARCHAR(50), pMaHang VARCHAR(50),
  pCoCK VARCHAR(5), pLang VARCHAR(10))
  SELECT MaNhom, TenNhom, MaHang, TenHang, DVT, SLDK, TienDK, SLNhap, TienNhap, SLXuat, TienXuat,
    SLDK + SLNhap - SLXuat AS SLTon, TienDK + TienNhap - TienXuat AS TienTon FROM (
    SELECT IFNULL(n.MaNhom, '') AS MaNhom, IFNULL(n.TenNhom, '') AS TenNhom, v.MaHang, h.TenHang, h.DVT,
      SUM(IF(v.NgayCT < pTuNgay, v.SLNhap - v.SLXuat, 0)) AS SLDK, SUM(IF(v.NgayCT < pTuNgay, v.TienNhap - v.TienXuat, 0)) AS TienDK,
      SUM(IF(v.NgayCT >= pTuNgay, v.SLNhap, 0)) AS SLNhap, SUM(IF(v.NgayCT >= pTuNgay, v.TienNhap, 0)) AS TienNhap,
      SUM(IF(v.NgayCT >= pTuNgay, v.SLXuat, 0)) AS SLXuat, SUM(IF(v.NgayCT >= pTuNgay, v.TienXuat, 0)) AS TienXuat
    FROM S10V_NhapXuatKho v LEFT JOIN S00T_HangHoa h ON h.MaHang = v.MaHang LEFT JOIN S00T_NhomHang n ON n.MaNhom = h.MaNhom
    WHERE v.NgayCT <= pDenNgay AND (pMaKho = '' OR v.MaKho = pMaKho) AND (pMaHang = '' OR v.MaHang = pMaHang)
      AND (pCoCK <> '0' OR v.CK = 0 OR v.NgayCT < pTuNgay)
    GROUP BY 1, 2, v.MaHang, h.TenHang, h.DVT) t
  WHERE SLDK <> 0 OR TienDK <> 0 OR SLNhap <> 0 OR TienNhap <> 0 OR SLXuat <> 0 OR TienXuat <> 0
  ORDER BY MaNhom, MaHang;

-- the same per item and warehouse, flat
DROP PROCEDURE IF EXISTS S10S_BC_SoChiTietHangHoa;
CREATE PROCEDURE S10S_BC_SoChiTietHangHoa(pTuNgay DATE, pDenNgay DATE, pMaKho VARCHAR(50), pMaHang VARCHAR(50),
  pLang VARCHAR(10))
  SELECT MaHang, TenHang, DVT, MaKho, TenKho, SLDK, TienDK, SLNhap, TienNhap, SLXuat, TienXuat,
    SLDK + SLNhap - SLXuat AS SLTon, TienDK + TienNhap - TienXuat AS TienTon FROM (
    SELECT v.MaHang, h.TenHang, h.DVT, v.MaKho, k.TenKho,
      SUM(IF(v.NgayCT < pTuNgay, v.SLNhap - v.SLXuat, 0)) AS SLDK, SUM(IF(v.NgayCT < pTuNgay, v.TienNhap - v.TienXuat, 0)) AS TienDK,
      SUM(IF(v.NgayCT >= pTuNgay, v.SLNhap, 0)) AS SLNhap, SUM(IF(v.NgayCT >= pTuNgay, v.TienNhap, 0)) AS TienNhap,
      SUM(IF(v.NgayCT >= pTuNgay, v.SLXuat, 0)) AS SLXuat, SUM(IF(v.NgayCT >= pTuNgay, v.TienXuat, 0)) AS TienXuat
    FROM S10V_NhapXuatKho v LEFT JOIN S00T_HangHoa h ON h.MaHang = v.MaHang LEFT JOIN S00T_KhoHang k ON k.MaKho = v.MaKho
    WHERE v.NgayCT <= pDenNgay AND (pMaKho = '' OR v.MaKho = pMaKho) AND (pMaHang = '' OR v.MaHang = pMaHang)
    GROUP BY v.MaHang, h.TenHang, h.DVT, v.MaKho, k.TenKho) t
  WHERE SLDK <> 0 OR TienDK <> 0 OR SLNhap <> 0 OR TienNhap <> 0 OR SLXuat <> 0 OR TienXuat <> 0
  ORDER BY MaHang, MaKho;

-- stock card of one item (pMaKho '' = all warehouses, a transfer then shows in and out): moves of the
-- range with the running balance from the opening quantity of S10F_TinhSLTonKho_DK
DROP PROCEDURE IF EXISTS S10S_BC_TheKho;
CREATE PROCEDURE S10S_BC_TheKho(pTuNgay DATE, pDenNgay DATE, pMaHang VARCHAR(50), pMaKho VARCHAR(50), pLang VARCHAR(10))
  SELECT NgayCT, SoCT, DienGiai, MaKho, SLNhap, SLXuat,
    S10F_TinhSLTonKho_DK(pTuNgay, pMaHang, pMaKho)
      + SUM(SLNhap - SLXuat) OVER (ORDER BY NgayCT, SLXuat > 0, ID1, MaKho ROWS UNBOUNDED PRECEDING) AS SLTon, LoaiCT, ID1
  FROM S10V_NhapXuatKho
  WHERE MaHang = pMaHang AND (pMaKho = '' OR MaKho = pMaKho) AND NgayCT BETWEEN pTuNgay AND pDenNgay
  ORDER BY NgayCT, SLXuat > 0, ID1, MaKho;

-- stock on hand at the end of pDenNgay per item; SLKiemKho (counted) and SLChenhLech are typed in the grid
DROP PROCEDURE IF EXISTS S10S_BC_TonKho;
CREATE PROCEDURE S10S_BC_TonKho(pDenNgay DATE, pMaKho VARCHAR(50), pMaHang VARCHAR(50), pLang VARCHAR(10))
  SELECT v.MaHang, h.TenHang, h.DVT, SUM(v.SLNhap - v.SLXuat) AS SLTon, SUM(v.TienNhap - v.TienXuat) AS TienTon,
    CAST(NULL AS DECIMAL(18,3)) AS SLKiemKho, CAST(NULL AS DECIMAL(18,3)) AS SLChenhLech
  FROM S10V_NhapXuatKho v LEFT JOIN S00T_HangHoa h ON h.MaHang = v.MaHang
  WHERE v.NgayCT <= pDenNgay AND (pMaKho = '' OR v.MaKho = pMaKho) AND (pMaHang = '' OR v.MaHang = pMaHang)
  GROUP BY v.MaHang, h.TenHang, h.DVT
  HAVING SLTon <> 0 OR TienTon <> 0
  ORDER BY v.MaHang;
