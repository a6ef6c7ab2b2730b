' Purchase documents of module S03_MuaHang in their plainest working form: read-only windows (ChungTu.frmChungTu).
Namespace S03_MuaHang
    Public Class S03F_HoaDonMuaHang
        Inherits ChungTu.frmChungTu
        Public Sub New(ByVal ID1 As String, ByVal o As sys_ConData.sys_ConData, ByVal sec As sg_Sercurity.sg_Sercurity, ByVal lg As String, ByVal strUser As String)
            ' Any lg other than "v" gives the English title. aaMoChungTu appends ID1 to it, and on
            ' a read error it shows a message box instead of throwing, so the window still opens.
            aaMoChungTu(If(lg = "v", "Hóa đơn mua hàng", "Purchase invoice"), o, "S03S_ChungTu_HoaDonMua", "S03S_ChungTu_HoaDonMuaCT", ID1)
        End Sub
    End Class

    ''' <summary>
    ''' Return-to-supplier window, built the same way as the invoice above but read through the
    ''' TraHangNCC procedure pair.
    ''' </summary>
    Public Class S03F_PhieuTraHangNCC
        Inherits ChungTu.frmChungTu
        Public Sub New(ByVal ID1 As String, ByVal o As sys_ConData.sys_ConData, ByVal sec As sg_Sercurity.sg_Sercurity, ByVal lg As String, ByVal strUser As String)
            aaMoChungTu(If(lg = "v", "Phiếu trả hàng nhà cung cấp", "Return to supplier"), o, "S03S_ChungTu_TraHangNCC", "S03S_ChungTu_TraHangNCCCT", ID1)
        End Sub
    End Class
End Namespace
