Namespace sg_Controls
    ''' <summary>Lưới của các báo cáo: C1FlexGrid + aaColNotNull.</summary>
    Public Class sg_Grid
        Inherits C1.Win.C1FlexGrid.C1FlexGrid

        Public Property aaColNotNull As String
    End Class
End Namespace
