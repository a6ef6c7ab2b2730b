-- Revenue, customer returns, sales-line export and birthday reminder.
-- Revenue = sales invoices S04T_HoaDonBan of every kind (HDBH, HDBLe, HDNH). Dates arrive as 'yyyyMMdd' (into DATE).
-- In the revenue reports TienHang = goods + time charge (TienHang + TienGio) and TienCK = line + table discounts
-- (TienCK + CKBan), so that TongTien = TienHang - TienCK + PhiPhucVu + TienThue on every row.

-- one row per day; every column but STTu and NoiDung is summed by the form
DROP PROCEDURE IF EXISTS S10S_BC_DoanhThuTheoNgay;
CREATE PROCEDURE S10S_BC_DoanhThuTheoNgay(pTuNgay DATE, pDenNgay DATE, pLang VARCHAR(10))
  SELECT ROW_NUMBER() OVER (ORDER BY NgayCT) AS STTu, DATE_FORMAT(NgayCT, '%d/%m/%Y') AS NoiDung, COUNT(*) AS SoHoaDon,
    SUM(TienHang + TienGio) AS TienHang, SUM(TienThue) AS TienThue, SUM(TienCK + CKBan) AS TienCK,
    SUM(PhiPhucVu) AS PhiPhucVu, SUM(TongTien) AS TongTien
  FROM S04T_HoaDonBan WHERE NgayCT BETWEEN pTuNgay AND pDenNgay GROUP BY NgayCT ORDER BY NgayCT;

DROP PROCEDURE IF EXISTS S10S_BCDoanhThuNhomTheoNgay;
CREATE PROCEDURE S10S_BCDoanhThuNhomTheoNgay(pTuNgay DATE, pDenNgay DATE)
  SELECT NgayCT AS Ngay, COUNT(*) AS SoHoaDon, SUM(TienHang + TienGio) AS TienHang, SUM(TienThue) AS TienThue,
    SUM(TienCK + CKBan) AS TienCK, SUM(PhiPhucVu) AS PhiPhucVu, SUM(TongTien) AS TongTien
  FROM S04T_HoaDonBan WHERE NgayCT BETWEEN pTuNgay AND pDenNgay GROUP BY NgayCT ORDER BY NgayCT;

-- months from pTuThang/pTuNam to pDenThang/pDenNam, across a year end too
DROP PROCEDURE IF EXISTS S10S_BCDoanhThuNhomTheoThang;
CREATE PROCEDURE S10S_BCDoanhThuNhomTheoThang(pTuThang INT, pTuNam INT, pDenThang INT, pDenNam INT)
  SELECT MONTH(NgayCT) AS Thang, YEAR(NgayCT) AS Nam, COUNT(*) AS SoHoaDon, SUM(TienHang + TienGio) AS TienHang,
    SUM(TienThue) AS TienThue, SUM(TienCK + CKBan) AS TienCK, SUM(PhiPhucVu) AS PhiPhucVu, SUM(TongTien) AS TongTien
  FROM S04T_HoaDonBan
  WHERE YEAR(NgayCT) * 100 + MONTH(NgayCT) BETWEEN pTuNam * 100 + pTuThang AND pDenNam * 100 + pDenThang
  GROUP BY YEAR(NgayCT), MONTH(NgayCT) ORDER BY YEAR(NgayCT), MONTH(NgayCT);

DROP PROCEDURE IF EXISTS S10S_BCDoanhThuNhomTheoNam;
CREATE PROCEDURE S10S_BCDoanhThuNhomTheoNam(pTuNam INT, pDenNam INT)
  SELECT YEAR(NgayCT) AS Nam, COUNT(*) AS SoHoaDon, SUM(TienHang + TienGio) AS TienHang, SUM(TienThue) AS TienThue,
    SUM(TienCK + CKBan) AS TienCK, SUM(PhiPhucVu) AS PhiPhucVu, SUM(TongTien) AS TongTien
  FROM S04T_HoaDonBan WHERE YEAR(NgayCT) BETWEEN pTuNam AND pDenNam GROUP BY YEAR(NgayCT) ORDER BY YEAR(NgayCT);

-- income statement lines: STT, ChiTieu, MaSo, SoTien. Revenue excludes VAT; deductions = discounts + returned goods;
-- cost of sales = SoLuong * GiaVon of sold lines less returned lines; expenses = payments carrying an expense code
DROP PROCEDURE IF EXISTS S10S_BC_KetQuaKinhDoanh;
DELIMITER //
CREATE PROCEDURE S10S_BC_KetQuaKinhDoanh(pTuNgay DATE, pDenNgay DATE, pLang VARCHAR(10))
BEGIN
  DECLARE vDT, vGiam, vVon, vCP DECIMAL(18,2) DEFAULT 0;
  SELECT IFNULL(SUM(TienHang + TienGio + PhiPhucVu), 0), IFNULL(SUM(TienCK + CKBan), 0) INTO vDT, vGiam
    FROM S04T_HoaDonBan WHERE NgayCT BETWEEN pTuNgay AND pDenNgay;
  SET vGiam = vGiam + IFNULL((SELECT SUM(TienHang) FROM S04T_TraHang WHERE NgayCT BETWEEN pTuNgay AND pDenNgay), 0);
  SET vVon = IFNULL((SELECT SUM(c.SoLuong * c.GiaVon) FROM S04T_HoaDonBanCT c JOIN S04T_HoaDonBan d ON d.ID1 = c.ID1
                     WHERE d.NgayCT BETWEEN pTuNgay AND pDenNgay), 0)
    - IFNULL((SELECT SUM(c.SoLuong * c.GiaVon) FROM S04T_TraHangCT c JOIN S04T_TraHang d ON d.ID1 = c.ID1
              WHERE d.NgayCT BETWEEN pTuNgay AND pDenNgay), 0);
  SET vCP = IFNULL((SELECT SUM(SoTien) FROM S05T_ThuChiTien WHERE LoaiCT IN ('CCN', 'CKH', 'CTK') AND IFNULL(MaPhi, '') <> ''
                    AND NgayCT BETWEEN pTuNgay AND pDenNgay), 0);
  SELECT 1 AS STT, 'Doanh thu bán hàng và cung cấp dịch vụ' AS ChiTieu, '01' AS MaSo, vDT AS SoTien
  UNION ALL SELECT 2, 'Các khoản giảm trừ doanh thu', '02', vGiam
  UNION ALL SELECT 3, 'Doanh thu thuần về bán hàng và cung cấp dịch vụ', '10', vDT - vGiam
  UNION ALL SELECT 4, 'Giá vốn hàng bán', '11', vVon
  UNION ALL SELECT 5, 'Lợi nhuận gộp về bán hàng và cung cấp dịch vụ', '20', vDT - vGiam - vVon
  UNION ALL SELECT 6, 'Chi phí hoạt động', '25', vCP
  UNION ALL SELECT 7, 'Lợi nhuận thuần từ hoạt động kinh doanh', '30', vDT - vGiam - vVon - vCP;
END//
DELIMITER ;

-- goods returned by customers, one row per item, grouped by item group (col0 key, col2 item)
DROP PROCEDURE IF EXISTS S10S_BC_TongHopHangXuatTraTuKH;
CREATE PROCEDURE S10S_BC_TongHopHangXuatTraTuKH(pTuNgay DATE, pDenNgay DATE, pMaKH VARCHAR(50), pMaKho VARCHAR(50),
  pMaHang VARCHAR(50), pLang VARCHAR(10))
  SELECT IFNULL(h.MaNhom, '') AS MaNhom, IFNULL(n.TenNhom, '') AS TenNhom, c.MaHang, h.TenHang, h.DVT,
    SUM(c.SoLuong) AS SoLuong, SUM(c.ThanhTien) AS DoanhThu, SUM(c.ThueGTGT) AS ThueGTGT,
    SUM(c.SoLuong * c.GiaVon) AS TienVon, SUM(c.ThanhTien + c.ThueGTGT) AS TongTien
  FROM S04T_TraHangCT c JOIN S04T_TraHang d ON d.ID1 = c.ID1
    LEFT JOIN S00T_HangHoa h ON h.MaHang = c.MaHang LEFT JOIN S00T_NhomHang n ON n.MaNhom = h.MaNhom
  WHERE d.NgayCT BETWEEN pTuNgay AND pDenNgay AND (pMaKH = '' OR d.MaKH = pMaKH)
    AND (pMaKho = '' OR c.MaKho = pMaKho) AND (pMaHang = '' OR c.MaHang = pMaHang)
  GROUP BY h.MaNhom, n.TenNhom, c.MaHang, h.TenHang, h.DVT ORDER BY MaNhom, c.MaHang;

-- sales-invoice lines of the range (written to Excel from column 0 in this order)
DROP PROCEDURE IF EXISTS S10S_ExportChiTietHoaDonBanHang;
CREATE PROCEDURE S10S_ExportChiTietHoaDonBanHang(pTuNgay DATE, pDenNgay DATE, pLang VARCHAR(10))
  SELECT d.NgayCT, d.SoCT, d.SoHoaDon, d.LoaiCT, d.MaKH, k.TenKH, c.MaHang, h.TenHang, h.DVT, c.MaKho,
    c.SoLuong, c.DonGia, c.ThanhTien, c.ChietKhau, c.ChietKhau2, c.ThueGTGT,
    c.ThanhTien - c.ChietKhau - c.ChietKhau2 + c.ThueGTGT AS TongTien
  FROM S04T_HoaDonBanCT c JOIN S04T_HoaDonBan d ON d.ID1 = c.ID1
    LEFT JOIN S00T_KhachHang k ON k.MaKH = d.MaKH LEFT JOIN S00T_HangHoa h ON h.MaHang = c.MaHang
  WHERE d.NgayCT BETWEEN pTuNgay AND pDenNgay ORDER BY d.NgayCT, d.SoCT, c.ID;

-- customers whose birthday (day and month, any birth year) falls in the range; a range that wraps past
-- 31/12 takes both ends, one of a year or more takes everyone; listed from the start of the range
DROP PROCEDURE IF EXISTS S10S_SinhNhatTrongThang;
CREATE PROCEDURE S10S_SinhNhatTrongThang(pTuNgay DATE, pDenNgay DATE)
  SELECT MaKH, TenKH, NgaySinh, DienThoai, DiaChi FROM S00T_KhachHang
  WHERE LaKH = 1 AND NgaySinh IS NOT NULL AND (DATEDIFF(pDenNgay, pTuNgay) >= 365
    OR IF(DATE_FORMAT(pTuNgay, '%m%d') <= DATE_FORMAT(pDenNgay, '%m%d'),
          DATE_FORMAT(NgaySinh, '%m%d') BETWEEN DATE_FORMAT(pTuNgay, '%m%d') AND DATE_FORMAT(pDenNgay, '%m%d'),
          DATE_FORMAT(NgaySinh, '%m%d') >= DATE_FORMAT(pTuNgay, '%m%d') OR DATE_FORMAT(NgaySinh, '%m%d') <= DATE_FORMAT(pDenNgay, '%m%d')))
  ORDER BY DATE_FORMAT(NgaySinh, '%m%d') < DATE_FORMAT(pTuNgay, '%m%d'), DATE_FORMAT(NgaySinh, '%m%d'), MaKH;
