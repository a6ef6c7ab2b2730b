' Sales invoices of module S04_BanHang in their plainest working form: read-only windows (ChungTu.frmChungTu).
Namespace S04_BanHang
    ' Wholesale invoice (HDBH).
    Public Class S04F_HoaDonBanSi
        Inherits ChungTu.frmChungTu
        Public Sub New(ByVal ID1 As String, ByVal o As sys_ConData.sys_ConData, ByVal sec As sg_Sercurity.sg_Sercurity, ByVal lg As String, ByVal strUser As String)
            aaMoChungTu(If(lg = "v", "Hóa đơn bán sỉ", "Wholesale invoice"), o, "S04S_ChungTu_HoaDonBan", "S04S_ChungTu_HoaDonBanCT", ID1)
        End Sub
    End Class

    ' Retail invoice (HDBLe).
    Public Class S04F_ChiTietHoaDonBan
        Inherits ChungTu.frmChungTu
        Public Sub New(ByVal ID1 As String, ByVal o As sys_ConData.sys_ConData, ByVal sec As sg_Sercurity.sg_Sercurity, ByVal lg As String, ByVal strUser As String)
            aaMoChungTu(If(lg = "v", "Chi tiết hóa đơn bán", "Sales invoice"), o, "S04S_ChungTu_HoaDonBan", "S04S_ChungTu_HoaDonBanCT", ID1)
        End Sub
    End Class
End Namespace
