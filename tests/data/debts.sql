-- Receivable/payable reports: documents of 2025-07, openings from documents of 2025-06, codes with 7.
-- Receipts and payments use the own bank account NH7 so the cash book of the other data sets stays untouched.
INSERT INTO S00T_NhomKH (MaNhom, TenNhom) VALUES ('N7A', 'Nhóm 7A'), ('N7B', 'Nhóm 7B');
INSERT INTO S00T_KhachHang (MaKH, TenKH, MaNhom, DiaChi, LaKH, LaNCC) VALUES
  ('KH7A', 'Khách 7A', 'N7A', 'Hà Nội', 1, 0), ('KH7B', 'Khách 7B', 'N7A', '', 1, 0), ('KH7C', 'Khách 7C', 'N7B', '', 1, 0),
  ('NCC7A', 'Nhà cung cấp 7A', 'N7A', '', 0, 1), ('NCC7B', 'Nhà cung cấp 7B', 'N7B', '', 0, 1);
INSERT INTO S00T_HinhThucTT (HinhThuc, TenHinhThuc, Loai) VALUES ('NH7', 'Ngân hàng 7', 'NH');
INSERT INTO S00T_SoDuDauKy (Loai, NgayCT, MaKH, SoTien) VALUES ('PHAITHU', '2025-06-01', 'KH7A', 1000000),
  ('PHAITRA', '2025-06-01', 'NCC7A', 2000000);
-- sales: KH7A opening 1,000,000 + 400,000 - 300,000 = 1,100,000; July +800,000 -50,000 -200,000
-- KH7B July invoice paid in full at sale; KH7C instalment sales (HD7-00 in June, HD7-04 in July)
INSERT INTO S04T_HoaDonBan (ID1, LoaiCT, SoCT, SoHoaDon, NgayCT, MaKH, TraGop, TienCoc, TienHang, TongTien) VALUES
  ('HD7-01', 'HDBH', 'HD7-01', '0000701', '2025-06-10', 'KH7A', 0, 100000, 500000, 500000),
  ('HD7-00', 'HDBH', 'HD7-00', '0000700', '2025-06-15', 'KH7C', 1, 100000, 600000, 600000),
  ('HD7-02', 'HDBH', 'HD7-02', '0000702', '2025-07-05', 'KH7A', 0, 0, 800000, 800000),
  ('HD7-03', 'HDBH', 'HD7-03', '0000703', '2025-07-12', 'KH7B', 0, 600000, 600000, 600000),
  ('HD7-04', 'HDBH', 'HD7-04', '0000704', '2025-07-15', 'KH7C', 1, 200000, 1200000, 1200000);
INSERT INTO S04T_TraHang (ID1, SoCT, NgayCT, MaKH, IDHoaDon, TienHang, TongTien) VALUES
  ('TH7-01', 'TH7-01', '2025-07-08', 'KH7A', 'HD7-02', 50000, 50000);
INSERT INTO S05T_ThuChiTien (ID1, LoaiCT, SoCT, NgayCT, HinhThuc, MaKH, IDHoaDon, LanTra, SoTien) VALUES
  ('T7-01', 'TCN', 'T7-01', '2025-06-20', 'NH7', 'KH7A', NULL, NULL, 300000),
  ('T7-05', 'TCN', 'T7-05', '2025-06-25', 'NH7', 'KH7C', 'HD7-00', 1, 200000),
  ('T7-02', 'TKH', 'T7-02', '2025-07-10', 'NH7', 'KH7A', 'HD7-02', NULL, 200000),
  ('T7-03', 'TCN', 'T7-03', '2025-07-20', 'NH7', 'KH7C', 'HD7-04', 1, 300000),
  ('T7-06', 'TCN', 'T7-06', '2025-07-25', 'NH7', 'KH7C', 'HD7-00', 2, 100000),
  ('T7-04', 'TCN', 'T7-04', '2025-07-28', 'NH7', 'KH7C', 'HD7-04', 2, 250000),
-- payments: NCC7A opening 2,000,000 + 1,000,000 - 500,000 = 2,500,000; July +1,500,000 -100,000 -400,000
  ('C7-01', 'CCN', 'C7-01', '2025-06-22', 'NH7', 'NCC7A', NULL, NULL, 500000),
  ('C7-02', 'CKH', 'C7-02', '2025-07-11', 'NH7', 'NCC7A', 'MH7-02', NULL, 400000),
  ('C7-03', 'CCN', 'C7-03', '2025-07-18', 'NH7', 'NCC7B', 'MH7-03', NULL, 700000);
INSERT INTO S03T_HoaDonMua (ID1, SoCT, SoHoaDon, NgayCT, MaKH, TienHang, TongTien) VALUES
  ('MH7-01', 'MH7-01', '0000711', '2025-06-12', 'NCC7A', 1000000, 1000000),
  ('MH7-02', 'MH7-02', '0000712', '2025-07-06', 'NCC7A', 1500000, 1500000),
  ('MH7-03', 'MH7-03', '0000713', '2025-07-16', 'NCC7B', 700000, 700000);
INSERT INTO S03T_TraHangNCC (ID1, SoCT, NgayCT, MaKH, IDHoaDon, TienHang, TongTien) VALUES
  ('TN7-01', 'TN7-01', '2025-07-09', 'NCC7A', 'MH7-02', 100000, 100000);
