-- Drill-down: one document of each kind the reports open, all in 2025-11, codes with D.
-- Stock of HHDA in KDA: +10 bought, -1 returned, +2 received, -1 issued, -2 moved to KDB, -3 sold (HDBH),
-- -1 sold (HDBLe) = 4 (400,000); HHDB in KDA: +5 received = 5 (100,000).
INSERT INTO S00T_NhomKH (MaNhom, TenNhom) VALUES ('NDA', 'Nhóm D');
INSERT INTO S00T_KhachHang (MaKH, TenKH, MaNhom, LaKH, LaNCC) VALUES ('KHDA', 'Khách DA', 'NDA', 1, 0),
  ('NCCDA', 'Nhà cung cấp DA', 'NDA', 0, 1);
INSERT INTO S00T_NhomHang (MaNhom, TenNhom) VALUES ('NHDA', 'Hàng D');
INSERT INTO S00T_HangHoa (MaHang, TenHang, DVT, MaNhom, BanHang, NVL) VALUES ('HHDA', 'Hàng DA', 'cái', 'NHDA', 1, 0),
  ('HHDB', 'Hàng DB', 'hộp', 'NHDA', 1, 0);
INSERT INTO S00T_KhoHang (MaKho, TenKho) VALUES ('KDA', 'Kho DA'), ('KDB', 'Kho DB');
INSERT INTO S00T_HinhThucTT (HinhThuc, TenHinhThuc, Loai) VALUES ('NHDA', 'Ngân hàng DA', 'NH');
INSERT INTO S03T_HoaDonMua (ID1, SoCT, SoHoaDon, NgayCT, MaKH, TienHang, TienThue, ChiPhi, TongTien) VALUES
  ('DMH-01', 'DMH-01', '00D01', '2025-11-03', 'NCCDA', 1000000, 100000, 0, 1100000);
INSERT INTO S03T_HoaDonMuaCT (ID1, MaHang, MaKho, SoLuong, DonGia, ThanhTien, ThueGTGT, ChiPhi) VALUES
  ('DMH-01', 'HHDA', 'KDA', 10, 100000, 1000000, 100000, 0);
INSERT INTO S03T_TraHangNCC (ID1, SoCT, SoHoaDon, NgayCT, MaKH, IDHoaDon, TienHang, TienThue, TongTien) VALUES
  ('DTN-01', 'DTN-01', '00D01', '2025-11-05', 'NCCDA', 'DMH-01', 100000, 10000, 110000);
INSERT INTO S03T_TraHangNCCCT (ID1, MaHang, MaKho, SoLuong, DonGia, ThanhTien, ThueGTGT) VALUES
  ('DTN-01', 'HHDA', 'KDA', 1, 100000, 100000, 10000);
INSERT INTO S01T_PhieuKho (ID1, LoaiCT, SoCT, NgayCT, DienGiai) VALUES ('DPN-01', 'PNK', 'DPN-01', '2025-11-06', 'Nhập D'),
  ('DPX-01', 'PXK', 'DPX-01', '2025-11-07', 'Xuất D'), ('DPC-01', 'PCK', 'DPC-01', '2025-11-08', 'Chuyển D');
INSERT INTO S01T_PhieuKhoCT (ID1, MaHang, MaKho, MaKhoNhap, SoLuong, GiaVon, ThanhTien) VALUES
  ('DPN-01', 'HHDA', 'KDA', NULL, 2, 100000, 200000), ('DPN-01', 'HHDB', 'KDA', NULL, 5, 20000, 100000),
  ('DPX-01', 'HHDA', 'KDA', NULL, 1, 100000, 100000), ('DPC-01', 'HHDA', 'KDA', 'KDB', 2, 100000, 200000);
INSERT INTO S04T_HoaDonBan (ID1, LoaiCT, SoCT, SoHoaDon, NgayCT, MaKH, TienCoc, TienHang, TongTien) VALUES
  ('DBS-01', 'HDBH', 'DBS-01', '00D02', '2025-11-10', 'KHDA', 0, 450000, 450000),
  ('DBL-01', 'HDBLe', 'DBL-01', '00D03', '2025-11-11', NULL, 160000, 160000, 160000);
INSERT INTO S04T_HoaDonBanCT (ID1, MaHang, MaKho, SoLuong, DonGia, ThanhTien, GiaVon) VALUES
  ('DBS-01', 'HHDA', 'KDA', 3, 150000, 450000, 100000), ('DBL-01', 'HHDA', 'KDA', 1, 160000, 160000, 100000);
INSERT INTO S05T_ThuChiTien (ID1, LoaiCT, SoCT, NgayCT, HinhThuc, MaKH, SoTien) VALUES
  ('DTC-01', 'TCN', 'DTC-01', '2025-11-15', 'TM', 'KHDA', 200000), ('DCC-01', 'CCN', 'DCC-01', '2025-11-16', 'NHDA', 'NCCDA', 500000);
