-- Sales reports: January 2025, codes prefixed 4. One February invoice lies outside the range.
INSERT INTO S00T_NhomKH (MaNhom, TenNhom) VALUES ('N4KA', 'Nhóm khách 4A'), ('N4KB', 'Nhóm khách 4B');
INSERT INTO S00T_KhachHang (MaKH, TenKH, MaNhom) VALUES ('KH4A', 'Khách 4A', 'N4KA'), ('KH4B', 'Khách 4B', 'N4KA'),
  ('KH4C', 'Khách 4C', 'N4KB');
INSERT INTO S00T_NhomHang (MaNhom, TenNhom, MaNhomCha) VALUES ('N4HC', 'Nhóm cha 4', NULL), ('N4H1', 'Nhóm hàng 4-1', 'N4HC'),
  ('N4H2', 'Nhóm hàng 4-2', 'N4HC'), ('N4H3', 'Nhóm hàng 4-3', NULL);
INSERT INTO S00T_HangHoa (MaHang, TenHang, DVT, MaNhom, GiaVon, GiaBan) VALUES ('HH4A', 'Hàng 4A', 'Cái', 'N4H1', 60000, 100000),
  ('HH4B', 'Hàng 4B', 'Cái', 'N4H1', 30000, 50000), ('HH4C', 'Hàng 4C', 'Hộp', 'N4H2', 150000, 200000),
  ('HH4D', 'Hàng 4D', 'Kg', 'N4H3', 50000, 80000);
INSERT INTO S00T_KhoHang (MaKho, TenKho) VALUES ('K4', 'Kho 4'), ('K4B', 'Kho 4B');
INSERT INTO S00T_NhanVien (MaNV, TenNV, ChiTieu) VALUES ('NV4A', 'Nhân viên 4A', 5000000), ('NV4B', 'Nhân viên 4B', 2000000);

INSERT INTO S04T_DonHangBan (ID1, MaDDH, TenDDH, NgayCT, NgayGiao, MaKH) VALUES
  ('DDH4-1', 'DDH4-001', 'Đơn hàng 4A', '2025-01-03', '2025-01-10', 'KH4A'),
  ('DDH4-2', 'DDH4-002', 'Đơn hàng 4B', '2025-01-15', '2025-01-25', 'KH4B');
INSERT INTO S04T_DonHangBanCT (ID1, MaHang, SoLuong, DonGia, ThanhTien) VALUES ('DDH4-1', 'HH4A', 15, 100000, 1500000),
  ('DDH4-1', 'HH4C', 5, 200000, 1000000), ('DDH4-2', 'HH4B', 6, 50000, 300000);

INSERT INTO S04T_HoaDonBan (ID1, LoaiCT, SoCT, SoHoaDon, NgayCT, MaKH, MaNV, IDDonHang, TienHang, TienCK, CKBan, PhiPhucVu,
  TienThue, TongTien) VALUES
  ('HD4-1', 'HDBH', 'BH4-001', '0004001', '2025-01-05', 'KH4A', 'NV4A', 'DDH4-1', 2000000, 70000, 0, 0, 193000, 2123000),
  ('HD4-2', 'HDBH', 'BH4-002', '0004002', '2025-01-12', 'KH4B', 'NV4B', 'DDH4-2', 500000, 0, 10000, 0, 50000, 540000),
  ('HD4-3', 'HDBLe', 'BL4-001', NULL, '2025-01-20', 'KH4C', 'NV4A', NULL, 240000, 0, 0, 10000, 0, 250000),
  ('HD4-4', 'HDBH', 'BH4-003', '0004003', '2025-02-01', 'KH4A', 'NV4A', 'DDH4-1', 700000, 0, 0, 0, 0, 700000);
INSERT INTO S04T_HoaDonBanCT (ID1, MaHang, MaKho, SoLuong, DonGia, ThanhTien, ChietKhau, ChietKhau2, ThueGTGT, GiaVon) VALUES
  ('HD4-1', 'HH4A', 'K4', 10, 100000, 1000000, 50000, 0, 95000, 60000),
  ('HD4-1', 'HH4C', 'K4', 5, 200000, 1000000, 0, 20000, 98000, 150000),
  ('HD4-2', 'HH4A', 'K4B', 4, 100000, 400000, 0, 0, 40000, 60000),
  ('HD4-2', 'HH4B', 'K4B', 2, 50000, 100000, 0, 0, 10000, 30000),
  ('HD4-3', 'HH4D', 'K4', 3, 80000, 240000, 0, 0, 0, 50000),
  ('HD4-4', 'HH4A', 'K4', 7, 100000, 700000, 0, 0, 0, 60000);

INSERT INTO S04T_TraHang (ID1, SoCT, NgayCT, MaKH, IDHoaDon, TienHang, TienThue, TongTien) VALUES
  ('TH4-1', 'TH4-001', '2025-01-25', 'KH4A', 'HD4-1', 100000, 9500, 109500);
INSERT INTO S04T_TraHangCT (ID1, MaHang, MaKho, SoLuong, DonGia, ThanhTien, ThueGTGT, GiaVon) VALUES
  ('TH4-1', 'HH4A', 'K4', 1, 100000, 100000, 9500, 60000);
