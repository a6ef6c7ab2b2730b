-- Lookups and opening-balance functions: 2024 dates, codes with 3. Every function is asked at 2024-03-01;
-- each kind of document has one entry before that date and one after it, which must not count.
INSERT INTO S00T_NhomHang (MaNhom, TenNhom) VALUES ('NH3A', 'Nhóm hàng 3A');
INSERT INTO S00T_HangHoa (MaHang, TenHang, DVT, MaNhom) VALUES ('HH3A', 'Hàng 3A', 'Cái', 'NH3A');
INSERT INTO S00T_KhoHang (MaKho, TenKho) VALUES ('K3A', 'Kho 3A'), ('K3B', 'Kho 3B');
INSERT INTO S00T_KhachHang (MaKH, TenKH, LaKH, LaNCC) VALUES ('KH3O''B', 'Khách 3 O''Brien', 1, 0), ('NCC3A', 'Nhà cung cấp 3A', 0, 1);
INSERT INTO S00T_HinhThucTT (HinhThuc, TenHinhThuc, Loai) VALUES ('NH3', 'Ngân hàng 3', 'NH');
INSERT INTO S00T_SoDuDauKy (Loai, NgayCT, MaKH, HinhThuc, MaHang, MaKho, SoLuong, SoTien) VALUES
  ('PHAITHU', '2024-01-01', 'KH3O''B', NULL, NULL, NULL, 0, 100), ('PHAITRA', '2024-01-01', 'NCC3A', NULL, NULL, NULL, 0, 300),
  ('TIEN', '2024-01-01', NULL, 'NH3', NULL, NULL, 0, 1000), ('KHO', '2024-01-01', NULL, NULL, 'HH3A', 'K3A', 10, 100),
  ('PHAITHU', '2024-03-01', 'KH3O''B', NULL, NULL, NULL, 0, 9);
-- receivable at 2024-03-01: 100 + (500 - 100) - 50 - 200 = 250
INSERT INTO S04T_HoaDonBan (ID1, SoCT, NgayCT, MaKH, TienCoc, TienHang, TongTien) VALUES
  ('HD3-01', 'HD3-01', '2024-02-10', 'KH3O''B', 100, 500, 500), ('HD3-02', 'HD3-02', '2024-03-05', 'KH3O''B', 0, 999, 999);
INSERT INTO S04T_HoaDonBanCT (ID1, MaHang, MaKho, SoLuong, DonGia, ThanhTien) VALUES
  ('HD3-01', 'HH3A', 'K3A', 2, 250, 500), ('HD3-02', 'HH3A', 'K3A', 3, 333, 999);
INSERT INTO S04T_TraHang (ID1, SoCT, NgayCT, MaKH, TongTien) VALUES ('TH3-01', 'TH3-01', '2024-02-12', 'KH3O''B', 50);
-- payable at 2024-03-01: 300 + 1000 - 100 - 400 = 800; bank NH3: 1000 + 200 - 400 = 800
INSERT INTO S03T_HoaDonMua (ID1, SoCT, NgayCT, MaKH, TienHang, TongTien) VALUES
  ('MH3-01', 'MH3-01', '2024-02-10', 'NCC3A', 1000, 1000), ('MH3-02', 'MH3-02', '2024-03-05', 'NCC3A', 777, 777);
INSERT INTO S03T_HoaDonMuaCT (ID1, MaHang, MaKho, SoLuong, DonGia, ThanhTien) VALUES
  ('MH3-01', 'HH3A', 'K3A', 5, 200, 1000), ('MH3-02', 'HH3A', 'K3A', 4, 194.25, 777);
INSERT INTO S03T_TraHangNCC (ID1, SoCT, NgayCT, MaKH, TongTien) VALUES ('TN3-01', 'TN3-01', '2024-02-12', 'NCC3A', 100);
INSERT INTO S05T_ThuChiTien (ID1, LoaiCT, SoCT, NgayCT, HinhThuc, MaKH, SoTien) VALUES
  ('T3-01', 'TCN', 'T3-01', '2024-02-15', 'NH3', 'KH3O''B', 200), ('C3-01', 'CCN', 'C3-01', '2024-02-15', 'NH3', 'NCC3A', 400),
  ('T3-02', 'TCN', 'T3-02', '2024-03-10', 'NH3', 'KH3O''B', 55), ('C3-02', 'CCN', 'C3-02', '2024-03-10', 'NH3', 'NCC3A', 66);
-- stock of HH3A at 2024-03-01: K3A 10 + 5 - 2 - 1 (moved to K3B) = 12; all warehouses 13
INSERT INTO S01T_PhieuKho (ID1, LoaiCT, SoCT, NgayCT) VALUES ('CK3-01', 'PCK', 'CK3-01', '2024-02-20');
INSERT INTO S01T_PhieuKhoCT (ID1, MaHang, MaKho, MaKhoNhap, SoLuong, GiaVon, ThanhTien) VALUES ('CK3-01', 'HH3A', 'K3A', 'K3B', 1, 100, 100);
