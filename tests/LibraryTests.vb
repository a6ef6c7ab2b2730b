''' <summary>
''' Rules of the product libraries that the report forms rest on: grid layouts (sys_Utility), captions and
''' rights by Tag (sg_Sercurity), the T-SQL forms of sys_ConData. Rows use test languages t1..t4 and users
''' kt_lib*, so no other test sees them.
''' </summary>
Public Class LibraryTests
    Private Shared Function TonKhoK6A(ByVal lg As String, Optional ByVal chonTieuChi As Action(Of Object) = Nothing) As Form
        Return MoBaoCao("S10F_BC_TonKho", Sub(d)
                                              TieuChi(d, Nothing, New Date(2025, 5, 31), "cboMaKho", "K6A")
                                              If chonTieuChi IsNot Nothing Then chonTieuChi(d)
                                          End Sub, "", lg)
    End Function

    ''' <summary>A saved width of 0 hides the column (FormatGrid after SetFormatGrid); a saved caption goes to row 0.</summary>
    <Fact>
    Public Sub SetFormatGrid_DoRong0_AnCot_TieuDeVaoDong0()
        ChuanBi()
        ChayLenh("REPLACE INTO S00T_DinhDangLuoi VALUES ('S10F_BC_TonKho.g','t1','TenHang','Tên',0,1), ('S10F_BC_TonKho.g','t1','SLTon','Tồn cuối kỳ',90,1)")
        Dim f As Form = TonKhoK6A("t1")
        Try
            Dim g As C1.Win.C1FlexGrid.C1FlexGrid = Luoi(f)
            Assert.True(g.Rows.Count > 1)
            Assert.False(g.Cols("TenHang").Visible)
            Assert.True(g.Cols("SLTon").Visible)
            Assert.Equal(90, g.Cols("SLTon").Width)
            Assert.Equal("Tồn cuối kỳ", g(0, "SLTon"))
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>F11 on the report raises aaSaveFormatGrids: caption, width and visibility are stored for the language.</summary>
    <Fact>
    Public Sub SaveFormatGrid_F11_LuuDinhDang()
        Dim f As Form = TonKhoK6A("t2")
        Try
            Dim g As C1.Win.C1FlexGrid.C1FlexGrid = Luoi(f)
            g.Cols("DVT").Width = 77
            g(0, "DVT") = "Đơn vị"
            g.Cols("TienTon").Visible = False
            f.GetType().GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {New KeyEventArgs(Keys.F11)})
        Finally
            f.Close()
        End Try
        Dim o As New sys_ConData.sys_ConData
        Dim sql As String = "select concat_ws('|', TieuDe, DoRong, HienThi) from S00T_DinhDangLuoi where TenLuoi = 'S10F_BC_TonKho.g' and NgonNgu = 't2' and TenCot = "
        Assert.Equal("Đơn vị|77|1", o.ExecQuery_Scalar(sql & "'DVT'"))
        Assert.Equal("0", Convert.ToString(o.ExecQuery_Scalar(sql & "'TienTon'")).Split("|"c).Last())
    End Sub

    ''' <summary>An S-tagged button with ChoPhep 0 for the user is disabled; other users keep it; an untagged
    ''' button (btnF8 of S10F_BC_TonKho has no Tag) is left alone.</summary>
    <Fact>
    Public Sub AaSetPermission_NutBiCam_BiKhoa()
        ChuanBi()
        ChayLenh("REPLACE INTO S00T_PhanQuyen VALUES ('kt_lib','S10F_BC_NhatKyMuaHang','btnF8',0), ('kt_lib','S10F_BC_TonKho','btnF8',0)")
        For Each u As String In {"kt_lib", "kt_lib2"}
            Dim f As Form = MoBaoCao("S10F_BC_NhatKyMuaHang", Chon(New Date(2025, 5, 1), New Date(2025, 5, 31)), u)
            Try
                Assert.True(f.Visible)
                Assert.Equal(u <> "kt_lib", NutBam(f, "btnF8").Enabled)
                Assert.True(NutBam(f, "btnF6").Enabled)
            Finally
                f.Close()
            End Try
        Next
        Dim f2 As Form = MoBaoCao("S10F_BC_TonKho", Nothing, "kt_lib")
        Dim bMo As Boolean = NutBam(f2, "btnF8").Enabled
        f2.Close()
        Assert.True(bMo)
    End Sub

    ''' <summary>An L-tagged control takes the caption stored for the form and the language; untagged btnF1 keeps its text.</summary>
    <Fact>
    Public Sub AaSet_Control_ChuTheoNgonNgu()
        ChuanBi()
        ChayLenh("REPLACE INTO S00T_NgonNgu VALUES ('S10F_BELTEVIK_TonKho','btnNhan','t3','Chấp nhận'), ('S10F_BELTEVIK_TonKho','btnNhan','t4','Sai'), ('S10F_BELTEVIK_TonKho','btnF1','t3','Sai')")
        Dim chu As String = Nothing
        Dim f As Form = TonKhoK6A("t3", Sub(d) chu = NutBam(d, "btnNhan").Text & "|" & NutBam(d, "btnF1").Text)
        f.Close()
        Assert.Equal("Chấp nhận|F1", chu)
    End Sub

    ''' <summary>`exec name 'a','b'` and `select top N ...` as the forms write them reach MariaDB.</summary>
    <Fact>
    Public Sub SysConData_ExecVaSelectTop()
        ChuanBi()
        Dim o As New sys_ConData.sys_ConData
        Dim dt As DataTable = o.ExecQuery_ReturnTable("exec S00S_LayThongKhoHang 'K6A','v'")
        Assert.Equal({"K6A|Kho 6A"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)).ToArray())
        Assert.Equal("K6A", o.ExecQuery_Scalar("exec dbo.S00S_LayThongKhoHang 'K6A','v'"))
        Dim sql As String = "Select top 1 MaKho from dbo.S00T_KhoHang where MaKho like 'K6%' order by MaKho desc"
        Assert.Equal(1, o.ExecQuery_ReturnTable(sql).Rows.Count)
        Assert.Equal("K6B", o.ExecQuery_Scalar(sql))
    End Sub
End Class
