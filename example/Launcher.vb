' Start program: does the host program's part and no more.
'   launcher <FormName> [user] [lang]
' creates the connection and the security object and runs the named report form of S10BaoCao.
Public Module Launcher
    ''' <summary>
    ''' Builds the form as the host program does: reports through (o, sec, lg, user), which shows their
    ''' criteria dialog first; the birthday reminder through (o, 1900-01-01, 1900-01-01, lg), and only
    ''' when it finds birthdays (Nothing otherwise).
    ''' </summary>
    Public Function TaoForm(ByVal strTenForm As String, Optional ByVal strUser As String = "", Optional ByVal lg As String = "v") As Form
        Dim o As New sys_ConData.sys_ConData
        Dim t As Type = GetType(S10_BaoCao.S10F_NhacNhoSinhNhat).Assembly.GetType("S10_BaoCao." & strTenForm, True, True)
        If t Is GetType(S10_BaoCao.S10F_NhacNhoSinhNhat) Then
            Dim f As New S10_BaoCao.S10F_NhacNhoSinhNhat(o, New Date(1900, 1, 1), New Date(1900, 1, 1), lg)
            If f.aaKiemTraDanhSachSinhNhat() Then Return f
            f.Dispose()
            Return Nothing
        End If
        Dim sec As New sg_Sercurity.sg_Sercurity(o, strUser, lg)
        Try
            Return CType(Activator.CreateInstance(t, o, sec, lg, strUser), Form)
        Catch ex As Reflection.TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Public Sub Main(ByVal args As String())
        If args.Length = 0 Then
            Console.WriteLine("launcher <FormName> [user] [lang]")
            Return
        End If
        Dim f As Form = TaoForm(args(0), If(args.Length > 1, args(1), ""), If(args.Length > 2, args(2), "v"))
        Try
            If f IsNot Nothing Then Application.Run(f)
        Catch ex As ObjectDisposedException
            ' Under Mono a report whose criteria were cancelled closes itself in Load and is disposed here.
        End Try
    End Sub
End Module
