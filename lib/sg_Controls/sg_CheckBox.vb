Namespace sg_Controls
    ''' <summary>Ô đánh dấu; aaChecked là Checked.</summary>
    Public Class sg_CheckBox
        Inherits CheckBox

        Public Property aaAcceptNextControl As Boolean
        Public Property aaEnterNextControl As Boolean
        Public Property aaLabel As String

        ''' <summary>
        ''' aaChecked reads and writes Checked directly, so setting it to a new value raises
        ''' CheckedChanged just as a click does.
        ''' </summary>
        Public Property aaChecked() As Boolean
            Get
                Return Me.Checked
            End Get
            Set(ByVal value As Boolean)
                Me.Checked = value
            End Set
        End Property
    End Class
End Namespace
