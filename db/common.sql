-- Lookups and balance functions that mdlBaoCao, S00C_DanhMuc and the report forms call.
-- Parameters are prefixed p (a parameter named like a column would hide the column). Dates arrive as 'yyyyMMdd'.
-- Balances are taken BEFORE the date (NgayCT < pNgay) by the rules written at the top of schema.sql.

CREATE PROCEDURE Company_Info()
  SELECT CompanyName, CompanyAddress, Tel, Fax, Email, MaSoThue FROM S00T_CongTy ORDER BY ID LIMIT 1;

CREATE PROCEDURE S00S_LayThongTinHangHoa(pMaHang VARCHAR(50), pLang VARCHAR(10))
  SELECT h.MaHang, h.TenHang, h.DVT, h.MaNhom, n.TenNhom, h.GiaVon, h.GiaBan
  FROM S00T_HangHoa h LEFT JOIN S00T_NhomHang n ON n.MaNhom = h.MaNhom WHERE h.MaHang = pMaHang;

-- MaKho '' = all warehouses: one row with that caption
CREATE PROCEDURE S00S_LayThongKhoHang(pMaKho VARCHAR(50), pLang VARCHAR(10))
  SELECT MaKho, TenKho FROM S00T_KhoHang WHERE MaKho = pMaKho
  UNION ALL SELECT '', IF(pLang = 'v', 'Tất cả kho', 'All warehouses') FROM DUAL WHERE pMaKho = '';

-- customers and suppliers share S00T_KhachHang
CREATE PROCEDURE S00S_LayThongTin_KhachHang(pMaKH VARCHAR(50), pLang VARCHAR(10))
  SELECT k.MaKH, k.TenKH, k.DiaChi, k.DienThoai, k.MaSoThue, k.MaNhom, n.TenNhom
  FROM S00T_KhachHang k LEFT JOIN S00T_NhomKH n ON n.MaNhom = k.MaNhom WHERE k.MaKH = pMaKH;

-- voucher lines of a goods receipt (PNK, PNK_HH) / goods issue (PXK, PXK_HH)
CREATE PROCEDURE S01S_GetDataItem_PhieuNhapKho(pID1 VARCHAR(50), pLang VARCHAR(10))
  SELECT c.MaHang, h.TenHang, h.DVT, c.MaKho, k.TenKho, c.SoLuong, c.GiaVon, c.ThanhTien, c.GhiChu, c.LoaiNX, c.STTien, c.Huy
  FROM S01T_PhieuKhoCT c JOIN S01T_PhieuKho p ON p.ID1 = c.ID1
  LEFT JOIN S00T_HangHoa h ON h.MaHang = c.MaHang LEFT JOIN S00T_KhoHang k ON k.MaKho = c.MaKho
  WHERE c.ID1 = pID1 AND p.LoaiCT IN ('PNK', 'PNK_HH') ORDER BY c.ID;

CREATE PROCEDURE S01S_GetDataItem_PhieuXuatKho(pID1 VARCHAR(50), pLang VARCHAR(10))
  SELECT c.MaHang, h.TenHang, h.DVT, c.MaKho, k.TenKho, c.SoLuong, c.GiaVon, c.ThanhTien, c.GhiChu, c.LoaiNX, c.STTien, c.Huy
  FROM S01T_PhieuKhoCT c JOIN S01T_PhieuKho p ON p.ID1 = c.ID1
  LEFT JOIN S00T_HangHoa h ON h.MaHang = c.MaHang LEFT JOIN S00T_KhoHang k ON k.MaKho = c.MaKho
  WHERE c.ID1 = pID1 AND p.LoaiCT IN ('PXK', 'PXK_HH') ORDER BY c.ID;

-- receivable of a customer before pNgay
CREATE FUNCTION S10F_LayCongNoDK_PhaiThu(pMaKH VARCHAR(50), pNgay DATE) RETURNS DECIMAL(18,2) READS SQL DATA
  RETURN IFNULL((SELECT SUM(SoTien) FROM S00T_SoDuDauKy WHERE Loai = 'PHAITHU' AND MaKH = pMaKH AND NgayCT < pNgay), 0)
    + IFNULL((SELECT SUM(TongTien - TienCoc) FROM S04T_HoaDonBan WHERE MaKH = pMaKH AND NgayCT < pNgay), 0)
    - IFNULL((SELECT SUM(TongTien) FROM S04T_TraHang WHERE MaKH = pMaKH AND NgayCT < pNgay), 0)
    - IFNULL((SELECT SUM(SoTien) FROM S05T_ThuChiTien WHERE LoaiCT IN ('TCN', 'TKH', 'TTK') AND MaKH = pMaKH AND NgayCT < pNgay), 0);

-- payable to a supplier before pNgay
CREATE FUNCTION S10F_LayCongNoDK_PhaiTra(pMaKH VARCHAR(50), pNgay DATE) RETURNS DECIMAL(18,2) READS SQL DATA
  RETURN IFNULL((SELECT SUM(SoTien) FROM S00T_SoDuDauKy WHERE Loai = 'PHAITRA' AND MaKH = pMaKH AND NgayCT < pNgay), 0)
    + IFNULL((SELECT SUM(TongTien) FROM S03T_HoaDonMua WHERE MaKH = pMaKH AND NgayCT < pNgay), 0)
    - IFNULL((SELECT SUM(TongTien) FROM S03T_TraHangNCC WHERE MaKH = pMaKH AND NgayCT < pNgay), 0)
    - IFNULL((SELECT SUM(SoTien) FROM S05T_ThuChiTien WHERE LoaiCT IN ('CCN', 'CKH', 'CTK') AND MaKH = pMaKH AND NgayCT < pNgay), 0);

-- cash / bank balance of a payment method before pNgay
CREATE FUNCTION S10F_TonTien_SoQuy(pNgay DATE, pHinhThuc VARCHAR(50)) RETURNS DECIMAL(18,2) READS SQL DATA
  RETURN IFNULL((SELECT SUM(SoTien) FROM S00T_SoDuDauKy WHERE Loai = 'TIEN' AND HinhThuc = pHinhThuc AND NgayCT < pNgay), 0)
    + IFNULL((SELECT SUM(CASE WHEN LoaiCT IN ('TCN', 'TKH', 'TTK') THEN SoTien WHEN LoaiCT IN ('CCN', 'CKH', 'CTK') THEN -SoTien ELSE 0 END)
              FROM S05T_ThuChiTien WHERE HinhThuc = pHinhThuc AND NgayCT < pNgay), 0);

-- stock quantity of an item before pNgay in a warehouse (pMaKho '' = all warehouses)
CREATE FUNCTION S10F_TinhSLTonKho_DK(pNgay DATE, pMaHang VARCHAR(50), pMaKho VARCHAR(50)) RETURNS DECIMAL(18,3) READS SQL DATA
  RETURN IFNULL((SELECT SUM(SoLuong) FROM S00T_SoDuDauKy WHERE Loai = 'KHO' AND MaHang = pMaHang
                 AND (pMaKho = '' OR MaKho = pMaKho) AND NgayCT < pNgay), 0)
    + IFNULL((SELECT SUM(c.SoLuong) FROM S03T_HoaDonMuaCT c JOIN S03T_HoaDonMua d ON d.ID1 = c.ID1
              WHERE c.MaHang = pMaHang AND (pMaKho = '' OR c.MaKho = pMaKho) AND d.NgayCT < pNgay), 0)
    - IFNULL((SELECT SUM(c.SoLuong) FROM S03T_TraHangNCCCT c JOIN S03T_TraHangNCC d ON d.ID1 = c.ID1
              WHERE c.MaHang = pMaHang AND (pMaKho = '' OR c.MaKho = pMaKho) AND d.NgayCT < pNgay), 0)
    - IFNULL((SELECT SUM(c.SoLuong) FROM S04T_HoaDonBanCT c JOIN S04T_HoaDonBan d ON d.ID1 = c.ID1
              WHERE c.MaHang = pMaHang AND (pMaKho = '' OR c.MaKho = pMaKho) AND d.NgayCT < pNgay), 0)
    + IFNULL((SELECT SUM(c.SoLuong) FROM S04T_TraHangCT c JOIN S04T_TraHang d ON d.ID1 = c.ID1
              WHERE c.MaHang = pMaHang AND (pMaKho = '' OR c.MaKho = pMaKho) AND d.NgayCT < pNgay), 0)
    + IFNULL((SELECT SUM(CASE WHEN d.LoaiCT IN ('PNK', 'PNK_HH') THEN c.SoLuong WHEN d.LoaiCT IN ('PXK', 'PXK_HH') THEN -c.SoLuong
                              ELSE (CASE WHEN pMaKho = '' OR c.MaKhoNhap = pMaKho THEN c.SoLuong ELSE 0 END)
                                 - (CASE WHEN pMaKho = '' OR c.MaKho = pMaKho THEN c.SoLuong ELSE 0 END) END)
              FROM S01T_PhieuKhoCT c JOIN S01T_PhieuKho d ON d.ID1 = c.ID1
              WHERE c.MaHang = pMaHang AND c.Huy = 0 AND d.NgayCT < pNgay
                AND (pMaKho = '' OR c.MaKho = pMaKho OR (d.LoaiCT = 'PCK' AND c.MaKhoNhap = pMaKho))), 0);

-- Code/Name lists for S00C_DanhMuc (names have one language; pLang kept for the call)
CREATE PROCEDURE S00S_GetThamSoHeThong(pTenThamSo VARCHAR(50))
  SELECT GiaTri FROM S00T_ThamSo WHERE TenThamSo = pTenThamSo;
CREATE PROCEDURE S00S_GetCodeName_KhachHang(pLang VARCHAR(10))
  SELECT MaKH AS Code, TenKH AS Name FROM S00T_KhachHang WHERE LaKH = 1 ORDER BY MaKH;
CREATE PROCEDURE S00S_GetCodeName_NhaCungCap(pLang VARCHAR(10))
  SELECT MaKH AS Code, TenKH AS Name FROM S00T_KhachHang WHERE LaNCC = 1 ORDER BY MaKH;
CREATE PROCEDURE S00S_GetCodeName_KhoHang(pLang VARCHAR(10))
  SELECT MaKho AS Code, TenKho AS Name FROM S00T_KhoHang ORDER BY MaKho;
-- sale items
CREATE PROCEDURE S00S_GetCodeName_HangHoa(pLang VARCHAR(10))
  SELECT MaHang AS Code, TenHang AS Name FROM S00T_HangHoa WHERE BanHang = 1 ORDER BY MaHang;
-- every stocked item, raw materials included
CREATE PROCEDURE S00S_GetCodeName_HangHoa_NVL(pLang VARCHAR(10))
  SELECT MaHang AS Code, TenHang AS Name FROM S00T_HangHoa ORDER BY MaHang;
CREATE PROCEDURE S00S_GetCodeName_HangHoa_ThanhPham(pLang VARCHAR(10))
  SELECT MaHang AS Code, TenHang AS Name FROM S00T_HangHoa WHERE ThanhPham = 1 ORDER BY MaHang;
CREATE PROCEDURE S00S_GetCodeName_NhanVien(pLang VARCHAR(10))
  SELECT MaNV AS Code, TenNV AS Name FROM S00T_NhanVien ORDER BY MaNV;
CREATE PROCEDURE S00S_GetCodeName_NhomKH(pLang VARCHAR(10))
  SELECT MaNhom AS Code, TenNhom AS Name FROM S00T_NhomKH ORDER BY MaNhom;
CREATE PROCEDURE S00S_GetCodeName_ChiPhi(pLang VARCHAR(10))
  SELECT MaPhi AS Code, TenPhi AS Name FROM S00T_ChiPhi ORDER BY MaPhi;
CREATE PROCEDURE S00S_GetCodeName_BoPhan(pLang VARCHAR(10))
  SELECT MaBoPhan AS Code, TenBoPhan AS Name FROM S00T_BoPhan ORDER BY MaBoPhan;
-- TM first so the cash list preselects it
CREATE PROCEDURE S00S_GetCodeName_HinhThucTT_TM(pLang VARCHAR(10))
  SELECT HinhThuc AS Code, TenHinhThuc AS Name FROM S00T_HinhThucTT WHERE Loai = 'TM' ORDER BY HinhThuc <> 'TM', HinhThuc;
CREATE PROCEDURE S00S_GetCodeName_HinhThucTT_NH(pLang VARCHAR(10))
  SELECT HinhThuc AS Code, TenHinhThuc AS Name FROM S00T_HinhThucTT WHERE Loai = 'NH' ORDER BY HinhThuc;
