Namespace sg_Sercurity
    ''' <summary>
    ''' Ngôn ngữ và phân quyền theo Tag của control: "L" = đổi chữ theo S00T_NgonNgu,
    ''' "S" = khoá khi S00T_PhanQuyen có dòng ChoPhep = 0 cho người dùng (không có dòng = được phép).
    ''' </summary>
    Public Class sg_Sercurity
        ''' <summary>
        ''' One connection is used for both lookups.
        ''' </summary>
        Private o As sys_ConData.sys_ConData
        Private strUser As String

        Public Sub New()
            ' Uses a connection built from S10_CONNECTION or its default, with an empty user.
            Me.New(New sys_ConData.sys_ConData, "", "v")
        End Sub

        Public Sub New(ByVal strUser As String, ByVal lg As String)
            Me.New(New sys_ConData.sys_ConData, strUser, lg)
        End Sub

        Public Sub New(ByVal o As sys_ConData.sys_ConData, ByVal strUser As String, ByVal lg As String)
            Me.o = o
            ' A Nothing user becomes "", so @NguoiDung never receives NULL.
            Me.strUser = If(strUser, "")
        End Sub

        Public Sub aaSet_Control(ByVal frm As Form, ByVal lg As String)
            Try
                ' frm.Name must already be set, because it selects the rows. frmChungTu, for
                ' example, sets Name to its type name before this can be called.
                o.Add_NewCommand("S00S_LayNgonNgu")
                o.Add_MyParametersCommand("@TenForm", SqlDbType.NVarChar, frm.Name)
                o.Add_MyParametersCommand("@lang", SqlDbType.NVarChar, lg)
                Dim ds As Dictionary(Of String, Object) = LayDanhSach(o.ExecCommand_ReturnTable(o.Get_NewCommand()), "NoiDung")
                ' A row whose TenControl equals the form's own Name sets the window caption.
                ' Controls tagged L get their text afterwards.
                If ds.ContainsKey(frm.Name) Then frm.Text = Convert.ToString(ds(frm.Name))
                DuyetControl(frm.Controls, ds, "L")
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Public Sub aaSetPermission(ByVal frm As Form)
            Try
                o.Add_NewCommand("S00S_LayPhanQuyen")
                o.Add_MyParametersCommand("@NguoiDung", SqlDbType.NVarChar, strUser)
                o.Add_MyParametersCommand("@TenForm", SqlDbType.NVarChar, frm.Name)
                ' Only controls tagged S whose row holds 0 are disabled. A missing row or a NULL
                ' value leaves the control as it is, and nothing is ever re-enabled.
                DuyetControl(frm.Controls, LayDanhSach(o.ExecCommand_ReturnTable(o.Get_NewCommand()), "ChoPhep"), "S")
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Private Function LayDanhSach(ByVal dt As DataTable, ByVal cot As String) As Dictionary(Of String, Object)
            ' Keys ignore case. If TenControl repeats, the later row overwrites the earlier one.
            Dim ds As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each r As DataRow In dt.Rows
                ds(Convert.ToString(r("TenControl"))) = r(cot)
            Next
            Return ds
        End Function

        ''' <summary>Duyệt mọi control (cả trong container); chữ "L" đặt Text, chữ "S" khoá control bị cấm.</summary>
        Private Sub DuyetControl(ByVal ctls As Control.ControlCollection, ByVal ds As Dictionary(Of String, Object), ByVal chu As String)
            For Each c As Control In ctls
                ' A tag such as "l, s" becomes {"L","S"}, so that control gets both treatments. A
                ' Nothing Tag becomes "" and matches neither letter.
                Dim tags() As String = Convert.ToString(c.Tag).ToUpper().Replace(" ", "").Split(","c)
                If Array.IndexOf(tags, chu) >= 0 Then
                    If ds.ContainsKey(c.Name) AndAlso Not IsDBNull(ds(c.Name)) Then
                        If chu = "L" Then
                            c.Text = Convert.ToString(ds(c.Name))
                        ElseIf Convert.ToInt32(ds(c.Name)) = 0 Then
                            c.Enabled = False
                        End If
                    End If
                End If
                ' Children are visited whether or not their parent was tagged, so controls inside
                ' panels and group boxes are reached too.
                If c.HasChildren Then DuyetControl(c.Controls, ds, chu)
            Next
        End Sub
    End Class
End Namespace
