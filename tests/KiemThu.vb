Imports System.Globalization

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: a fresh database with the data sets of tests/data, and the report forms opened as the
''' launcher opens them, with the criteria dialog answered by Nhận.
''' </summary>
Public Module KiemThu
    Private bDaChuanBi As Boolean = False

    Public ReadOnly Property ThuMucGoc As String
        Get
            Return Path.GetFullPath(GetType(KiemThu).Assembly.GetCustomAttributes(GetType(Reflection.AssemblyMetadataAttribute), False).Cast(Of Reflection.AssemblyMetadataAttribute)().First(Function(a) a.Key = "ThuMucGoc").Value)
        End Get
    End Property

    ''' <summary>Builds the database from nothing (db/start.sh) and loads tests/data/*.sql, once per run.</summary>
    Public Sub ChuanBi()
        If bDaChuanBi Then Return
        ' An exception the forms leave unhandled fails the test instead of waiting in Mono's error window.
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.ThrowException)
        Dim p As Process = Process.Start(New ProcessStartInfo("bash", "db/start.sh") With {.WorkingDirectory = ThuMucGoc, .UseShellExecute = False})
        p.WaitForExit()
        If p.ExitCode <> 0 Then Throw New Exception("db/start.sh failed")
        Directory.CreateDirectory(Path.Combine(ThuMucGoc, "tests", "data"))
        For Each f As String In Directory.GetFiles(Path.Combine(ThuMucGoc, "tests", "data"), "*.sql").OrderBy(Function(x) x, StringComparer.Ordinal)
            ChayLenh(File.ReadAllText(f))
        Next
        bDaChuanBi = True
    End Sub

    ''' <summary>Runs SQL text of the tests themselves on the test database.</summary>
    Public Sub ChayLenh(ByVal strSql As String)
        Dim cs As String = Environment.GetEnvironmentVariable("S10_CONNECTION")
        If String.IsNullOrEmpty(cs) Then cs = "Server=127.0.0.1;Port=3310;Database=dbo;User ID=s10;Password=s10;CharSet=utf8mb4"
        Using cn As New MySqlConnector.MySqlConnection(cs)
            cn.Open()
            Using cmd As New MySqlConnector.MySqlCommand(strSql, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Opens a form as the launcher does. While its criteria dialog is up, chonTieuChi may set the
    ''' dialog's controls, then Nhận is pressed. The report is shown and returned.
    ''' </summary>
    Public Function MoBaoCao(ByVal strTenForm As String, Optional ByVal chonTieuChi As Action(Of Object) = Nothing, Optional ByVal strUser As String = "", Optional ByVal lg As String = "v") As Form
        ChuanBi()
        Dim daNhan As Boolean = False
        Dim frm As Form = Nothing
        ChayVaDongThongBao(Sub() frm = Launcher.TaoForm(strTenForm, strUser, lg),
                           Sub()
                               For Each f As Form In Application.OpenForms
                                   Dim dlg As Form = f
                                   If Not daNhan AndAlso dlg.Visible AndAlso dlg.Name.StartsWith("S10F_BELTEVIK_") Then
                                       daNhan = True
                                       If chonTieuChi IsNot Nothing Then chonTieuChi(dlg)
                                       NutBam(dlg, "btnNhan").PerformClick()
                                       Exit For
                                   End If
                               Next
                           End Sub)
        If frm IsNot Nothing Then
            Try
                frm.Show()
            Catch ex As ObjectDisposedException
                ' Under Mono a form that closes itself in Load (criteria cancelled) is disposed here.
            End Try
            Application.DoEvents()
        End If
        Return frm
    End Function

    ''' <summary>Texts of the message boxes closed by the helpers below, newest last.</summary>
    Public ThongBao As New List(Of String)

    ''' <summary>Presses a button; a message box it raises is closed and its text returned (Nothing if none).</summary>
    Public Function Bam(ByVal b As Button) As String
        Dim n As Integer = ThongBao.Count
        ChayVaDongThongBao(Sub()
                               b.PerformClick()
                               Application.DoEvents()
                           End Sub)
        Return If(ThongBao.Count = n, Nothing, String.Join(" ", ThongBao.Skip(n)))
    End Function

    ''' <summary>Runs viec while a timer closes any message box (so none blocks the run) and runs moiLan on each tick.</summary>
    Public Sub ChayVaDongThongBao(ByVal viec As Action, Optional ByVal moiLan As Action = Nothing)
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If f.GetType().Name = "MessageBoxForm" Then
                                       Dim fi As Reflection.FieldInfo = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                       ThongBao.Add(If(fi Is Nothing, f.Text, CStr(fi.GetValue(f))))
                                       f.Close()
                                   End If
                               Next
                               If moiLan IsNot Nothing Then moiLan()
                           End Sub
        t.Start()
        Try
            viec()
        Finally
            t.Stop()
            t.Dispose()
        End Try
    End Sub

    ''' <summary>A control of a form by name (late bound, so the test can set aaValue, aaValueCode ...).</summary>
    Public Function DieuKhien(ByVal f As Control, ByVal strTen As String) As Object
        Return f.Controls.Find(strTen, True)(0)
    End Function

    Public Function NutBam(ByVal f As Control, ByVal strTen As String) As Button
        Return CType(DieuKhien(f, strTen), Button)
    End Function

    Public Function Luoi(ByVal f As Form) As C1.Win.C1FlexGrid.C1FlexGrid
        Return CType(DieuKhien(f, "g"), C1.Win.C1FlexGrid.C1FlexGrid)
    End Function

    ''' <summary>The grid's rows from its first data row (total rows too), cells of the named columns by O2S joined by |.</summary>
    Public Function Dong(ByVal g As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ParamArray cot As String()) As String()
        Return Enumerable.Range(g.Rows.Fixed, g.Rows.Count - g.Rows.Fixed).Select(Function(r) String.Join("|", cot.Select(Function(c) O2S(g(r, c))))).ToArray()
    End Function

    ''' <summary>The rows of the form's grid g.</summary>
    Public Function Dong(ByVal f As Form, ByVal ParamArray cot As String()) As String()
        Return Dong(Luoi(f), cot)
    End Function

    ''' <summary>The rows of a table (a document window's header or lines).</summary>
    Public Function Dong(ByVal dt As DataTable, ByVal ParamArray cot As String()) As String()
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", cot.Select(Function(c) O2S(r(c))))).ToArray()
    End Function

    ''' <summary>A cell as the tests write it: "" for Nothing / DBNull, dates dd/MM, numbers invariant without trailing zeros.</summary>
    Public Function O2S(ByVal v As Object) As String
        If v Is Nothing OrElse IsDBNull(v) Then Return ""
        If TypeOf v Is Date Then Return CDate(v).ToString("dd/MM", CultureInfo.InvariantCulture)
        Dim t As TypeCode = Convert.GetTypeCode(v)
        If t >= TypeCode.SByte AndAlso t <= TypeCode.Decimal Then Return CDec(v).ToString("0.###", CultureInfo.InvariantCulture)
        Return v.ToString()
    End Function

    ''' <summary>Opens the report with chonTieuChi for its dialog, returns its rows (Dong) and closes it.</summary>
    Public Function Bang(ByVal strTenForm As String, ByVal chonTieuChi As Action(Of Object), ByVal ParamArray cot As String()) As String()
        Dim f As Form = MoBaoCao(strTenForm, chonTieuChi)
        Try
            Return Dong(f, cot)
        Finally
            f.Close()
        End Try
    End Function

    ''' <summary>
    ''' Sets the criteria of a dialog (or of a form itself): the dates where it has dtpTuNgay / dtpDenNgay (a date
    ''' left Nothing is not set), then pairs of (control name, value): txt* take the text, chk* aaChecked, rad*
    ''' Checked, num* Value, the others (combos) the code.
    ''' </summary>
    Public Sub TieuChi(ByVal dlg As Object, ByVal dTu As Date, ByVal dDen As Date, ByVal ParamArray ma As Object())
        Dim f As Control = CType(dlg, Control)
        If dTu <> Nothing AndAlso f.Controls.Find("dtpTuNgay", True).Length > 0 Then DieuKhien(f, "dtpTuNgay").aaValue = dTu
        If dDen <> Nothing AndAlso f.Controls.Find("dtpDenNgay", True).Length > 0 Then DieuKhien(f, "dtpDenNgay").aaValue = dDen
        For i As Integer = 0 To ma.Length - 1 Step 2
            Dim strTen As String = CStr(ma(i))
            Dim c As Object = DieuKhien(f, strTen)
            Select Case Left(strTen, 3)
                Case "txt" : c.aaText = CStr(ma(i + 1))
                Case "chk" : c.aaChecked = CBool(ma(i + 1))
                Case "rad" : c.Checked = CBool(ma(i + 1))
                Case "num" : c.Value = CDec(ma(i + 1))
                Case Else : c.aaValueCode = CStr(ma(i + 1))
            End Select
        Next
    End Sub

    ''' <summary>TieuChi as the answer to a criteria dialog, for MoBaoCao, Bang and TimLai.</summary>
    Public Function Chon(ByVal dTu As Date, ByVal dDen As Date, ByVal ParamArray ma As Object()) As Action(Of Object)
        Return Sub(d) TieuChi(d, dTu, dDen, ma)
    End Function

    ''' <summary>F6 as the user presses it on an open report: the criteria dialog again, answered by chonTieuChi
    ''' and Nhận; the report reloads.</summary>
    Public Sub TimLai(ByVal f As Form, ByVal chonTieuChi As Action(Of Object))
        NutBam(f, "btnF6").PerformClick()
        Application.DoEvents()
        Dim dlg As Form = Application.OpenForms.Cast(Of Form).First(Function(x) x.Visible AndAlso x.Name.StartsWith("S10F_BELTEVIK_"))
        chonTieuChi(dlg)
        NutBam(dlg, "btnNhan").PerformClick()
        Application.DoEvents()
    End Sub
End Module
