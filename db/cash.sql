-- Cash book, bank book, expense and restaurant reports.
-- Dates arrive as 'yyyyMMdd' text and are bound to DATE parameters; a blank (or NULL) code means all.
-- Cash/bank balance follows the rule at the top of schema.sql (S10F_TonTien_SoQuy in common.sql);
-- expenses are the payment vouchers (CCN/CKH/CTK) of S05T_ThuChiTien that carry an expense code;
-- restaurant bills are S04T_HoaDonBan rows with LoaiCT 'HDNH' (SoCT = bill no. MaHD).
-- Result columns follow the heading rows of the Excel templates src/BaoCao/Excels/<form>.xls (STT, then the result).

-- cash book of one payment method: receipts PSNo, payments PSCo, SoDu = running balance from the opening
-- balance before pTuNgay; opening entries dated inside the period show as receipts so the balance stays whole.
-- DoiTuong = the person who paid / was paid, else the partner.
DROP PROCEDURE IF EXISTS S10S_SoQuyTienMat;
CREATE PROCEDURE S10S_SoQuyTienMat(pTuNgay DATE, pDenNgay DATE, pHinhThuc VARCHAR(50), pLang VARCHAR(10))
  SELECT NgayCT, SoCT, LoaiCT, DienGiai, DoiTuong, PSNo, PSCo,
    S10F_TonTien_SoQuy(pTuNgay, pHinhThuc) + SUM(PSNo - PSCo) OVER (ORDER BY NgayCT, Thu, SoCT, ID1 ROWS UNBOUNDED PRECEDING) AS SoDu
  FROM (
    SELECT NgayCT, 0 AS Thu, '' AS SoCT, 'SDDK' AS LoaiCT, 'Số dư đầu kỳ' AS DienGiai, '' AS DoiTuong,
      SoTien AS PSNo, 0 AS PSCo, CAST(ID AS CHAR) AS ID1
    FROM S00T_SoDuDauKy WHERE Loai = 'TIEN' AND HinhThuc = pHinhThuc AND NgayCT BETWEEN pTuNgay AND pDenNgay
    UNION ALL
    SELECT t.NgayCT, IF(t.LoaiCT IN ('TCN', 'TKH', 'TTK'), 1, 2), t.SoCT, t.LoaiCT, IFNULL(t.DienGiai, ''),
      COALESCE(NULLIF(t.NguoiNopNhan, ''), k.TenKH, ''), IF(t.LoaiCT IN ('TCN', 'TKH', 'TTK'), t.SoTien, 0), IF(t.LoaiCT IN ('CCN', 'CKH', 'CTK'), t.SoTien, 0),
      t.ID1
    FROM S05T_ThuChiTien t LEFT JOIN S00T_KhachHang k ON k.MaKH = t.MaKH
    WHERE t.HinhThuc = pHinhThuc AND t.NgayCT BETWEEN pTuNgay AND pDenNgay) v
  ORDER BY NgayCT, Thu, SoCT, ID1;

-- bank book of one bank account: the same ledger
DROP PROCEDURE IF EXISTS S10S_SoQuyTienNH;
CREATE PROCEDURE S10S_SoQuyTienNH(pTuNgay DATE, pDenNgay DATE, pHinhThuc VARCHAR(50), pLang VARCHAR(10))
  CALL S10S_SoQuyTienMat(pTuNgay, pDenNgay, pHinhThuc, pLang);

-- expense vouchers of the period, by expense code
DROP PROCEDURE IF EXISTS S10S_BC_BKChungTuTheoMaPhi;
CREATE PROCEDURE S10S_BC_BKChungTuTheoMaPhi(pTuNgay DATE, pDenNgay DATE, pMaPhi VARCHAR(50), pLang VARCHAR(10))
  SELECT t.SoCT, t.NgayCT, t.MaPhi, p.TenPhi, IFNULL(t.DienGiai, '') AS DienGiai, t.SoTien AS TongTien
  FROM S05T_ThuChiTien t LEFT JOIN S00T_ChiPhi p ON p.MaPhi = t.MaPhi
  WHERE t.LoaiCT IN ('CCN', 'CKH', 'CTK') AND IFNULL(t.MaPhi, '') <> '' AND t.NgayCT BETWEEN pTuNgay AND pDenNgay
    AND (IFNULL(pMaPhi, '') = '' OR t.MaPhi = pMaPhi)
  ORDER BY t.MaPhi, t.NgayCT, t.SoCT;

-- expenses per department and expense code; the form groups on column 0, sums column 4, labels nodes in TenPhi
DROP PROCEDURE IF EXISTS S10S_BC_ChiPhiTheoPhongBan;
CREATE PROCEDURE S10S_BC_ChiPhiTheoPhongBan(pTuNgay DATE, pDenNgay DATE, pPhongBan VARCHAR(50), pMaPhi VARCHAR(50),
    pLang VARCHAR(10))
  SELECT IFNULL(t.MaBoPhan, '') AS PhongBan, t.MaPhi, MAX(p.TenPhi) AS TenPhi, IFNULL(MAX(b.TenBoPhan), '') AS TenPhongBan,
    SUM(t.SoTien) AS ThanhTien
  FROM S05T_ThuChiTien t LEFT JOIN S00T_ChiPhi p ON p.MaPhi = t.MaPhi LEFT JOIN S00T_BoPhan b ON b.MaBoPhan = t.MaBoPhan
  WHERE t.LoaiCT IN ('CCN', 'CKH', 'CTK') AND IFNULL(t.MaPhi, '') <> '' AND t.NgayCT BETWEEN pTuNgay AND pDenNgay
    AND (IFNULL(pPhongBan, '') = '' OR t.MaBoPhan = pPhongBan) AND (IFNULL(pMaPhi, '') = '' OR t.MaPhi = pMaPhi)
  GROUP BY IFNULL(t.MaBoPhan, ''), t.MaPhi ORDER BY 1, 2;

-- expenses of the company per expense code
DROP PROCEDURE IF EXISTS S10S_BC_THChiPhiCuaDN;
CREATE PROCEDURE S10S_BC_THChiPhiCuaDN(pTuNgay DATE, pDenNgay DATE, pMaPhi VARCHAR(50), pLang VARCHAR(10))
  SELECT t.MaPhi, MAX(p.TenPhi) AS TenPhi, SUM(t.SoTien) AS ThanhTien
  FROM S05T_ThuChiTien t LEFT JOIN S00T_ChiPhi p ON p.MaPhi = t.MaPhi
  WHERE t.LoaiCT IN ('CCN', 'CKH', 'CTK') AND IFNULL(t.MaPhi, '') <> '' AND t.NgayCT BETWEEN pTuNgay AND pDenNgay
    AND (IFNULL(pMaPhi, '') = '' OR t.MaPhi = pMaPhi)
  GROUP BY t.MaPhi ORDER BY t.MaPhi;

-- restaurant bills with the names the reports show
DROP VIEW IF EXISTS S10V_HoaDonNhaHang;
CREATE VIEW S10V_HoaDonNhaHang AS
  SELECT h.ID1, h.SoCT AS MaHD, h.NgayCT, IFNULL(h.ThuNgan, '') AS ThuNgan, IFNULL(n1.TenNV, '') AS TenThuNgan,
    IFNULL(h.PhucVu, '') AS PhucVu, IFNULL(n2.TenNV, '') AS TenPhucVu, IFNULL(h.MaKhuVuc, '') AS MaKhuVuc,
    IFNULL(kv.TenKhuVuc, '') AS TenKhuVuc, IFNULL(h.HinhThucTT, '') AS HinhThucTT, IFNULL(ht.TenHinhThuc, '') AS TenLoaiThanhToan,
    h.TienHang, h.TienCK, h.CKBan, h.TienGio, h.PhiPhucVu, h.TienThue, h.TongTien
  FROM S04T_HoaDonBan h LEFT JOIN S00T_NhanVien n1 ON n1.MaNV = h.ThuNgan LEFT JOIN S00T_NhanVien n2 ON n2.MaNV = h.PhucVu
  LEFT JOIN S00T_KhuVuc kv ON kv.MaKhuVuc = h.MaKhuVuc LEFT JOIN S00T_HinhThucTT ht ON ht.HinhThuc = h.HinhThucTT
  WHERE h.LoaiCT = 'HDNH';

-- restaurant sales, one row per bill, grouped (column 0, rows ordered by it) by pType: 0 bill clerk (ThuNgan),
-- 1 waiter (PhucVu), 2 area, 3 payment type; KhuVuc = area code; pMaNV filters the clerk, pMaNVPhucVu the waiter
DROP PROCEDURE IF EXISTS S10S_BCDoanhSoNhaHang;
DELIMITER //
CREATE PROCEDURE S10S_BCDoanhSoNhaHang(pTuNgay DATE, pDenNgay DATE, pMaNV VARCHAR(50), pMaNVPhucVu VARCHAR(50), pType INT,
    pLang VARCHAR(10))
BEGIN
  DROP TEMPORARY TABLE IF EXISTS tmpHD;
  CREATE TEMPORARY TABLE tmpHD AS SELECT * FROM S10V_HoaDonNhaHang
    WHERE NgayCT BETWEEN pTuNgay AND pDenNgay AND (IFNULL(pMaNV, '') = '' OR ThuNgan = pMaNV)
      AND (IFNULL(pMaNVPhucVu, '') = '' OR PhucVu = pMaNVPhucVu);
  IF pType = 1 THEN
    SELECT PhucVu, TenPhucVu, MaKhuVuc AS KhuVuc, MaHD, TienGio, TienHang, TongTien FROM tmpHD ORDER BY PhucVu, KhuVuc, MaHD;
  ELSEIF pType = 2 THEN
    SELECT MaKhuVuc AS KhuVuc, TenKhuVuc, MaHD, NgayCT AS NgayHD, TienGio, TienHang, TongTien FROM tmpHD ORDER BY KhuVuc, MaHD;
  ELSEIF pType = 3 THEN
    SELECT HinhThucTT AS LoaiThanhToan, TenLoaiThanhToan, MaKhuVuc AS KhuVuc, MaHD, TienGio, TienHang, TongTien FROM tmpHD
      ORDER BY LoaiThanhToan, KhuVuc, MaHD;
  ELSE
    SELECT ThuNgan, TenThuNgan, MaHD, NgayCT AS NgayHD, TienGio, TienHang, TongTien FROM tmpHD ORDER BY ThuNgan, MaHD;
  END IF;
  DROP TEMPORARY TABLE tmpHD;
END //
DELIMITER ;

-- restaurant summary, one row per dish line, grouped by bill clerk (Nhom, column 0) and bill (column 1); pMaNV filters
-- the clerk. CK, CKTienHang = line discounts ChietKhau, ChietKhau2; TamTinh = ThanhTien - both; TienThue = line tax.
-- The bill's table discount CKBan, service fee PhucVu and time charge (in Total only) sit on its first line, so a bill's
-- Total adds up to its TongTien. CKTienHang must be there: the form looks it up through IIf, which evaluates both branches.
DROP PROCEDURE IF EXISTS S00S_BaoCaoTongHop;
CREATE PROCEDURE S00S_BaoCaoTongHop(pFromDate DATE, pToDate DATE, pMaNV VARCHAR(50), pLang VARCHAR(10))
  SELECT Nhom, MaHD, TenHang, SoLuong, ThanhTien, CK, CKTienHang, ThanhTien - CK - CKTienHang AS TamTinh, CKBan, PhucVu,
    TienThue, ThanhTien - CK - CKTienHang - CKBan + TienGio + PhucVu + TienThue AS Total
  FROM (
    SELECT CONCAT(v.ThuNgan, ' - ', v.TenThuNgan) AS Nhom, v.MaHD, v.ThuNgan, c.ID, IFNULL(i.TenHang, c.MaHang) AS TenHang,
      c.SoLuong, c.ThanhTien, c.ChietKhau AS CK, c.ChietKhau2 AS CKTienHang, c.ThueGTGT AS TienThue,
      IF(d.ID IS NULL, 0, v.CKBan) AS CKBan, IF(d.ID IS NULL, 0, v.PhiPhucVu) AS PhucVu, IF(d.ID IS NULL, 0, v.TienGio) AS TienGio
    FROM S10V_HoaDonNhaHang v JOIN S04T_HoaDonBanCT c ON c.ID1 = v.ID1 LEFT JOIN S00T_HangHoa i ON i.MaHang = c.MaHang
    LEFT JOIN (SELECT ID1, MIN(ID) AS ID FROM S04T_HoaDonBanCT GROUP BY ID1) d ON d.ID = c.ID
    WHERE v.NgayCT BETWEEN pFromDate AND pToDate AND (IFNULL(pMaNV, '') = '' OR v.ThuNgan = pMaNV)) x
  ORDER BY ThuNgan, MaHD, ID;

-- returned dishes grouped by bill (column 0); SoLuong is column 7, TongTien column 9
DROP PROCEDURE IF EXISTS S10S_BC_TraMon;
CREATE PROCEDURE S10S_BC_TraMon(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pMaKho VARCHAR(50), pMaHang VARCHAR(50),
    pLang VARCHAR(10))
  SELECT IFNULL(h.SoCT, '') AS MaHD, r.ID2, r.NgayCT, r.MaHang, i.TenHang, i.DVT, IFNULL(r.LyDo, '') AS LyDo,
    r.SoLuong, r.DonGia, r.ThanhTien AS TongTien
  FROM S04T_TraMon r LEFT JOIN S04T_HoaDonBan h ON h.ID1 = r.ID1 LEFT JOIN S00T_HangHoa i ON i.MaHang = r.MaHang
  WHERE r.NgayCT BETWEEN pTuNgay AND pDenNgay AND (IFNULL(pMaKH, '') = '' OR h.MaKH = pMaKH)
    AND (IFNULL(pMaKho, '') = '' OR r.MaKho = pMaKho) AND (IFNULL(pMaHang, '') = '' OR r.MaHang = pMaHang)
  ORDER BY 1, r.NgayCT, r.ID2;
