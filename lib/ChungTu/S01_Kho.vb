' Stock vouchers of module S01_Kho in their plainest working form: read-only windows (ChungTu.frmChungTu).
Namespace S01_Kho
    ' Goods receipt: document ID1 from the database, or the lines handed over (stock count of S10F_BC_TonKho).
    Public Class S01F_PhieuNhapKho
        Inherits ChungTu.frmChungTu
        Public Sub New(ByVal ID1 As String, ByVal o As sys_ConData.sys_ConData, ByVal sec As sg_Sercurity.sg_Sercurity, ByVal lg As String, ByVal strUser As String)
            aaMoChungTu(If(lg = "v", "Phiếu nhập kho", "Goods receipt"), o, "S01S_ChungTu_PhieuKho", "S01S_ChungTu_PhieuKhoCT", ID1)
        End Sub
        Public Sub New(ByVal dtItems As DataTable, ByVal o As sys_ConData.sys_ConData, ByVal sec As sg_Sercurity.sg_Sercurity, ByVal lg As String, ByVal strUser As String)
            aaHienThi(If(lg = "v", "Phiếu nhập kho", "Goods receipt"), Nothing, dtItems)
        End Sub
    End Class

    ' Goods issue: document ID1 from the database, or the lines handed over (stock count of S10F_BC_TonKho).
    Public Class S01F_PhieuXuatKho
        Inherits ChungTu.frmChungTu
        Public Sub New(ByVal ID1 As String, ByVal o As sys_ConData.sys_ConData, ByVal sec As sg_Sercurity.sg_Sercurity, ByVal lg As String, ByVal strUser As String)
            aaMoChungTu(If(lg = "v", "Phiếu xuất kho", "Goods issue"), o, "S01S_ChungTu_PhieuKho", "S01S_ChungTu_PhieuKhoCT", ID1)
        End Sub
        Public Sub New(ByVal dtItems As DataTable, ByVal o As sys_ConData.sys_ConData, ByVal sec As sg_Sercurity.sg_Sercurity, ByVal lg As String, ByVal strUser As String)
            aaHienThi(If(lg = "v", "Phiếu xuất kho", "Goods issue"), Nothing, dtItems)
        End Sub
    End Class

    ' Stock transfer between warehouses (lines show MaKho from and MaKhoNhap to).
    Public Class S01F_PhieuChuyenKho
        Inherits ChungTu.frmChungTu
        Public Sub New(ByVal ID1 As String, ByVal o As sys_ConData.sys_ConData, ByVal sec As sg_Sercurity.sg_Sercurity, ByVal lg As String, ByVal strUser As String)
            aaMoChungTu(If(lg = "v", "Phiếu chuyển kho", "Stock transfer"), o, "S01S_ChungTu_PhieuKho", "S01S_ChungTu_PhieuKhoCT", ID1)
        End Sub
    End Class
End Namespace
