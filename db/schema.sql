-- Schema of database dbo (MariaDB stands in for SQL Server). Loaded first by db/start.sh.
-- Money DECIMAL(18,2), quantities DECIMAL(18,3), flags TINYINT 0/1, dates DATE. Names have one column (no English name).
-- Settings
--  S00T_CongTy(ID PK, CompanyName, CompanyAddress, Tel, Fax, Email, MaSoThue)      company profile, 1 row
--  S00T_ThamSo(TenThamSo PK, GiaTri)                                                 system parameters
--  S00T_NgonNgu(TenForm, TenControl, NgonNgu PK; NoiDung)                            captions
--  S00T_PhanQuyen(NguoiDung, TenForm, TenControl PK; ChoPhep)                        rights (no row = allowed)
--  S00T_DinhDangLuoi(TenLuoi, NgonNgu, TenCot PK; TieuDe, DoRong, HienThi)           grid layouts
-- Catalogues
--  S00T_NhomKH(MaNhom PK, TenNhom)                                 customer AND supplier groups
--  S00T_KhachHang(MaKH PK, TenKH, MaNhom, DiaChi, DienThoai, MaSoThue, NgaySinh, LaKH, LaNCC)  partners
--  S00T_NhomHang(MaNhom PK, TenNhom, MaNhomCha)                    item groups; parent = row of the same table
--  S00T_HangHoa(MaHang PK, TenHang, DVT, MaNhom, BanHang, NVL, ThanhPham, GiaVon, GiaBan)   items
--  S00T_KhoHang(MaKho PK, TenKho)                                  warehouses
--  S00T_BoPhan(MaBoPhan PK, TenBoPhan)                             departments
--  S00T_NhanVien(MaNV PK, TenNV, MaBoPhan, ChiTieu)                staff; ChiTieu = sales target
--  S00T_ChiPhi(MaPhi PK, TenPhi)                                   expense codes
--  S00T_HinhThucTT(HinhThuc PK, TenHinhThuc, Loai)                 payment methods: Loai 'TM' cash, 'NH' bank account,
--                                                                  'KHAC' other restaurant payment types (card...)
--  S00T_KhuVuc(MaKhuVuc PK, TenKhuVuc)                             restaurant areas
--  S00T_SoDuDauKy(ID PK, Loai, NgayCT, MaKH, HinhThuc, MaHang, MaKho, SoLuong, SoTien)  opening entries:
--     Loai 'PHAITHU' (MaKH, SoTien), 'PHAITRA' (MaKH, SoTien), 'TIEN' (HinhThuc, SoTien), 'KHO' (MaHang, MaKho, SoLuong, SoTien = value)
-- Stock
--  S01T_PhieuKho(ID1 PK, LoaiCT, SoCT, NgayCT, MaKH, MaNV, DienGiai)   LoaiCT PNK/PNK_HH receipt, PXK/PXK_HH issue, PCK transfer
--  S01T_PhieuKhoCT(ID PK, ID1, MaHang, MaKho, MaKhoNhap, SoLuong, GiaVon, ThanhTien, GhiChu, LoaiNX, STTien, Huy)
--     MaKho = warehouse of the receipt/issue (transfer: from), MaKhoNhap = transfer: to; Huy=1 line cancelled (ignored)
-- Purchases
--  S03T_DonHangMua(ID1 PK, MaDDH, TenDDH, NgayCT, NgayGiao, MaKH, DienGiai) + S03T_DonHangMuaCT(ID PK, ID1, MaHang, SoLuong, DonGia, ThanhTien)
--  S03T_HoaDonMua(ID1 PK, LoaiCT 'HDMH', SoCT, SoHoaDon, NgayCT, MaKH, IDDonHang, DienGiai, TienHang, TienThue, ChiPhi, TongTien)
--     TongTien = TienHang + TienThue + ChiPhi
--  S03T_HoaDonMuaCT(ID PK, ID1, MaHang, MaKho, SoLuong, DonGia, ThanhTien, ThueGTGT, ChiPhi)   ChiPhi = purchase cost allotted to the line
--  S03T_TraHangNCC(ID1 PK, LoaiCT 'TraHangNCC', SoCT, SoHoaDon, NgayCT, MaKH, IDHoaDon, DienGiai, TienHang, TienThue, TongTien)
--  S03T_TraHangNCCCT(ID PK, ID1, MaHang, MaKho, SoLuong, DonGia, ThanhTien, ThueGTGT)
-- Sales
--  S04T_DonHangBan(ID1 PK, MaDDH, TenDDH, NgayCT, NgayGiao, MaKH, DienGiai) + S04T_DonHangBanCT(ID PK, ID1, MaHang, SoLuong, DonGia, ThanhTien)
--  S04T_HoaDonBan(ID1 PK, LoaiCT, SoCT, SoHoaDon, NgayCT, MaKH, MaNV, ThuNgan, PhucVu, MaKhuVuc, MaBan, HinhThucTT, IDDonHang,
--     TraGop, TienCoc, DienGiai, TienHang, TienCK, CKBan, TienGio, PhiPhucVu, TienThue, TongTien)
--     LoaiCT 'HDBH' wholesale, 'HDBLe' retail, 'HDNH' restaurant bill (SoCT = bill no. MaHD); MaNV salesperson,
--     ThuNgan cashier/clerk, PhucVu waiter (staff codes); HinhThucTT payment type; TraGop=1 instalment sale;
--     TienCoc = paid when the invoice was made (deposit of an instalment sale, or the whole amount of a cash sale);
--     TienHang = sum of line ThanhTien; TienCK = line discounts ChietKhau+ChietKhau2; CKBan table discount; TienGio time charge;
--     PhiPhucVu service fee; TienThue = sum of line ThueGTGT; TongTien = TienHang - TienCK - CKBan + TienGio + PhiPhucVu + TienThue
--  S04T_HoaDonBanCT(ID PK, ID1, MaHang, MaKho, SoLuong, DonGia, ThanhTien, ChietKhau, ChietKhau2, ThueGTGT, GiaVon)
--     ThanhTien = SoLuong*DonGia; ChietKhau/ChietKhau2/ThueGTGT are amounts; GiaVon unit cost (TienVon = SoLuong*GiaVon)
--  S04T_TraHang(ID1 PK, LoaiCT 'TraHangKH', SoCT, SoHoaDon, NgayCT, MaKH, IDHoaDon, DienGiai, TienHang, TienThue, TongTien)  customer returns
--  S04T_TraHangCT(ID PK, ID1, MaHang, MaKho, SoLuong, DonGia, ThanhTien, ThueGTGT, GiaVon)
--  S04T_TraMon(ID2 PK, ID1 bill, NgayCT, MaHang, MaKho, SoLuong, DonGia, ThanhTien, MaNV, LyDo)   returned dishes (no stock/debt effect)
-- Cash and bank
--  S05T_ThuChiTien(ID1 PK, LoaiCT, SoCT, NgayCT, HinhThuc, MaKH, MaPhi, MaBoPhan, MaNV, NguoiNopNhan, IDHoaDon, LanTra, DienGiai, SoTien)
--     LoaiCT receipts 'TCN','TKH','TTK', payments 'CCN','CKH','CTK'; HinhThuc = S00T_HinhThucTT code ('TM' cash or a bank);
--     IDHoaDon = invoice paid (S04T_HoaDonBan/S03T_HoaDonMua ID1); LanTra = instalment no. 1..12 of an instalment sale
-- Balance rules (functions in common.sql; "before D" = NgayCT < D):
--  receivable(MaKH) = PHAITHU openings + S04T_HoaDonBan.TongTien - S04T_HoaDonBan.TienCoc - S04T_TraHang.TongTien
--                     - S05T_ThuChiTien.SoTien with LoaiCT TCN/TKH/TTK
--  payable(MaKH)    = PHAITRA openings + S03T_HoaDonMua.TongTien - S03T_TraHangNCC.TongTien - S05T_ThuChiTien.SoTien with LoaiCT CCN/CKH/CTK
--  cash(HinhThuc)   = TIEN openings + S05T_ThuChiTien receipts (TCN/TKH/TTK) - payments (CCN/CKH/CTK)
--  stock qty(MaHang, MaKho) = KHO openings + HoaDonMuaCT - TraHangNCCCT - HoaDonBanCT + TraHangCT
--                     + PNK/PNK_HH lines (MaKho) - PXK/PXK_HH lines (MaKho) - PCK lines (MaKho) + PCK lines (MaKhoNhap); Huy=1 ignored
--  stock value (same moves): KHO SoTien; in: HoaDonMuaCT ThanhTien+ChiPhi, TraHangCT SoLuong*GiaVon, PNK ThanhTien, PCK in ThanhTien;
--                     out: HoaDonBanCT SoLuong*GiaVon, TraHangNCCCT ThanhTien, PXK ThanhTien, PCK out ThanhTien

CREATE TABLE S00T_CongTy (ID INT PRIMARY KEY, CompanyName VARCHAR(200), CompanyAddress VARCHAR(300), Tel VARCHAR(50),
  Fax VARCHAR(50), Email VARCHAR(100), MaSoThue VARCHAR(50));
CREATE TABLE S00T_ThamSo (TenThamSo VARCHAR(50) PRIMARY KEY, GiaTri VARCHAR(200));
CREATE TABLE S00T_NgonNgu (TenForm VARCHAR(100), TenControl VARCHAR(100), NgonNgu VARCHAR(10), NoiDung VARCHAR(500),
  PRIMARY KEY (TenForm, TenControl, NgonNgu));
CREATE TABLE S00T_PhanQuyen (NguoiDung VARCHAR(50), TenForm VARCHAR(100), TenControl VARCHAR(100), ChoPhep TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (NguoiDung, TenForm, TenControl));
CREATE TABLE S00T_DinhDangLuoi (TenLuoi VARCHAR(100), NgonNgu VARCHAR(10), TenCot VARCHAR(100), TieuDe VARCHAR(200),
  DoRong INT, HienThi TINYINT NOT NULL DEFAULT 1, PRIMARY KEY (TenLuoi, NgonNgu, TenCot));

CREATE TABLE S00T_NhomKH (MaNhom VARCHAR(50) PRIMARY KEY, TenNhom VARCHAR(200));
CREATE TABLE S00T_KhachHang (MaKH VARCHAR(50) PRIMARY KEY, TenKH VARCHAR(200), MaNhom VARCHAR(50), DiaChi VARCHAR(300),
  DienThoai VARCHAR(50), MaSoThue VARCHAR(50), NgaySinh DATE, LaKH TINYINT NOT NULL DEFAULT 1, LaNCC TINYINT NOT NULL DEFAULT 0);
CREATE TABLE S00T_NhomHang (MaNhom VARCHAR(50) PRIMARY KEY, TenNhom VARCHAR(200), MaNhomCha VARCHAR(50));
CREATE TABLE S00T_HangHoa (MaHang VARCHAR(50) PRIMARY KEY, TenHang VARCHAR(200), DVT VARCHAR(50), MaNhom VARCHAR(50),
  BanHang TINYINT NOT NULL DEFAULT 1, NVL TINYINT NOT NULL DEFAULT 0, ThanhPham TINYINT NOT NULL DEFAULT 0,
  GiaVon DECIMAL(18,2) NOT NULL DEFAULT 0, GiaBan DECIMAL(18,2) NOT NULL DEFAULT 0);
CREATE TABLE S00T_KhoHang (MaKho VARCHAR(50) PRIMARY KEY, TenKho VARCHAR(200));
CREATE TABLE S00T_BoPhan (MaBoPhan VARCHAR(50) PRIMARY KEY, TenBoPhan VARCHAR(200));
CREATE TABLE S00T_NhanVien (MaNV VARCHAR(50) PRIMARY KEY, TenNV VARCHAR(200), MaBoPhan VARCHAR(50),
  ChiTieu DECIMAL(18,2) NOT NULL DEFAULT 0);
CREATE TABLE S00T_ChiPhi (MaPhi VARCHAR(50) PRIMARY KEY, TenPhi VARCHAR(200));
CREATE TABLE S00T_HinhThucTT (HinhThuc VARCHAR(50) PRIMARY KEY, TenHinhThuc VARCHAR(200), Loai VARCHAR(10) NOT NULL DEFAULT 'NH');
CREATE TABLE S00T_KhuVuc (MaKhuVuc VARCHAR(50) PRIMARY KEY, TenKhuVuc VARCHAR(200));
CREATE TABLE S00T_SoDuDauKy (ID INT AUTO_INCREMENT PRIMARY KEY, Loai VARCHAR(10) NOT NULL, NgayCT DATE NOT NULL,
  MaKH VARCHAR(50), HinhThuc VARCHAR(50), MaHang VARCHAR(50), MaKho VARCHAR(50),
  SoLuong DECIMAL(18,3) NOT NULL DEFAULT 0, SoTien DECIMAL(18,2) NOT NULL DEFAULT 0);

CREATE TABLE S01T_PhieuKho (ID1 VARCHAR(50) PRIMARY KEY, LoaiCT VARCHAR(20) NOT NULL, SoCT VARCHAR(50), NgayCT DATE NOT NULL,
  MaKH VARCHAR(50), MaNV VARCHAR(50), DienGiai VARCHAR(500));
CREATE TABLE S01T_PhieuKhoCT (ID INT AUTO_INCREMENT PRIMARY KEY, ID1 VARCHAR(50) NOT NULL, MaHang VARCHAR(50) NOT NULL,
  MaKho VARCHAR(50), MaKhoNhap VARCHAR(50), SoLuong DECIMAL(18,3) NOT NULL DEFAULT 0, GiaVon DECIMAL(18,2) NOT NULL DEFAULT 0,
  ThanhTien DECIMAL(18,2) NOT NULL DEFAULT 0, GhiChu VARCHAR(500), LoaiNX INT NOT NULL DEFAULT 0,
  STTien TINYINT NOT NULL DEFAULT 0, Huy TINYINT NOT NULL DEFAULT 0, KEY (ID1));

CREATE TABLE S03T_DonHangMua (ID1 VARCHAR(50) PRIMARY KEY, MaDDH VARCHAR(50), TenDDH VARCHAR(200), NgayCT DATE NOT NULL,
  NgayGiao DATE, MaKH VARCHAR(50), DienGiai VARCHAR(500));
CREATE TABLE S03T_DonHangMuaCT (ID INT AUTO_INCREMENT PRIMARY KEY, ID1 VARCHAR(50) NOT NULL, MaHang VARCHAR(50) NOT NULL,
  SoLuong DECIMAL(18,3) NOT NULL DEFAULT 0, DonGia DECIMAL(18,2) NOT NULL DEFAULT 0, ThanhTien DECIMAL(18,2) NOT NULL DEFAULT 0, KEY (ID1));
CREATE TABLE S03T_HoaDonMua (ID1 VARCHAR(50) PRIMARY KEY, LoaiCT VARCHAR(20) NOT NULL DEFAULT 'HDMH', SoCT VARCHAR(50),
  SoHoaDon VARCHAR(50), NgayCT DATE NOT NULL, MaKH VARCHAR(50), IDDonHang VARCHAR(50), DienGiai VARCHAR(500),
  TienHang DECIMAL(18,2) NOT NULL DEFAULT 0, TienThue DECIMAL(18,2) NOT NULL DEFAULT 0, ChiPhi DECIMAL(18,2) NOT NULL DEFAULT 0,
  TongTien DECIMAL(18,2) NOT NULL DEFAULT 0);
CREATE TABLE S03T_HoaDonMuaCT (ID INT AUTO_INCREMENT PRIMARY KEY, ID1 VARCHAR(50) NOT NULL, MaHang VARCHAR(50) NOT NULL,
  MaKho VARCHAR(50), SoLuong DECIMAL(18,3) NOT NULL DEFAULT 0, DonGia DECIMAL(18,2) NOT NULL DEFAULT 0,
  ThanhTien DECIMAL(18,2) NOT NULL DEFAULT 0, ThueGTGT DECIMAL(18,2) NOT NULL DEFAULT 0, ChiPhi DECIMAL(18,2) NOT NULL DEFAULT 0, KEY (ID1));
CREATE TABLE S03T_TraHangNCC (ID1 VARCHAR(50) PRIMARY KEY, LoaiCT VARCHAR(20) NOT NULL DEFAULT 'TraHangNCC', SoCT VARCHAR(50),
  SoHoaDon VARCHAR(50), NgayCT DATE NOT NULL, MaKH VARCHAR(50), IDHoaDon VARCHAR(50), DienGiai VARCHAR(500),
  TienHang DECIMAL(18,2) NOT NULL DEFAULT 0, TienThue DECIMAL(18,2) NOT NULL DEFAULT 0, TongTien DECIMAL(18,2) NOT NULL DEFAULT 0);
CREATE TABLE S03T_TraHangNCCCT (ID INT AUTO_INCREMENT PRIMARY KEY, ID1 VARCHAR(50) NOT NULL, MaHang VARCHAR(50) NOT NULL,
  MaKho VARCHAR(50), SoLuong DECIMAL(18,3) NOT NULL DEFAULT 0, DonGia DECIMAL(18,2) NOT NULL DEFAULT 0,
  ThanhTien DECIMAL(18,2) NOT NULL DEFAULT 0, ThueGTGT DECIMAL(18,2) NOT NULL DEFAULT 0, KEY (ID1));

CREATE TABLE S04T_DonHangBan (ID1 VARCHAR(50) PRIMARY KEY, MaDDH VARCHAR(50), TenDDH VARCHAR(200), NgayCT DATE NOT NULL,
  NgayGiao DATE, MaKH VARCHAR(50), DienGiai VARCHAR(500));
CREATE TABLE S04T_DonHangBanCT (ID INT AUTO_INCREMENT PRIMARY KEY, ID1 VARCHAR(50) NOT NULL, MaHang VARCHAR(50) NOT NULL,
  SoLuong DECIMAL(18,3) NOT NULL DEFAULT 0, DonGia DECIMAL(18,2) NOT NULL DEFAULT 0, ThanhTien DECIMAL(18,2) NOT NULL DEFAULT 0, KEY (ID1));
CREATE TABLE S04T_HoaDonBan (ID1 VARCHAR(50) PRIMARY KEY, LoaiCT VARCHAR(20) NOT NULL DEFAULT 'HDBH', SoCT VARCHAR(50),
  SoHoaDon VARCHAR(50), NgayCT DATE NOT NULL, MaKH VARCHAR(50), MaNV VARCHAR(50), ThuNgan VARCHAR(50), PhucVu VARCHAR(50),
  MaKhuVuc VARCHAR(50), MaBan VARCHAR(50), HinhThucTT VARCHAR(50), IDDonHang VARCHAR(50),
  TraGop TINYINT NOT NULL DEFAULT 0, TienCoc DECIMAL(18,2) NOT NULL DEFAULT 0, DienGiai VARCHAR(500),
  TienHang DECIMAL(18,2) NOT NULL DEFAULT 0, TienCK DECIMAL(18,2) NOT NULL DEFAULT 0, CKBan DECIMAL(18,2) NOT NULL DEFAULT 0,
  TienGio DECIMAL(18,2) NOT NULL DEFAULT 0, PhiPhucVu DECIMAL(18,2) NOT NULL DEFAULT 0, TienThue DECIMAL(18,2) NOT NULL DEFAULT 0,
  TongTien DECIMAL(18,2) NOT NULL DEFAULT 0);
CREATE TABLE S04T_HoaDonBanCT (ID INT AUTO_INCREMENT PRIMARY KEY, ID1 VARCHAR(50) NOT NULL, MaHang VARCHAR(50) NOT NULL,
  MaKho VARCHAR(50), SoLuong DECIMAL(18,3) NOT NULL DEFAULT 0, DonGia DECIMAL(18,2) NOT NULL DEFAULT 0,
  ThanhTien DECIMAL(18,2) NOT NULL DEFAULT 0, ChietKhau DECIMAL(18,2) NOT NULL DEFAULT 0, ChietKhau2 DECIMAL(18,2) NOT NULL DEFAULT 0,
  ThueGTGT DECIMAL(18,2) NOT NULL DEFAULT 0, GiaVon DECIMAL(18,2) NOT NULL DEFAULT 0, KEY (ID1));
CREATE TABLE S04T_TraHang (ID1 VARCHAR(50) PRIMARY KEY, LoaiCT VARCHAR(20) NOT NULL DEFAULT 'TraHangKH', SoCT VARCHAR(50),
  SoHoaDon VARCHAR(50), NgayCT DATE NOT NULL, MaKH VARCHAR(50), IDHoaDon VARCHAR(50), DienGiai VARCHAR(500),
  TienHang DECIMAL(18,2) NOT NULL DEFAULT 0, TienThue DECIMAL(18,2) NOT NULL DEFAULT 0, TongTien DECIMAL(18,2) NOT NULL DEFAULT 0);
CREATE TABLE S04T_TraHangCT (ID INT AUTO_INCREMENT PRIMARY KEY, ID1 VARCHAR(50) NOT NULL, MaHang VARCHAR(50) NOT NULL,
  MaKho VARCHAR(50), SoLuong DECIMAL(18,3) NOT NULL DEFAULT 0, DonGia DECIMAL(18,2) NOT NULL DEFAULT 0,
  ThanhTien DECIMAL(18,2) NOT NULL DEFAULT 0, ThueGTGT DECIMAL(18,2) NOT NULL DEFAULT 0, GiaVon DECIMAL(18,2) NOT NULL DEFAULT 0, KEY (ID1));
CREATE TABLE S04T_TraMon (ID2 VARCHAR(50) PRIMARY KEY, ID1 VARCHAR(50), NgayCT DATE NOT NULL, MaHang VARCHAR(50) NOT NULL,
  MaKho VARCHAR(50), SoLuong DECIMAL(18,3) NOT NULL DEFAULT 0, DonGia DECIMAL(18,2) NOT NULL DEFAULT 0,
  ThanhTien DECIMAL(18,2) NOT NULL DEFAULT 0, MaNV VARCHAR(50), LyDo VARCHAR(500));

CREATE TABLE S05T_ThuChiTien (ID1 VARCHAR(50) PRIMARY KEY, LoaiCT VARCHAR(20) NOT NULL, SoCT VARCHAR(50), NgayCT DATE NOT NULL,
  HinhThuc VARCHAR(50) NOT NULL DEFAULT 'TM', MaKH VARCHAR(50), MaPhi VARCHAR(50), MaBoPhan VARCHAR(50), MaNV VARCHAR(50),
  NguoiNopNhan VARCHAR(200), IDHoaDon VARCHAR(50), LanTra INT, DienGiai VARCHAR(500), SoTien DECIMAL(18,2) NOT NULL DEFAULT 0);

-- rows a first start needs
INSERT INTO S00T_CongTy (ID, CompanyName, CompanyAddress, Tel) VALUES (1, 'CÔNG TY', '', '');
INSERT INTO S00T_ThamSo (TenThamSo, GiaTri) VALUES ('FormatDate', 'dd/MM/yyyy'), ('FormatNumExcel', '#,##0.##'),
  ('FormatNumReport', '#,##0.##');
INSERT INTO S00T_HinhThucTT (HinhThuc, TenHinhThuc, Loai) VALUES ('TM', 'Tiền mặt', 'TM');
