Namespace sg_Controls
    ''' <summary>Nhãn + ô nhập; aaText là nội dung ô nhập.</summary>
    Public Class sg_TextBox
        Inherits sg_CoNhan

        ''' <summary>
        ''' WithEvents is needed for the Handles clause on txt_KeyPress to attach.
        ''' </summary>
        Private WithEvents txt As New TextBox

        Public Property aaCustomFormat As String
        Public Property aaDecimalPoint As Boolean
        Public Property aaFormatThousands As Boolean
        Public Property aaLabelSize As Integer
        Public Property aaOnlyNumber As Boolean
        Public Property aaSelectAllFocus As Boolean

        Public Sub New()
            ' ThemNhap docks the text box beside the label.
            ThemNhap(txt)
        End Sub

        ''' <summary>aaOnlyNumber: ô chỉ nhận chữ số (và dấu thập phân khi aaDecimalPoint); phím điều khiển vẫn nhận.</summary>
        Private Sub txt_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txt.KeyPress
            ' The checks run in order. With the filter off, every key passes. Control keys such as
            ' Backspace or Ctrl+V pass, and so do the digits 0 to 9.
            If Not aaOnlyNumber OrElse Char.IsControl(e.KeyChar) OrElse (e.KeyChar >= "0"c AndAlso e.KeyChar <= "9"c) Then Exit Sub
            ' The separator comes from the current culture. Where it is ",", the key "," passes
            ' and "." is dropped. Only typed characters are checked, so text that is pasted or set
            ' through aaText is not filtered.
            If aaDecimalPoint AndAlso e.KeyChar.ToString = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator Then Exit Sub
            ' Marking the key as handled stops the text box from inserting it.
            e.Handled = True
        End Sub

        Public Property aaText() As String
            Get
                ' aaText is the only way to read the input's content. The label is read through
                ' aaLabel.
                Return txt.Text
            End Get
            Set(ByVal value As String)
                txt.Text = value
            End Set
        End Property


        Public Property aaForeColor() As Color
            Get
                Return txt.ForeColor
            End Get
            Set(ByVal value As Color)
                txt.ForeColor = value
            End Set
        End Property

        Public Property aaFontText() As Font
            Get
                Return txt.Font
            End Get
            Set(ByVal value As Font)
                txt.Font = value
            End Set
        End Property

        Public Property aaMultiline() As Boolean
            Get
                Return txt.Multiline
            End Get
            Set(ByVal value As Boolean)
                txt.Multiline = value
            End Set
        End Property

        ''' <summary>
        ''' With this set, the user cannot type, but aaText can still change the text.
        ''' </summary>
        Public Property aaReadOnly() As Boolean
            Get
                Return txt.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                txt.ReadOnly = value
            End Set
        End Property

        Public Property aaTextAlign() As HorizontalAlignment
            Get
                Return txt.TextAlign
            End Get
            Set(ByVal value As HorizontalAlignment)
                ' Passed straight through to the inner TextBox.
                txt.TextAlign = value
            End Set
        End Property
    End Class
End Namespace
