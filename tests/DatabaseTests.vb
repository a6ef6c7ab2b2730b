Imports System.Reflection

''' <summary>
''' Lookups and opening-balance functions of the database on tests/data/database.sql (2024, codes with 3).
''' Every kind of document has one entry before 01/03/2024 and one on or after it.
''' </summary>
Public Class DatabaseTests
    ''' <summary>mdlBaoCao is a Friend module of S10BaoCao: its lookups are called by reflection, as the forms call them.</summary>
    Private Shared Function Goi(ByVal strHam As String, ParamArray thamSo As Object()) As DataTable
        ' A Friend module cannot be named from the test assembly, so its type is fetched by name
        ' from the assembly of a public form in the same library; the True argument makes a wrong
        ' name throw at once.
        Dim t As Type = GetType(S10_BaoCao.S10F_NhacNhoSinhNhat).Assembly.GetType("S10_BaoCao.mdlBaoCao", True)
        ' The module's lookups read the shared field o, so a connection object is put there once
        ' and then reused by every later call in this process.
        If t.GetField("o").GetValue(Nothing) Is Nothing Then t.GetField("o").SetValue(Nothing, New sys_ConData.sys_ConData)
        ' The target is Nothing because the method is shared; thamSo must match the method's
        ' parameters in count and type, or Invoke throws.
        Return CType(t.GetMethod(strHam).Invoke(Nothing, thamSo), DataTable)
    End Function

    Private Shared Function GiaTri(ByVal strSql As String) As Decimal
        ' Reads only the first column of the first row, so every query passed here must return at
        ' least one row.
        Return CDec(New sys_ConData.sys_ConData().ExecQuery_ReturnTable(strSql).Rows(0)(0))
    End Function

    <Fact>
    Public Sub ThongTinCongTyHangKhoKhach()
        KiemThu.ChuanBi()
        Dim ct As DataTable = Goi("GetCompanyInfo")
        Assert.Equal(1, ct.Rows.Count)
        Assert.Equal({"CÔNG TY", "", ""}, {ct.Rows(0)("CompanyName"), ct.Rows(0)("CompanyAddress"), ct.Rows(0)("Tel")})
        Assert.Equal("Hàng 3A", Goi("GetInfoHangHoa", "HH3A").Rows(0)("TenHang"))
        Assert.Equal("Kho 3A", Goi("GetInfoKhoHang", "K3A").Rows(0)("TenKho"))
        ' An empty warehouse code still yields exactly one row.
        Assert.Equal(1, Goi("GetInfoKhoHang", "").Rows.Count)
        ' The apostrophe in the code checks that the lookup handles a quote inside its argument.
        Assert.Equal("Khách 3 O'Brien", Goi("GetInfoKhachHang", "KH3O'B").Rows(0)("TenKH"))
        Assert.Equal(0, Goi("GetInfoKhachHang", "KH3X").Rows.Count)
    End Sub

    ''' <summary>At 01/03 only the earlier documents count (an entry dated 01/03 does not); at 01/04 the later ones count too.</summary>
    <Fact>
    Public Sub SoDuDauKy_ChungTuTruocNgay()
        KiemThu.ChuanBi()
        ' Inside the SQL literal the apostrophe is doubled, so the function receives the code
        ' KH3O'B; dates use the yyyymmdd form.
        Assert.Equal({250D, 1203D}, {GiaTri("select dbo.S10F_LayCongNoDK_PhaiThu('KH3O''B','20240301')"),
                                     GiaTri("select dbo.S10F_LayCongNoDK_PhaiThu('KH3O''B','20240401')")})
        Assert.Equal({800D, 1511D}, {GiaTri("select dbo.S10F_LayCongNoDK_PhaiTra('NCC3A','20240301')"),
                                     GiaTri("select dbo.S10F_LayCongNoDK_PhaiTra('NCC3A','20240401')")})
        Assert.Equal({800D, 789D}, {GiaTri("select dbo.S10F_TonTien_SoQuy('20240301','NH3')"),
                                    GiaTri("select dbo.S10F_TonTien_SoQuy('20240401','NH3')")})
        ' The empty warehouse code gives 13, the sum of K3A's 12 and K3B's 1.
        Assert.Equal({12D, 1D, 13D, 13D}, {GiaTri("select dbo.S10F_TinhSLTonKho_DK('20240301','HH3A','K3A')"),
                                           GiaTri("select dbo.S10F_TinhSLTonKho_DK('20240301','HH3A','K3B')"),
                                           GiaTri("select dbo.S10F_TinhSLTonKho_DK('20240301','HH3A','')"),
                                           GiaTri("select dbo.S10F_TinhSLTonKho_DK('20240401','HH3A','K3A')")})
        ' An unknown customer must come back as 0, since CDec would throw on a DBNull.
        Assert.Equal(0D, GiaTri("select dbo.S10F_LayCongNoDK_PhaiThu('KH3X','20240301')"))
    End Sub

    <Fact>
    Public Sub DanhMucKhoHang_CodeName()
        KiemThu.ChuanBi()
        Dim dt As DataTable = New S00_DanhMuc.S00C_DanhMuc(New sys_ConData.sys_ConData, "v").GetCodeName_KhoHang()
        ' The Where keeps only codes starting with K3, so rows from other data sets do not affect
        ' the check.
        Assert.Equal({"K3A|Kho 3A", "K3B|Kho 3B"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r("Code") & "|" & r("Name")).Where(Function(s) s.StartsWith("K3")).ToArray())
    End Sub
End Class
