-- Revenue, customer returns, sales-line export, birthdays: March 2025, codes with 5. The month/year
-- reports use Nov 2030 - Feb 2031, which no other data set touches. Cash sales (TienCoc) and the returns leave
-- every KH5 receivable at 0; the expense goes through bank NH5 so no one else's cash balance moves.
INSERT INTO S00T_NhomHang (MaNhom, TenNhom) VALUES ('NH5A', 'Đồ uống 5'), ('NH5B', 'Món ăn 5');
INSERT INTO S00T_HangHoa (MaHang, TenHang, DVT, MaNhom, ThanhPham, GiaVon, GiaBan) VALUES
  ('HH5A', 'Nước cam 5', 'Ly', 'NH5A', 1, 6000, 10000), ('HH5B', 'Sinh tố 5', 'Ly', 'NH5A', 1, 10000, 25000),
  ('HH5C', 'Cơm gà 5', 'Dĩa', 'NH5B', 1, 30000, 50000);
INSERT INTO S00T_KhoHang (MaKho, TenKho) VALUES ('K5', 'Kho 5'), ('K5B', 'Kho 5B');
INSERT INTO S00T_ChiPhi (MaPhi, TenPhi) VALUES ('CP5', 'Điện nước 5');
INSERT INTO S00T_HinhThucTT (HinhThuc, TenHinhThuc, Loai) VALUES ('NH5', 'Ngân hàng 5', 'NH');
-- birthdays: March (two), year end (two), 1 April (just outside March), KH5N on the 15th of next month
INSERT INTO S00T_KhachHang (MaKH, TenKH, NgaySinh) VALUES ('KH5A', 'Khách 5A', '1980-03-15'), ('KH5B', 'Khách 5B', '1995-03-31'),
  ('KH5C', 'Khách 5C', '2001-12-28'), ('KH5D', 'Khách 5D', '1970-01-05'), ('KH5E', 'Khách 5E', '1990-04-01'),
  ('KH5N', 'Khách 5N', DATE_FORMAT(CURDATE() + INTERVAL 1 MONTH, '1985-%m-15'));
-- 03/03: HD5-01 wholesale + HD5-02 restaurant bill (table discount, time charge, service fee); 10/03: HD5-03 retail
INSERT INTO S04T_HoaDonBan (ID1, LoaiCT, SoCT, SoHoaDon, NgayCT, MaKH, TienCoc, TienHang, TienCK, CKBan, TienGio, PhiPhucVu,
  TienThue, TongTien) VALUES
  ('HD5-01', 'HDBH', 'HD5-01', '0005001', '2025-03-03', 'KH5A', 192500, 200000, 5000, 0, 0, 0, 19500, 214500),
  ('HD5-02', 'HDNH', 'HD5-02', NULL, '2025-03-03', 'KH5B', 42500, 100000, 0, 10000, 20000, 5000, 10000, 125000),
  ('HD5-03', 'HDBLe', 'HD5-03', NULL, '2025-03-10', 'KH5A', 51700, 50000, 3000, 0, 0, 0, 4700, 51700),
  ('HD5-10', 'HDBH', 'HD5-10', NULL, '2030-11-30', 'KH5C', 22000, 20000, 0, 0, 0, 0, 2000, 22000),
  ('HD5-11', 'HDBH', 'HD5-11', NULL, '2030-12-30', 'KH5C', 33000, 30000, 0, 0, 0, 0, 3000, 33000),
  ('HD5-12', 'HDBH', 'HD5-12', NULL, '2031-01-02', 'KH5D', 49500, 50000, 5000, 0, 0, 0, 4500, 49500),
  ('HD5-13', 'HDBH', 'HD5-13', NULL, '2031-02-01', 'KH5D', 11000, 10000, 0, 0, 0, 0, 1000, 11000);
INSERT INTO S04T_HoaDonBanCT (ID1, MaHang, MaKho, SoLuong, DonGia, ThanhTien, ChietKhau, ChietKhau2, ThueGTGT, GiaVon) VALUES
  ('HD5-01', 'HH5A', 'K5', 10, 10000, 100000, 5000, 0, 9500, 6000), ('HD5-01', 'HH5C', 'K5', 2, 50000, 100000, 0, 0, 10000, 30000),
  ('HD5-02', 'HH5B', 'K5B', 4, 25000, 100000, 0, 0, 10000, 10000),
  ('HD5-03', 'HH5A', 'K5', 5, 10000, 50000, 2000, 1000, 4700, 6000),
  ('HD5-10', 'HH5A', 'K5', 2, 10000, 20000, 0, 0, 2000, 6000), ('HD5-11', 'HH5A', 'K5', 3, 10000, 30000, 0, 0, 3000, 6000),
  ('HD5-12', 'HH5C', 'K5', 1, 50000, 50000, 5000, 0, 4500, 30000), ('HD5-13', 'HH5A', 'K5', 1, 10000, 10000, 0, 0, 1000, 6000);
INSERT INTO S04T_TraHang (ID1, SoCT, NgayCT, MaKH, IDHoaDon, TienHang, TienThue, TongTien) VALUES
  ('TH5-01', 'TH5-01', '2025-03-12', 'KH5A', 'HD5-01', 20000, 2000, 22000),
  ('TH5-02', 'TH5-02', '2025-03-20', 'KH5B', 'HD5-02', 75000, 7500, 82500);
INSERT INTO S04T_TraHangCT (ID1, MaHang, MaKho, SoLuong, DonGia, ThanhTien, ThueGTGT, GiaVon) VALUES
  ('TH5-01', 'HH5A', 'K5', 2, 10000, 20000, 2000, 6000),
  ('TH5-02', 'HH5B', 'K5B', 1, 25000, 25000, 2500, 10000), ('TH5-02', 'HH5C', 'K5', 1, 50000, 50000, 5000, 30000);
-- an expense (counted by the income statement) and a payment without an expense code (not counted)
INSERT INTO S05T_ThuChiTien (ID1, LoaiCT, SoCT, NgayCT, HinhThuc, MaPhi, SoTien) VALUES
  ('C5-01', 'CKH', 'C5-01', '2025-03-15', 'NH5', 'CP5', 30000), ('C5-02', 'CKH', 'C5-02', '2025-03-16', 'NH5', NULL, 8000);
