' Cash/bank vouchers of module S05T_ThuChiTien in their plainest working form: read-only windows
' (ChungTu.frmChungTu) showing the voucher's fields; a voucher has no lines. HinhThuc "TM" = cash, else bank.
Namespace S05T_ThuChiTien
    Public Class S05F_PhieuThuTien
        Inherits ChungTu.frmChungTu
        Public Sub New(ByVal ID1 As String, ByVal HinhThuc As String, ByVal o As sys_ConData.sys_ConData, ByVal sec As sg_Sercurity.sg_Sercurity, ByVal lg As String, ByVal strUser As String)
            aaMoChungTu(If(lg = "v", If(HinhThuc = "TM", "Phiếu thu tiền mặt", "Phiếu thu tiền gửi ngân hàng"), If(HinhThuc = "TM", "Cash receipt", "Bank receipt")), o, "S05S_ChungTu_ThuChiTien", Nothing, ID1)
        End Sub
    End Class

    Public Class S05F_PhieuChiTien
        Inherits ChungTu.frmChungTu
        Public Sub New(ByVal ID1 As String, ByVal HinhThuc As String, ByVal o As sys_ConData.sys_ConData, ByVal sec As sg_Sercurity.sg_Sercurity, ByVal lg As String, ByVal strUser As String)
            aaMoChungTu(If(lg = "v", If(HinhThuc = "TM", "Phiếu chi tiền mặt", "Phiếu chi tiền gửi ngân hàng"), If(HinhThuc = "TM", "Cash payment", "Bank payment")), o, "S05S_ChungTu_ThuChiTien", Nothing, ID1)
        End Sub
    End Class
End Namespace
