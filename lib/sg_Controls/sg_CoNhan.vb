Namespace sg_Controls
    ''' <summary>Phần chung của các điều khiển có nhãn bên trái: nhãn và ô nhập (oNhap) lấp phần còn lại.</summary>
    Public MustInherit Class sg_CoNhan
        Inherits UserControl

        ''' <summary>
        ''' One label is shared by every derived control. Its text, width and colour are exposed
        ''' through the aaLabel properties below.
        ''' </summary>
        Protected lbl As New Label

        Public Property aaAcceptNextControl As Boolean
        Public Property aaBorderLine As Boolean

        ''' <summary>
        ''' The input is added before the label. WinForms docks the last-added control first, so the
        ''' label takes its 100-pixel strip on the left and the Fill input takes the rest. If the
        ''' order is reversed, the input covers the label.
        ''' </summary>
        Protected Sub ThemNhap(ByVal oNhap As Control)
            oNhap.Dock = DockStyle.Fill
            lbl.Dock = DockStyle.Left
            lbl.TextAlign = ContentAlignment.MiddleLeft
            lbl.Width = 100
            Me.Controls.Add(oNhap)
            Me.Controls.Add(lbl)
        End Sub

        Public Property aaLabel() As String
            Get
                Return lbl.Text
            End Get
            Set(ByVal value As String)
                lbl.Text = value
            End Set
        End Property

        ''' <summary>
        ''' Changing the width relays out the docking, so the input shrinks or grows by the same
        ''' amount.
        ''' </summary>
        Public Property aaLabelWidth() As Integer
            Get
                Return lbl.Width
            End Get
            Set(ByVal value As Integer)
                lbl.Width = value
            End Set
        End Property

        Public Property aaForeColorLabel() As Color
            Get
                Return lbl.ForeColor
            End Get
            Set(ByVal value As Color)
                lbl.ForeColor = value
            End Set
        End Property
    End Class
End Namespace
