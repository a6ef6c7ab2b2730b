Namespace sg_Controls
    ''' <summary>Nhãn + chọn ngày (dd/MM/yyyy); aaValue là ngày đang chọn.</summary>
    Public Class sg_DateTimePicker
        Inherits UserControl

        Private lbl As New Label
        Private dtp As New DateTimePicker

        Public Property aaAcceptNextControl As Boolean
        Public Property aaBorderLine As Boolean
        Public Property aaSeSelectionRange As SelectionRange
        Public Property aaVisibleText As Boolean

        Public Sub New()
            dtp.Format = DateTimePickerFormat.Custom
            dtp.CustomFormat = "dd/MM/yyyy"
            dtp.Dock = DockStyle.Fill
            lbl.Dock = DockStyle.Left
            lbl.TextAlign = ContentAlignment.MiddleLeft
            lbl.Width = 100
            Me.Controls.Add(dtp)
            Me.Controls.Add(lbl)
        End Sub

        Public Property aaValue() As Date
            Get
                Return dtp.Value
            End Get
            Set(ByVal value As Date)
                dtp.Value = value
            End Set
        End Property

        Public Property aaLabel() As String
            Get
                Return lbl.Text
            End Get
            Set(ByVal value As String)
                lbl.Text = value
            End Set
        End Property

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
