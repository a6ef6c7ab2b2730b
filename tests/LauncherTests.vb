Public Class LauncherTests
    ''' <summary>The launcher opens the criteria dialog with its lists filled; Nhận opens the report; ESC closes it.</summary>
    <Fact>
    Public Sub BaoCaoTonKho_MoTuLauncher_EscDong()
        Dim soDongKho As Integer = -1
        Dim f As Form = KiemThu.MoBaoCao("S10F_BC_TonKho", Sub(dlg) soDongKho = CType(DieuKhien(dlg, "cboMaKho").aaDataSource, DataTable).Rows.Count)
        Assert.True(soDongKho >= 1)
        Assert.True(f.Visible)
        Assert.NotNull(Luoi(f).DataSource)
        f.GetType().GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {New KeyEventArgs(Keys.Escape)})
        Application.DoEvents()
        Assert.False(f.Visible)
    End Sub
End Class
