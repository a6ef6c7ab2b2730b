-- Procedures of the product libraries (sg_Sercurity, sys_Utility): captions, rights, grid layouts.

CREATE PROCEDURE S00S_LayNgonNgu(pTenForm VARCHAR(100), pLang VARCHAR(10))
  SELECT TenControl, NoiDung FROM S00T_NgonNgu WHERE TenForm = pTenForm AND NgonNgu = pLang;

CREATE PROCEDURE S00S_LayPhanQuyen(pNguoiDung VARCHAR(50), pTenForm VARCHAR(100))
  SELECT TenControl, ChoPhep FROM S00T_PhanQuyen WHERE NguoiDung = pNguoiDung AND TenForm = pTenForm;

CREATE PROCEDURE S00S_LayDinhDangLuoi(pTenLuoi VARCHAR(100), pLang VARCHAR(10))
  SELECT TenCot, TieuDe, DoRong, HienThi FROM S00T_DinhDangLuoi WHERE TenLuoi = pTenLuoi AND NgonNgu = pLang;

CREATE PROCEDURE S00S_LuuDinhDangLuoi(pTenLuoi VARCHAR(100), pLang VARCHAR(10), pTenCot VARCHAR(100),
  pTieuDe VARCHAR(200), pDoRong INT, pHienThi INT)
  INSERT INTO S00T_DinhDangLuoi (TenLuoi, NgonNgu, TenCot, TieuDe, DoRong, HienThi)
  VALUES (pTenLuoi, pLang, pTenCot, pTieuDe, pDoRong, pHienThi)
  ON DUPLICATE KEY UPDATE TieuDe = pTieuDe, DoRong = pDoRong, HienThi = pHienThi;
