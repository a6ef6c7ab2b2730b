Namespace sg_Controls
    ''' <summary>
    ''' Nhãn + danh sách chọn trên bảng Code/Name. Mỗi dòng hiện "Code - Name" (dòng mã rỗng hiện tên);
    ''' aaValueCode/aaValueName là mã/tên dòng đang chọn ("" khi chưa chọn), gán vào thì chọn dòng đó.
    ''' </summary>
    Public Class sg_ComboTwoCol
        Inherits sg_CoNhan

        ''' <summary>
        ''' DropDownList allows only listed rows to be picked. Item index i always matches row i of
        ''' dtNguon, and GiaTri and ChonDong rely on that.
        ''' </summary>
        Private cbo As New ComboBox
        Private dtNguon As DataTable

        Public Property aaCodeWidth As Integer
        Public Property aaField3 As String
        Public Property aaField4 As String
        Public Property aaField5 As String
        Public Property aaListColWidth As String
        Public Property aaVisibleAddNew As Boolean
        Public Property aaVisibleText As Boolean

        Public Sub New()
            cbo.DropDownStyle = ComboBoxStyle.DropDownList
            ThemNhap(cbo)
        End Sub

        Public Property aaDataSource() As DataTable
            Get
                Return dtNguon
            End Get
            Set(ByVal value As DataTable)
                ' Assigning clears the old items and the selection. The table is kept by
                ' reference, so rows added or removed later without reassigning break the
                ' index-to-row match.
                dtNguon = value
                cbo.Items.Clear()
                If value Is Nothing Then Exit Property
                For Each r As DataRow In value.Rows
                    Dim ma As String = Convert.ToString(r("Code"))
                    ' A row with Code "A1" and Name "Kho 1" shows "A1 - Kho 1". An empty or NULL
                    ' Code shows only the Name.
                    cbo.Items.Add(If(ma = "", Convert.ToString(r("Name")), ma & " - " & Convert.ToString(r("Name"))))
                Next
            End Set
        End Property

        Public Property aaSelectIndex() As Integer
            Get
                Return cbo.SelectedIndex
            End Get
            Set(ByVal value As Integer)
                ' An index at or past the item count clears the selection instead of throwing. For
                ' example, 5 on a three-item list gives -1.
                cbo.SelectedIndex = If(value < cbo.Items.Count, value, -1)
            End Set
        End Property

        Public Property aaValueCode() As Object
            Get
                Return GiaTri("Code")
            End Get
            Set(ByVal value As Object)
                ChonDong("Code", value)
            End Set
        End Property

        Public Property aaValueName() As Object
            Get
                Return GiaTri("Name")
            End Get
            Set(ByVal value As Object)
                ChonDong("Name", value)
            End Set
        End Property

        Private Function GiaTri(ByVal cot As String) As Object
            ' Returns "" rather than Nothing when nothing is selected or no source is set.
            ' Otherwise it returns the raw cell, which can be DBNull.
            If cbo.SelectedIndex < 0 OrElse dtNguon Is Nothing Then Return ""
            Return dtNguon.Rows(cbo.SelectedIndex)(cot)
        End Function

        ''' <summary>Chọn dòng đầu tiên có cột bằng giá trị (không phân biệt hoa thường); không có thì bỏ chọn.</summary>
        Private Sub ChonDong(ByVal cot As String, ByVal value As Object)
            ' -1 stays when nothing matches, which clears the selection.
            Dim idx As Integer = -1
            If dtNguon IsNot Nothing Then
                For i As Integer = 0 To dtNguon.Rows.Count - 1
                    ' Both sides go through Convert.ToString, so a number 5 matches the text "5",
                    ' and assigning "" or Nothing selects the first row whose cell is empty or
                    ' NULL.
                    If String.Equals(Convert.ToString(dtNguon.Rows(i)(cot)), Convert.ToString(value), StringComparison.OrdinalIgnoreCase) Then
                        idx = i
                        Exit For
                    End If
                Next
            End If
            cbo.SelectedIndex = idx
        End Sub


        Public Property aaMaxDropDownItems() As Integer
            Get
                ' Passed straight through to the inner ComboBox.
                Return cbo.MaxDropDownItems
            End Get
            Set(ByVal value As Integer)
                cbo.MaxDropDownItems = value
            End Set
        End Property
    End Class
End Namespace
