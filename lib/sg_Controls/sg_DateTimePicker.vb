Namespace sg_Controls
    ''' <summary>Nhãn + chọn ngày (dd/MM/yyyy); aaValue là ngày đang chọn.</summary>
    Public Class sg_DateTimePicker
        Inherits sg_CoNhan

        ''' <summary>
        ''' A custom dd/MM/yyyy format keeps the display the same whatever the culture.
        ''' </summary>
        Private dtp As New DateTimePicker

        Public Property aaSeSelectionRange As SelectionRange
        Public Property aaVisibleText As Boolean

        Public Sub New()
            dtp.Format = DateTimePickerFormat.Custom
            dtp.CustomFormat = "dd/MM/yyyy"
            ThemNhap(dtp)
        End Sub

        Public Property aaValue() As Date
            Get
                Return dtp.Value
            End Get
            Set(ByVal value As Date)
                ' DateTimePicker throws if the value is outside its MinDate..MaxDate range, for
                ' example Date.MinValue.
                dtp.Value = value
            End Set
        End Property
    End Class
End Namespace
