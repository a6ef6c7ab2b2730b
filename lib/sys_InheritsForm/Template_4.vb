Namespace sys_InheritsForm
    ''' <summary>
    ''' Form gốc của các báo cáo và hộp tìm kiếm: ESC đóng form, F11 phát aaSaveFormatGrids
    ''' (lưu định dạng lưới). btnF1 không có xử lý.
    ''' </summary>
    Public Class Template_4
        Inherits Form

        Protected WithEvents btnF1 As Button
        Protected WithEvents btnF11 As Button
        Protected WithEvents btnESC As Button

        Public Event aaSaveFormatGrids(ByVal sender As Object, ByVal e As EventArgs)

        Public Sub New()
            Me.SuspendLayout()
            Me.ClientSize = New Size(784, 562)
            Me.KeyPreview = True
            btnF1 = TaoNut("btnF1", "F1", New Point(740, 2), New Size(20, 20))
            btnF11 = TaoNut("btnF11", "F11", New Point(762, 2), New Size(20, 20))
            btnESC = TaoNut("btnESC", "ESC", New Point(713, 532), New Size(65, 25))
            btnESC.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            Me.ResumeLayout(False)
        End Sub

        Private Function TaoNut(ByVal ten As String, ByVal chu As String, ByVal viTri As Point, ByVal kichThuoc As Size) As Button
            Dim b As New Button
            b.Name = ten
            b.Text = chu
            b.Location = viTri
            b.Size = kichThuoc
            If kichThuoc.Width < 30 Then b.Font = New Font("Microsoft Sans Serif", 6.75!)
            b.TabStop = False
            Me.Controls.Add(b)
            Return b
        End Function

        ''' <summary>Các xử lý KeyDown của form con chạy trước, sau đó ESC đóng, F11 lưu lưới.</summary>
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.KeyCode = Keys.Escape Then
                If Not Me.IsDisposed Then Me.Close()
            ElseIf e.KeyCode = Keys.F11 Then
                RaiseEvent aaSaveFormatGrids(Me, EventArgs.Empty)
            End If
        End Sub

        Private Sub btnESC_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnESC.Click
            Me.Close()
        End Sub

        Private Sub btnF11_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnF11.Click
            RaiseEvent aaSaveFormatGrids(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
