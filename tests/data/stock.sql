-- Purchase and stock reports: documents of 2025-05, openings from documents of 2025-04, codes with 6.
-- Payables are settled on 2025-05-31 from the own bank account NH6 and the sale is paid at once, so
-- later debt and cash reports of the other data sets see nothing of this.
INSERT INTO S00T_NhomKH (MaNhom, TenNhom) VALUES ('N6', 'Nhà cung cấp 6');
INSERT INTO S00T_KhachHang (MaKH, TenKH, MaNhom, LaKH, LaNCC) VALUES ('NCC6A', 'Nhà cung cấp 6A', 'N6', 0, 1),
  ('NCC6B', 'Nhà cung cấp 6B', 'N6', 0, 1), ('KH6A', 'Khách 6A', NULL, 1, 0);
INSERT INTO S00T_NhomHang (MaNhom, TenNhom) VALUES ('NH6A', 'Đồ uống 6'), ('NH6B', 'Nguyên liệu 6');
INSERT INTO S00T_HangHoa (MaHang, TenHang, DVT, MaNhom, BanHang, NVL) VALUES ('HH6A', 'Cà phê 6', 'kg', 'NH6A', 1, 0),
  ('HH6B', 'Sữa 6', 'hộp', 'NH6A', 1, 0), ('HH6C', 'Đường 6', 'kg', 'NH6B', 0, 1);
INSERT INTO S00T_KhoHang (MaKho, TenKho) VALUES ('K6A', 'Kho 6A'), ('K6B', 'Kho 6B');
INSERT INTO S00T_HinhThucTT (HinhThuc, TenHinhThuc, Loai) VALUES ('NH6', 'Ngân hàng 6', 'NH');
-- on 2025-05-01: HH6A/K6A 10 - 2 = 8 (800,000), HH6B/K6A 20 (400,000)
INSERT INTO S00T_SoDuDauKy (Loai, NgayCT, HinhThuc, MaHang, MaKho, SoLuong, SoTien) VALUES
  ('KHO', '2025-04-01', NULL, 'HH6A', 'K6A', 10, 1000000), ('TIEN', '2025-04-01', 'NH6', NULL, NULL, 0, 930000);
INSERT INTO S01T_PhieuKho (ID1, LoaiCT, SoCT, NgayCT, DienGiai) VALUES ('PNK6-01', 'PNK', 'PNK6-01', '2025-04-10', 'Nhập'),
  ('PXK6-01', 'PXK', 'PXK6-01', '2025-04-20', 'Xuất'), ('PCK6-01', 'PCK', 'PCK6-01', '2025-05-18', 'Chuyển kho'),
  ('PXK6-02', 'PXK_HH', 'PXK6-02', '2025-05-25', 'Xuất'), ('PNK6-02', 'PNK_HH', 'PNK6-02', '2025-05-26', 'Nhập');
INSERT INTO S01T_PhieuKhoCT (ID1, MaHang, MaKho, MaKhoNhap, SoLuong, GiaVon, ThanhTien, Huy) VALUES
  ('PNK6-01', 'HH6B', 'K6A', NULL, 20, 20000, 400000, 0), ('PXK6-01', 'HH6A', 'K6A', NULL, 2, 100000, 200000, 0),
  ('PCK6-01', 'HH6A', 'K6A', 'K6B', 3, 100000, 300000, 0), ('PCK6-01', 'HH6B', 'K6A', 'K6B', 5, 20000, 100000, 1),
  ('PXK6-02', 'HH6B', 'K6A', NULL, 4, 20000, 80000, 0), ('PNK6-02', 'HH6C', 'K6B', NULL, 2, 15000, 30000, 0);
INSERT INTO S03T_DonHangMua (ID1, MaDDH, TenDDH, NgayCT, NgayGiao, MaKH) VALUES
  ('DHM6-01', 'DHM6-01', 'Đơn 6A', '2025-05-02', '2025-05-06', 'NCC6A'), ('DHM6-02', 'DHM6-02', 'Đơn 6B', '2025-05-10', '2025-05-12', 'NCC6B');
INSERT INTO S03T_DonHangMuaCT (ID1, MaHang, SoLuong, DonGia, ThanhTien) VALUES ('DHM6-01', 'HH6A', 8, 110000, 880000),
  ('DHM6-01', 'HH6C', 10, 15000, 150000), ('DHM6-02', 'HH6B', 10, 21000, 210000);
INSERT INTO S03T_HoaDonMua (ID1, SoCT, SoHoaDon, NgayCT, MaKH, IDDonHang, TienHang, TienThue, ChiPhi, TongTien) VALUES
  ('MH6-01', 'MH6-01', '0000601', '2025-05-05', 'NCC6A', 'DHM6-01', 700000, 70000, 50000, 820000),
  ('MH6-02', 'MH6-02', '0000602', '2025-05-12', 'NCC6B', 'DHM6-02', 210000, 21000, 0, 231000);
INSERT INTO S03T_HoaDonMuaCT (ID1, MaHang, MaKho, SoLuong, DonGia, ThanhTien, ThueGTGT, ChiPhi) VALUES
  ('MH6-01', 'HH6A', 'K6A', 5, 110000, 550000, 55000, 50000), ('MH6-01', 'HH6C', 'K6B', 10, 15000, 150000, 15000, 0),
  ('MH6-02', 'HH6B', 'K6A', 10, 21000, 210000, 21000, 0);
INSERT INTO S03T_TraHangNCC (ID1, SoCT, SoHoaDon, NgayCT, MaKH, IDHoaDon, TienHang, TienThue, TongTien) VALUES
  ('TN6-01', 'TN6-01', '0000601', '2025-05-15', 'NCC6A', 'MH6-01', 110000, 11000, 121000);
INSERT INTO S03T_TraHangNCCCT (ID1, MaHang, MaKho, SoLuong, DonGia, ThanhTien, ThueGTGT) VALUES
  ('TN6-01', 'HH6A', 'K6A', 1, 110000, 110000, 11000);
INSERT INTO S04T_HoaDonBan (ID1, LoaiCT, SoCT, NgayCT, MaKH, TienCoc, TienHang, TongTien) VALUES
  ('BH6-01', 'HDBH', 'BH6-01', '2025-05-20', 'KH6A', 300000, 300000, 300000);
INSERT INTO S04T_HoaDonBanCT (ID1, MaHang, MaKho, SoLuong, DonGia, ThanhTien, GiaVon) VALUES
  ('BH6-01', 'HH6A', 'K6B', 2, 150000, 300000, 100000);
INSERT INTO S05T_ThuChiTien (ID1, LoaiCT, SoCT, NgayCT, HinhThuc, MaKH, SoTien) VALUES
  ('C6-01', 'CCN', 'C6-01', '2025-05-31', 'NH6', 'NCC6A', 699000), ('C6-02', 'CCN', 'C6-02', '2025-05-31', 'NH6', 'NCC6B', 231000);
