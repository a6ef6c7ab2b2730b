-- Cash/bank/expense/restaurant reports: documents of 2025-09, openings from documents of 2025-08, codes with 8.
INSERT INTO S00T_HinhThucTT (HinhThuc, TenHinhThuc, Loai) VALUES ('NH8A', 'Ngân hàng 8A', 'NH'), ('NH8B', 'Ngân hàng 8B', 'NH');
INSERT INTO S00T_ChiPhi (MaPhi, TenPhi) VALUES ('CP8A', 'Điện nước 8A'), ('CP8B', 'Văn phòng phẩm 8B');
INSERT INTO S00T_BoPhan (MaBoPhan, TenBoPhan) VALUES ('BP8A', 'Phòng 8A'), ('BP8B', 'Phòng 8B');
INSERT INTO S00T_NhanVien (MaNV, TenNV, MaBoPhan) VALUES ('NV8A', 'Thu ngân 8A', 'BP8A'), ('NV8B', 'Nhân viên 8B', 'BP8A'),
  ('NV8C', 'Phục vụ 8C', 'BP8B');
INSERT INTO S00T_KhuVuc (MaKhuVuc, TenKhuVuc) VALUES ('KV8A', 'Sân vườn 8A'), ('KV8B', 'Tầng 8B');
INSERT INTO S00T_KhachHang (MaKH, TenKH, LaKH, LaNCC) VALUES ('KH8A', 'Khách 8A', 1, 0);
INSERT INTO S00T_KhoHang (MaKho, TenKho) VALUES ('K8', 'Bếp 8');
INSERT INTO S00T_HangHoa (MaHang, TenHang, DVT, ThanhPham, GiaBan) VALUES ('HH8A', 'Lẩu 8A', 'Nồi', 1, 100000),
  ('HH8B', 'Gà 8B', 'Đĩa', 1, 100000);
-- bank NH8A at 2025-09-01: 2,000,000 + 400,000 - 100,000 = 2,300,000; September +700,000 -250,000 -> 2,750,000
INSERT INTO S00T_SoDuDauKy (Loai, NgayCT, HinhThuc, SoTien) VALUES ('TIEN', '2025-08-01', 'NH8A', 2000000);
-- cash TM in September: +500,000 -150,000 -80,000 +300,000 -120,000; expenses CP8A/BP8A 150,000, CP8B/BP8A 80,000,
-- CP8A/BP8B 120,000, CP8B/BP8B 250,000 (by bank)
INSERT INTO S05T_ThuChiTien (ID1, LoaiCT, SoCT, NgayCT, HinhThuc, MaKH, MaPhi, MaBoPhan, NguoiNopNhan, DienGiai, SoTien) VALUES
  ('T8-01', 'TCN', 'T8-01', '2025-08-10', 'TM', 'KH8A', NULL, NULL, NULL, 'Thu tháng 8', 1000000),
  ('C8-01', 'CCN', 'C8-01', '2025-08-20', 'TM', NULL, 'CP8A', 'BP8A', 'Anh Tám', 'Chi tháng 8', 200000),
  ('T8-11', 'TCN', 'T8-11', '2025-08-15', 'NH8A', 'KH8A', NULL, NULL, NULL, '', 400000),
  ('C8-11', 'CCN', 'C8-11', '2025-08-25', 'NH8A', NULL, NULL, NULL, 'Anh Tám', '', 100000),
  ('T8-02', 'TCN', 'T8-02', '2025-09-03', 'TM', 'KH8A', NULL, NULL, NULL, 'Thu nợ', 500000),
  ('C8-02', 'CCN', 'C8-02', '2025-09-05', 'TM', NULL, 'CP8A', 'BP8A', 'Chị Tám', 'Tiền điện', 150000),
  ('C8-03', 'CCN', 'C8-03', '2025-09-10', 'TM', NULL, 'CP8B', 'BP8A', 'Chị Tám', 'Giấy in', 80000),
  ('T8-03', 'TKH', 'T8-03', '2025-09-12', 'TM', 'KH8A', NULL, NULL, NULL, 'Thu bán hàng', 300000),
  ('C8-04', 'CTK', 'C8-04', '2025-09-15', 'TM', NULL, 'CP8A', 'BP8B', 'Anh Tám', 'Tiền nước', 120000),
  ('T8-12', 'TKH', 'T8-12', '2025-09-04', 'NH8A', 'KH8A', NULL, NULL, NULL, '', 700000),
  ('C8-12', 'CKH', 'C8-12', '2025-09-08', 'NH8A', NULL, 'CP8B', 'BP8B', 'Anh Tám', 'Mực in', 250000),
  ('T8-13', 'TCN', 'T8-13', '2025-09-06', 'NH8B', 'KH8A', NULL, NULL, NULL, '', 55000),
  ('C8-13', 'CCN', 'C8-13', '2025-10-02', 'NH8A', NULL, 'CP8A', 'BP8A', '', '', 999);
-- restaurant bills: TongTien = TienHang - TienCK - CKBan + TienGio + PhiPhucVu + TienThue (355,000; 210,000; 110,000)
INSERT INTO S04T_HoaDonBan (ID1, LoaiCT, SoCT, NgayCT, ThuNgan, PhucVu, MaKhuVuc, HinhThucTT, TienCoc,
    TienHang, TienCK, CKBan, TienGio, PhiPhucVu, TienThue, TongTien) VALUES
  ('HD8-01', 'HDNH', 'HD8-01', '2025-09-02', 'NV8A', 'NV8C', 'KV8A', 'TM', 355000, 300000, 10000, 0, 20000, 15000, 30000, 355000),
  ('HD8-02', 'HDNH', 'HD8-02', '2025-09-02', 'NV8B', 'NV8C', 'KV8B', 'NH8A', 210000, 200000, 0, 20000, 0, 10000, 20000, 210000),
  ('HD8-03', 'HDNH', 'HD8-03', '2025-09-05', 'NV8A', 'NV8B', 'KV8B', 'TM', 110000, 100000, 0, 0, 0, 0, 10000, 110000);
INSERT INTO S04T_HoaDonBanCT (ID1, MaHang, MaKho, SoLuong, DonGia, ThanhTien, ChietKhau, ChietKhau2, ThueGTGT) VALUES
  ('HD8-01', 'HH8A', 'K8', 2, 100000, 200000, 6000, 4000, 20000), ('HD8-01', 'HH8B', 'K8', 1, 100000, 100000, 0, 0, 10000),
  ('HD8-02', 'HH8A', 'K8', 2, 100000, 200000, 0, 0, 20000), ('HD8-03', 'HH8B', 'K8', 1, 100000, 100000, 0, 0, 10000);
INSERT INTO S04T_TraMon (ID2, ID1, NgayCT, MaHang, MaKho, SoLuong, DonGia, ThanhTien, MaNV, LyDo) VALUES
  ('TM8-01', 'HD8-01', '2025-09-02', 'HH8A', 'K8', 1, 100000, 100000, 'NV8C', 'Khách đổi món'),
  ('TM8-02', 'HD8-01', '2025-09-02', 'HH8B', 'K8', 1, 100000, 100000, 'NV8C', 'Ra chậm'),
  ('TM8-03', 'HD8-03', '2025-09-05', 'HH8B', 'K8', 2, 100000, 200000, 'NV8B', 'Nguội');
