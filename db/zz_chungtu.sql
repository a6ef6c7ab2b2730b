-- Documents opened from the reports' double-click (lib/ChungTu windows): header and lines of one
-- document, by its ID1. Cancelled stock lines (Huy=1) are left out.

CREATE PROCEDURE S01S_ChungTu_PhieuKho(pID1 VARCHAR(50))
  SELECT p.ID1, p.LoaiCT, p.SoCT, p.NgayCT, p.MaKH, k.TenKH, p.MaNV, n.TenNV, p.DienGiai
  FROM S01T_PhieuKho p LEFT JOIN S00T_KhachHang k ON k.MaKH = p.MaKH LEFT JOIN S00T_NhanVien n ON n.MaNV = p.MaNV
  WHERE p.ID1 = pID1;

CREATE PROCEDURE S01S_ChungTu_PhieuKhoCT(pID1 VARCHAR(50))
  SELECT c.MaHang, h.TenHang, h.DVT, c.MaKho, k.TenKho, c.MaKhoNhap, kn.TenKho AS TenKhoNhap, c.SoLuong, c.GiaVon, c.ThanhTien, c.GhiChu
  FROM S01T_PhieuKhoCT c LEFT JOIN S00T_HangHoa h ON h.MaHang = c.MaHang LEFT JOIN S00T_KhoHang k ON k.MaKho = c.MaKho
  LEFT JOIN S00T_KhoHang kn ON kn.MaKho = c.MaKhoNhap WHERE c.ID1 = pID1 AND c.Huy = 0 ORDER BY c.ID;

CREATE PROCEDURE S03S_ChungTu_HoaDonMua(pID1 VARCHAR(50))
  SELECT p.ID1, p.LoaiCT, p.SoCT, p.SoHoaDon, p.NgayCT, p.MaKH, k.TenKH, p.DienGiai, p.TienHang, p.TienThue, p.ChiPhi, p.TongTien
  FROM S03T_HoaDonMua p LEFT JOIN S00T_KhachHang k ON k.MaKH = p.MaKH WHERE p.ID1 = pID1;

CREATE PROCEDURE S03S_ChungTu_HoaDonMuaCT(pID1 VARCHAR(50))
  SELECT c.MaHang, h.TenHang, h.DVT, c.MaKho, k.TenKho, c.SoLuong, c.DonGia, c.ThanhTien, c.ThueGTGT, c.ChiPhi
  FROM S03T_HoaDonMuaCT c LEFT JOIN S00T_HangHoa h ON h.MaHang = c.MaHang LEFT JOIN S00T_KhoHang k ON k.MaKho = c.MaKho
  WHERE c.ID1 = pID1 ORDER BY c.ID;

CREATE PROCEDURE S03S_ChungTu_TraHangNCC(pID1 VARCHAR(50))
  SELECT p.ID1, p.LoaiCT, p.SoCT, p.SoHoaDon, p.NgayCT, p.MaKH, k.TenKH, p.IDHoaDon, p.DienGiai, p.TienHang, p.TienThue, p.TongTien
  FROM S03T_TraHangNCC p LEFT JOIN S00T_KhachHang k ON k.MaKH = p.MaKH WHERE p.ID1 = pID1;

CREATE PROCEDURE S03S_ChungTu_TraHangNCCCT(pID1 VARCHAR(50))
  SELECT c.MaHang, h.TenHang, h.DVT, c.MaKho, k.TenKho, c.SoLuong, c.DonGia, c.ThanhTien, c.ThueGTGT
  FROM S03T_TraHangNCCCT c LEFT JOIN S00T_HangHoa h ON h.MaHang = c.MaHang LEFT JOIN S00T_KhoHang k ON k.MaKho = c.MaKho
  WHERE c.ID1 = pID1 ORDER BY c.ID;

CREATE PROCEDURE S04S_ChungTu_HoaDonBan(pID1 VARCHAR(50))
  SELECT p.ID1, p.LoaiCT, p.SoCT, p.SoHoaDon, p.NgayCT, p.MaKH, k.TenKH, p.MaNV, n.TenNV, p.HinhThucTT, p.DienGiai,
    p.TienHang, p.TienCK, p.CKBan, p.TienGio, p.PhiPhucVu, p.TienThue, p.TongTien, p.TienCoc
  FROM S04T_HoaDonBan p LEFT JOIN S00T_KhachHang k ON k.MaKH = p.MaKH LEFT JOIN S00T_NhanVien n ON n.MaNV = p.MaNV
  WHERE p.ID1 = pID1;

CREATE PROCEDURE S04S_ChungTu_HoaDonBanCT(pID1 VARCHAR(50))
  SELECT c.MaHang, h.TenHang, h.DVT, c.MaKho, k.TenKho, c.SoLuong, c.DonGia, c.ThanhTien, c.ChietKhau, c.ChietKhau2, c.ThueGTGT
  FROM S04T_HoaDonBanCT c LEFT JOIN S00T_HangHoa h ON h.MaHang = c.MaHang LEFT JOIN S00T_KhoHang k ON k.MaKho = c.MaKho
  WHERE c.ID1 = pID1 ORDER BY c.ID;

-- cash/bank receipts and payments have no lines
CREATE PROCEDURE S05S_ChungTu_ThuChiTien(pID1 VARCHAR(50))
  SELECT p.ID1, p.LoaiCT, p.SoCT, p.NgayCT, p.HinhThuc, t.TenHinhThuc, p.MaKH, k.TenKH, p.MaPhi, f.TenPhi,
    p.NguoiNopNhan, p.IDHoaDon, p.DienGiai, p.SoTien
  FROM S05T_ThuChiTien p LEFT JOIN S00T_HinhThucTT t ON t.HinhThuc = p.HinhThuc LEFT JOIN S00T_KhachHang k ON k.MaKH = p.MaKH
  LEFT JOIN S00T_ChiPhi f ON f.MaPhi = p.MaPhi WHERE p.ID1 = pID1;
