' Small stand-in for the ComponentOne FlexGrid (C1.Win.C1FlexGrid), written for this project;
' it is not the vendor's code. It has only the members the report forms call: a DataTable bound
' into a cell store (fixed row 0 shows the column names, fixed column 0 heads the rows), styles,
' subtotal node rows, cell editing through a TextBox, a tab-separated SaveExcel and plain painting.
Imports System.ComponentModel
Imports System.IO
Imports System.Text

Namespace C1.Win.C1FlexGrid.Util.BaseControls
    Public Enum BorderStyleEnum
        FixedSingle = 1
        [Single] = 1
        Fixed3D = 2
    End Enum
End Namespace

Namespace C1.Win.C1FlexGrid

    Public Enum AggregateEnum
        Clear = 1
        Sum = 2
    End Enum

    Public Enum AllowMergingEnum
        RestrictCols = 3
    End Enum

    Public Enum AllowSortingEnum
        None = 0
    End Enum

    Public Enum CellStyleEnum
        GrandTotal = 13
        Subtotal0 = 14
        Subtotal1 = 15
        Subtotal2 = 16
    End Enum

    Public Enum FileFlags
        IncludeFixedCells = 1
    End Enum

    Public Enum SelectionModeEnum
        Row = 3
        Column = 5
        ColumnRange = 6
    End Enum

    Public Enum TextAlignEnum
        CenterCenter = 4
    End Enum

    Public Enum TreeStyleFlags
        Simple = 3
        Complete = 15
    End Enum

    Public Delegate Sub RowColEventHandler(ByVal sender As Object, ByVal e As RowColEventArgs)

    Public Class RowColEventArgs
        Inherits EventArgs
        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            Me.Row = row
            Me.Col = col
        End Sub
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer
    End Class

    ''' <summary>Colours and font of a cell; Color.Empty / Nothing mean "as the grid".</summary>
    Public Class CellStyle
        Public Property BackColor As Color = Color.Empty
        Public Property ForeColor As Color = Color.Empty
        Public Property Font As Font
    End Class

    Public Class CellStyleCollection
        Private ReadOnly mNamed As New Dictionary(Of String, CellStyle)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly mBuiltIn As New Dictionary(Of CellStyleEnum, CellStyle)
        Friend Sub New()
            For Each e As CellStyleEnum In New CellStyleEnum() {CellStyleEnum.GrandTotal, CellStyleEnum.Subtotal0, CellStyleEnum.Subtotal1, CellStyleEnum.Subtotal2}
                mBuiltIn(e) = New CellStyle
            Next
        End Sub
        ''' <summary>Adds a named style; a name already present gives back that style.</summary>
        Public Function Add(ByVal name As String) As CellStyle
            Dim s As CellStyle = Nothing
            If Not mNamed.TryGetValue(name, s) Then
                s = New CellStyle
                mNamed(name) = s
            End If
            Return s
        End Function
        Default Public ReadOnly Property Item(ByVal style As CellStyleEnum) As CellStyle
            Get
                ' This stub creates only GrandTotal and Subtotal0 to Subtotal2, so any other
                ' CellStyleEnum value throws KeyNotFoundException here. In C1FlexGrid, Styles
                ' holds a built-in style for every CellStyleEnum value, such as Normal, Fixed or
                ' Highlight.
                Return mBuiltIn(style)
            End Get
        End Property
    End Class

    Public Class GridTree
        Public Property Column As Integer = -1
        Public Property Style As TreeStyleFlags
    End Class

    ''' <summary>What rows and columns share.</summary>
    Public MustInherit Class RowCol
        Friend Grid As C1FlexGrid
        Friend Owner As IList
        Private mVisible As Boolean = True
        Public Property Visible As Boolean
            Get
                Return mVisible
            End Get
            Set(ByVal value As Boolean)
                mVisible = value
                Grid.Changed()
            End Set
        End Property
        ''' <summary>
        ''' This stub stores the row or column AllowMerging flag but never reads it, unlike
        ''' C1FlexGrid, where it lets adjacent equal cells in that row or column merge.
        ''' </summary>
        Public Property AllowMerging As Boolean
        Public ReadOnly Property Index As Integer
            Get
                Return Owner.IndexOf(Me)
            End Get
        End Property
    End Class

    Public Class Row
        Inherits RowCol
        Friend Data() As Object
        Friend DataRow As DataRow
        Friend CellStyles() As CellStyle
        Friend mIsNode As Boolean
        Friend Level As Integer
        Friend GroupOn As Integer
        Friend Sub New(ByVal grid As C1FlexGrid, ByVal owner As IList, ByVal nCols As Integer)
            Me.Grid = grid
            Me.Owner = owner
            ReDim Data(nCols - 1)
        End Sub
        Public ReadOnly Property IsNode As Boolean
            Get
                Return mIsNode
            End Get
        End Property
    End Class

    Public Class Column
        Inherits RowCol
        Private mWidth As Integer = 100
        Friend DataType As Type = GetType(Object)
        Public Property Name As String = ""
        Public Property TextAlign As TextAlignEnum
        Public Property Width As Integer
            Get
                Return mWidth
            End Get
            Set(ByVal value As Integer)
                mWidth = value
                Grid.Changed()
            End Set
        End Property
    End Class

    Public Class RowCollection
        Private ReadOnly mGrid As C1FlexGrid
        Private mDefault As Integer = 18
        Friend Sub New(ByVal grid As C1FlexGrid)
            mGrid = grid
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return mGrid.RowList.Count
            End Get
        End Property
        Public ReadOnly Property Fixed As Integer
            Get
                ' This stub always has one fixed row and offers no setter, unlike C1FlexGrid,
                ' where Rows.Fixed can be set to any number of fixed rows.
                Return 1
            End Get
        End Property
        Public Property DefaultSize As Integer
            Get
                Return mDefault
            End Get
            Set(ByVal value As Integer)
                mDefault = Math.Max(4, value)
                mGrid.Changed()
            End Set
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As Row
            Get
                Return mGrid.RowList(index)
            End Get
        End Property
        ''' <summary>Inserts an empty unbound row at index.</summary>
        Public Function Insert(ByVal index As Integer) As Row
            Dim r As New Row(mGrid, mGrid.RowList, mGrid.ColList.Count)
            mGrid.RowList.Insert(index, r)
            mGrid.Changed()
            Return r
        End Function
    End Class

    Public Class ColumnCollection
        Private ReadOnly mGrid As C1FlexGrid
        Friend Sub New(ByVal grid As C1FlexGrid)
            mGrid = grid
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return mGrid.ColList.Count
            End Get
        End Property
        Public ReadOnly Property Fixed As Integer
            Get
                ' This stub always has one fixed column and offers no setter, unlike C1FlexGrid,
                ' where Cols.Fixed can be set to any number of fixed columns.
                Return 1
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As Column
            Get
                Return mGrid.ColList(index)
            End Get
        End Property
        ''' <summary>The column of that name (any case), or Nothing.</summary>
        Default Public ReadOnly Property Item(ByVal name As String) As Column
            Get
                For Each c As Column In mGrid.ColList
                    If String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase) Then Return c
                Next
                Return Nothing
            End Get
        End Property
    End Class

    Public Class C1FlexGrid
        Inherits Control
        Implements ISupportInitialize

        Friend ReadOnly RowList As New List(Of Row)
        Friend ReadOnly ColList As New List(Of Column)
        Private mDataSource As Object
        Private mRedraw As Boolean = True, mDirty As Boolean = True
        Private mRow As Integer = -1, mCol As Integer = -1
        Private ReadOnly vs As New VScrollBar
        Private ReadOnly hs As New HScrollBar
        Private editor As TextBox
        Private editRow As Integer = -1, editCol As Integer = -1
        Private resizeCol As Integer = -1, resizeX As Integer, resizeW As Integer

        Public Event AfterEdit As RowColEventHandler

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.ResizeRedraw Or ControlStyles.Selectable Or ControlStyles.StandardClick Or ControlStyles.StandardDoubleClick, True)
            Rows = New RowCollection(Me)
            Cols = New ColumnCollection(Me)
            Styles = New CellStyleCollection()
            BackColor = SystemColors.Window
            vs.Dock = DockStyle.Right
            hs.Dock = DockStyle.Bottom
            Dim scrolled As EventHandler = Sub(sender, e)
                                               CloseEditor(True)
                                               Invalidate()
                                           End Sub
            AddHandler vs.ValueChanged, scrolled
            AddHandler hs.ValueChanged, scrolled
            Controls.Add(vs)
            Controls.Add(hs)
            Build(Nothing)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

#Region "Plain settings"
        Public Property AllowEditing As Boolean = True
        ''' <summary>
        ''' This stub stores the grid-level AllowMerging but never reads it; OnPaint draws every
        ''' cell on its own. In C1FlexGrid, RestrictCols merges equal adjacent cells.
        ''' </summary>
        Public Property AllowMerging As AllowMergingEnum
        Public Property AllowSorting As AllowSortingEnum
        ''' <summary>
        ''' This stub only keeps the ColumnInfo and StyleInfo strings, unlike C1FlexGrid, which
        ''' parses them into column settings and cell styles when they are set.
        ''' </summary>
        Public Property ColumnInfo As String = ""
        Public Property StyleInfo As String = ""
        Public Property ExtendLastCol As Boolean
        Public Property BorderStyle As Util.BaseControls.BorderStyleEnum = Util.BaseControls.BorderStyleEnum.Fixed3D
        Public Property SelectionMode As SelectionModeEnum = SelectionModeEnum.Row
        Public ReadOnly Property Rows As RowCollection
        Public ReadOnly Property Cols As ColumnCollection
        Public ReadOnly Property Styles As CellStyleCollection
        ''' <summary>
        ''' This stub uses only Tree.Column, to indent text in OnPaint, and never reads Tree.Style.
        ''' C1FlexGrid uses Style to draw outline lines and expand/collapse buttons on node rows.
        ''' </summary>
        Public ReadOnly Property Tree As New GridTree
        ''' <summary>False stops painting; setting True paints again.</summary>
        Public Property Redraw As Boolean
            Get
                Return mRedraw
            End Get
            Set(ByVal value As Boolean)
                mRedraw = value
                If value Then Changed()
            End Set
        End Property
        ''' <summary>Current row (set by clicks and arrow keys).</summary>
        Public Property Row As Integer
            Get
                Return mRow
            End Get
            Set(ByVal value As Integer)
                mRow = value
                EnsureVisible(mRow, mCol)
                Invalidate()
            End Set
        End Property
        ''' <summary>Current column.</summary>
        Public Property Col As Integer
            Get
                Return mCol
            End Get
            Set(ByVal value As Integer)
                mCol = value
                EnsureVisible(mRow, mCol)
                Invalidate()
            End Set
        End Property
#End Region

#Region "Data"
        ''' <summary>A DataTable (or DataView): fixed row 0 gets the column names, row r the table's row r-1.</summary>
        Public Property DataSource As Object
            Get
                Return mDataSource
            End Get
            Set(ByVal value As Object)
                mDataSource = value
                Dim dt As DataTable = TryCast(value, DataTable)
                ' This stub binds a DataView as a copy made by ToTable, so cell edits go into the
                ' copy's rows and never reach the view's own table. C1FlexGrid binds the view
                ' itself and writes edits through it.
                If dt Is Nothing AndAlso TypeOf value Is DataView Then dt = DirectCast(value, DataView).ToTable()
                ' This stub reads the table only once, when DataSource is set: rows added, changed
                ' or removed in the table later are not shown until DataSource is set again.
                ' C1FlexGrid follows the source's change notifications.
                Build(dt)
            End Set
        End Property

        Private Sub Build(ByVal dt As DataTable)
            CloseEditor(False)
            RowList.Clear()
            ColList.Clear()
            Dim fc As New Column With {.Grid = Me, .Owner = ColList}
            fc.Width = 20
            ColList.Add(fc)
            If dt IsNot Nothing Then
                For Each dc As DataColumn In dt.Columns
                    ColList.Add(New Column With {.Grid = Me, .Owner = ColList, .Name = dc.ColumnName, .DataType = dc.DataType})
                Next
            End If
            Dim head As New Row(Me, RowList, ColList.Count)
            For c As Integer = 1 To ColList.Count - 1
                head.Data(c) = ColList(c).Name
            Next
            RowList.Add(head)
            If dt IsNot Nothing Then
                For Each dr As DataRow In dt.Rows
                    If dr.RowState = DataRowState.Deleted Then Continue For
                    Dim r As New Row(Me, RowList, ColList.Count) With {.DataRow = dr}
                    For c As Integer = 0 To dt.Columns.Count - 1
                        r.Data(c + 1) = dr(c)
                    Next
                    RowList.Add(r)
                Next
            End If
            mRow = If(RowList.Count > 1, 1, -1)
            mCol = If(ColList.Count > 1, 1, -1)
            vs.Value = 0
            hs.Value = 0
            Changed()
        End Sub

        Private Function ColIndex(ByVal colName As String) As Integer
            Dim c As Column = Cols(colName)
            If c Is Nothing Then Throw New ArgumentException("Column '" & colName & "' not found.")
            Return c.Index
        End Function

        ''' <summary>Cell value; an empty cell gives Nothing, or DBNull on a bound row as its DataRow holds it.</summary>
        Default Public Property Item(ByVal row As Integer, ByVal colName As String) As Object
            Get
                Return RowList(row).Data(ColIndex(colName))
            End Get
            Set(ByVal value As Object)
                GhiO(row, ColIndex(colName), value)
            End Set
        End Property

        ''' <summary>Writes a cell and, on a bound row, its DataRow too, as a bound grid does.</summary>
        Private Sub GhiO(ByVal row As Integer, ByVal col As Integer, ByVal value As Object)
            Dim dr As DataRow = RowList(row).DataRow
            If dr Is Nothing Then
                RowList(row).Data(col) = If(IsDBNull(value), Nothing, value)
            Else
                dr(col - 1) = If(value Is Nothing, DBNull.Value, value)
                RowList(row).Data(col) = dr(col - 1)
            End If
            Changed()
        End Sub

        Public Sub SetCellStyle(ByVal row As Integer, ByVal col As Integer, ByVal style As CellStyle)
            Dim r As Row = RowList(row)
            If r.CellStyles Is Nothing Then ReDim r.CellStyles(ColList.Count - 1)
            r.CellStyles(col) = style
            Changed()
        End Sub

        Public Sub Subtotal(ByVal aggType As AggregateEnum)
            Subtotal(aggType, 0, -1, -1, "")
        End Sub

        ''' <summary>Clear removes every node row. Sum puts a node row above each run of data rows with
        ''' the same value in column groupOn (runs also end at nodes of a lower level) and adds the sum of
        ''' column totalOn to it; a node of this level and groupOn already there is reused, so one call per
        ''' summed column fills the same nodes. groupOn below Cols.Fixed makes one group of all rows.</summary>
        Public Sub Subtotal(ByVal aggType As AggregateEnum, ByVal level As Integer, ByVal groupOn As Integer, ByVal totalOn As Integer, ByVal caption As String)
            CloseEditor(False)
            If aggType = AggregateEnum.Clear Then
                RowList.RemoveAll(Function(x) x.IsNode)
                If mRow >= RowList.Count Then mRow = RowList.Count - 1
                Changed()
                Return
            End If
            Dim byKey As Boolean = groupOn >= Cols.Fixed AndAlso groupOn < ColList.Count
            Dim i As Integer = Rows.Fixed
            Do While i < RowList.Count
                If RowList(i).IsNode Then
                    i += 1
                    Continue Do
                End If
                Dim first As Integer = i
                Dim key As Object = If(byKey, RowList(i).Data(groupOn), Nothing)
                Dim sum As Decimal = 0
                Dim j As Integer = i
                Do While j < RowList.Count
                    Dim r As Row = RowList(j)
                    If r.IsNode Then
                        If r.Level < level Then Exit Do
                    Else
                        If byKey AndAlso Not Object.Equals(r.Data(groupOn), key) Then Exit Do
                        If totalOn >= 0 AndAlso totalOn < ColList.Count Then sum += ToDec(r.Data(totalOn))
                    End If
                    j += 1
                Loop
                ' a node of this level may already sit above the group (among inner nodes)
                Dim node As Row = Nothing
                Dim p As Integer = first - 1
                Do While p >= Rows.Fixed AndAlso RowList(p).IsNode AndAlso RowList(p).Level >= level
                    If RowList(p).Level = level AndAlso RowList(p).GroupOn = groupOn Then
                        node = RowList(p)
                        Exit Do
                    End If
                    p -= 1
                Loop
                If node Is Nothing Then
                    Dim at As Integer = first
                    Do While at - 1 >= Rows.Fixed AndAlso RowList(at - 1).IsNode AndAlso RowList(at - 1).Level > level
                        at -= 1
                    Loop
                    node = New Row(Me, RowList, ColList.Count) With {.mIsNode = True, .Level = level, .GroupOn = groupOn}
                    Dim text As String = If(String.IsNullOrEmpty(caption), Convert.ToString(key), String.Format(caption, key))
                    Dim capCol As Integer = If(byKey, groupOn, If(Tree.Column >= Cols.Fixed AndAlso Tree.Column < ColList.Count, Tree.Column, Cols.Fixed))
                    If capCol < ColList.Count Then node.Data(capCol) = text
                    RowList.Insert(at, node)
                    j += 1
                End If
                If totalOn >= 0 AndAlso totalOn < ColList.Count AndAlso totalOn <> groupOn Then
                    node.Data(totalOn) = ToDec(node.Data(totalOn)) + sum
                End If
                i = j
            Loop
            Changed()
        End Sub

        Private Shared Function ToDec(ByVal v As Object) As Decimal
            If v Is Nothing OrElse IsDBNull(v) OrElse TypeOf v Is Boolean Then Return 0
            If TypeOf v Is String AndAlso Not IsNumeric(v) Then Return 0
            Try
                Return Convert.ToDecimal(v)
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>Writes the cells as tab-separated text (fixed row and column with IncludeFixedCells).</summary>
        Public Sub SaveExcel(ByVal fileName As String, ByVal sheetName As String, ByVal flags As FileFlags)
            ' This stub ignores sheetName and writes UTF-8 tab-separated text, whatever extension
            ' fileName has. C1FlexGrid's SaveExcel writes an Excel workbook and uses sheetName for
            ' the sheet.
            Dim fromIdx As Integer = If((flags And FileFlags.IncludeFixedCells) <> 0, 0, 1)
            Dim sb As New StringBuilder
            For r As Integer = fromIdx To RowList.Count - 1
                Dim parts As New List(Of String)
                For c As Integer = fromIdx To ColList.Count - 1
                    Dim v As Object = RowList(r).Data(c)
                    parts.Add(If(v Is Nothing, "", v.ToString().Replace(vbTab, " ").Replace(vbCr, " ").Replace(vbLf, " ")))
                Next
                sb.Append(String.Join(vbTab, parts.ToArray())).Append(vbCrLf)
            Next
            File.WriteAllText(fileName, sb.ToString(), New UTF8Encoding(True))
        End Sub
#End Region

#Region "Editing"
        Public Function StartEditing(ByVal row As Integer, ByVal col As Integer) As Boolean
            Return StartEditing(row, col, ControlChars.NullChar)
        End Function

        ''' <summary>Opens a TextBox over the cell (key, when not NullChar, starts its text). Enter or
        ''' leaving commits the text into the cell and raises AfterEdit; Esc cancels.</summary>
        Public Function StartEditing(ByVal row As Integer, ByVal col As Integer, ByVal key As Char) As Boolean
            If Not AllowEditing OrElse row < Rows.Fixed OrElse row >= RowList.Count OrElse col < Cols.Fixed OrElse col >= ColList.Count Then Return False
            If Not RowList(row).Visible OrElse Not ColList(col).Visible Then Return False
            CloseEditor(True)
            mRow = row
            mCol = col
            EnsureVisible(row, col)
            Dim rc As Rectangle = CellRect(row, col)
            If rc.IsEmpty Then Return False
            If editor Is Nothing Then
                editor = New TextBox With {.BorderStyle = Windows.Forms.BorderStyle.None, .Visible = False}
                AddHandler editor.KeyDown, AddressOf Editor_KeyDown
                AddHandler editor.Leave, Sub() CloseEditor(True)
                Controls.Add(editor)
            End If
            editRow = row
            editCol = col
            editor.Font = Font
            editor.Bounds = New Rectangle(rc.X + 1, rc.Y + 1, rc.Width - 1, rc.Height - 1)
            If key <> ControlChars.NullChar AndAlso Not Char.IsControl(key) Then
                editor.Text = key
                editor.SelectionStart = 1
            Else
                editor.Text = CellText(RowList(row).Data(col), False)
                editor.SelectAll()
            End If
            editor.Visible = True
            editor.Focus()
            Return True
        End Function

        Private Sub Editor_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Escape Then
                CloseEditor(e.KeyCode = Keys.Enter)
                e.Handled = True
                e.SuppressKeyPress = True
                Focus()
            End If
        End Sub

        Private Sub CloseEditor(ByVal commit As Boolean)
            If editor Is Nothing OrElse editRow < 0 Then Return
            Dim r As Integer = editRow, c As Integer = editCol
            editRow = -1
            editor.Visible = False
            If Not commit OrElse r >= RowList.Count OrElse c >= ColList.Count Then Return
            Dim text As String = editor.Text
            Dim v As Object = text
            If text.Trim() = "" Then
                v = Nothing
            ElseIf IsNumType(ColList(c).DataType) AndAlso IsNumeric(text) Then
                v = CDec(text)
            End If
            GhiO(r, c, v)
            RaiseEvent AfterEdit(Me, New RowColEventArgs(r, c))
        End Sub

        Private Shared Function IsNumType(ByVal t As Type) As Boolean
            Select Case Type.GetTypeCode(t)
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                     TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    Return True
            End Select
            Return False
        End Function
#End Region

#Region "Layout and painting"
        ''' <summary>Cells, rows or columns changed: scrollbars are set again before the next layout.</summary>
        Friend Sub Changed()
            mDirty = True
            If mRedraw Then Invalidate()
        End Sub

        Private Sub UpdateScroll()
            If Not mDirty Then Return
            mDirty = False
            Dim page As Integer = Math.Max(1, (ClientSize.Height - hs.Height) \ Rows.DefaultSize - 1)
            Dim nr As Integer = ScrollRows().Count
            vs.LargeChange = page
            vs.Maximum = Math.Max(0, nr - 1)
            vs.Enabled = nr > page
            If vs.Value > Math.Max(0, nr - page) Then vs.Value = Math.Max(0, nr - page)
            Dim nc As Integer = ScrollCols().Count
            hs.LargeChange = 1
            hs.Maximum = Math.Max(0, nc - 1)
            hs.Enabled = nc > 1
        End Sub

        Private Function ScrollRows() As List(Of Integer)
            Dim l As New List(Of Integer)
            For r As Integer = Rows.Fixed To RowList.Count - 1
                If RowList(r).Visible Then l.Add(r)
            Next
            Return l
        End Function

        Private Function ScrollCols() As List(Of Integer)
            Dim l As New List(Of Integer)
            For c As Integer = Cols.Fixed To ColList.Count - 1
                If ColList(c).Visible Then l.Add(c)
            Next
            Return l
        End Function

        Private ReadOnly Property DataArea As Rectangle
            Get
                Return New Rectangle(0, 0, ClientSize.Width - vs.Width, ClientSize.Height - hs.Height)
            End Get
        End Property

        ''' <summary>Screen layout: (index, x, width) of the columns and (index, y) of the rows shown.</summary>
        Private Sub GetLayout(ByRef cs As List(Of Integer()), ByRef rs As List(Of Integer()))
            UpdateScroll()
            Dim area As Rectangle = DataArea
            Dim h As Integer = Rows.DefaultSize
            cs = New List(Of Integer())
            Dim x As Integer = 0
            If ColList(0).Visible Then
                cs.Add(New Integer() {0, 0, ColList(0).Width})
                x = ColList(0).Width
            End If
            Dim sc As List(Of Integer) = ScrollCols()
            For k As Integer = Math.Min(hs.Value, Math.Max(0, sc.Count - 1)) To sc.Count - 1
                If x >= area.Width Then Exit For
                Dim w As Integer = Math.Max(0, ColList(sc(k)).Width)
                If ExtendLastCol AndAlso k = sc.Count - 1 Then w = Math.Max(w, area.Width - x)
                cs.Add(New Integer() {sc(k), x, w})
                x += w
            Next
            rs = New List(Of Integer())
            rs.Add(New Integer() {0, 0})
            Dim y As Integer = h
            Dim sr As List(Of Integer) = ScrollRows()
            For k As Integer = Math.Min(vs.Value, Math.Max(0, sr.Count - 1)) To sr.Count - 1
                If y >= area.Height Then Exit For
                rs.Add(New Integer() {sr(k), y})
                y += h
            Next
        End Sub

        Private Function CellRect(ByVal row As Integer, ByVal col As Integer) As Rectangle
            Dim cs As List(Of Integer()) = Nothing, rs As List(Of Integer()) = Nothing
            GetLayout(cs, rs)
            Dim c = cs.Find(Function(a) a(0) = col), r = rs.Find(Function(a) a(0) = row)
            If c Is Nothing OrElse r Is Nothing Then Return Rectangle.Empty
            Return New Rectangle(c(1), r(1), c(2), Rows.DefaultSize)
        End Function

        Private Sub EnsureVisible(ByVal row As Integer, ByVal col As Integer)
            UpdateScroll()
            If row >= Rows.Fixed Then
                Dim k As Integer = ScrollRows().IndexOf(row)
                Dim page As Integer = Math.Max(1, DataArea.Height \ Rows.DefaultSize - 1)
                If k >= 0 AndAlso k < vs.Value Then vs.Value = k
                If k >= 0 AndAlso k >= vs.Value + page Then vs.Value = Math.Min(vs.Maximum, k - page + 1)
            End If
            If col >= Cols.Fixed Then
                Dim k As Integer = ScrollCols().IndexOf(col)
                If k >= 0 AndAlso k < hs.Value Then hs.Value = k
                If k > hs.Value Then
                    Dim r As Rectangle = CellRect(0, col)
                    Do While (r.IsEmpty OrElse r.Right > DataArea.Width) AndAlso hs.Value < k
                        hs.Value += 1
                        r = CellRect(0, col)
                    Loop
                End If
            End If
        End Sub

        Private Function HitTest(ByVal pt As Point, ByRef row As Integer, ByRef col As Integer) As Boolean
            Dim cs As List(Of Integer()) = Nothing, rs As List(Of Integer()) = Nothing
            GetLayout(cs, rs)
            row = -1
            col = -1
            For Each c In cs
                If pt.X >= c(1) AndAlso pt.X < c(1) + c(2) Then col = c(0)
            Next
            For Each r In rs
                If pt.Y >= r(1) AndAlso pt.Y < r(1) + Rows.DefaultSize Then row = r(0)
            Next
            Return row >= 0 AndAlso col >= 0
        End Function

        Private Function CellText(ByVal v As Object, ByVal forDisplay As Boolean) As String
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            If TypeOf v Is Date Then
                Dim d As Date = CDate(v)
                Return If(d.TimeOfDay.Ticks = 0, d.ToString("dd/MM/yyyy"), d.ToString("dd/MM/yyyy HH:mm"))
            End If
            If forDisplay AndAlso (TypeOf v Is Decimal OrElse TypeOf v Is Double OrElse TypeOf v Is Single) Then Return String.Format("{0:#,##0.##}", v)
            Return v.ToString()
        End Function

        Private Function Pick(ByVal a As Color, ByVal b As Color) As Color
            Return If(a.IsEmpty, b, a)
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            If Not mRedraw Then Return
            Dim gr As Graphics = e.Graphics
            gr.Clear(BackColor)
            Dim cs As List(Of Integer()) = Nothing, rs As List(Of Integer()) = Nothing
            GetLayout(cs, rs)
            Dim h As Integer = Rows.DefaultSize
            Dim maxLevel As Integer = 0
            For Each r As Row In RowList
                If r.IsNode Then maxLevel = Math.Max(maxLevel, r.Level)
            Next
            Using gridPen As New Pen(SystemColors.ControlDark)
                For Each ri In rs
                    Dim r As Row = RowList(ri(0))
                    For Each ci In cs
                        Dim c As Integer = ci(0)
                        Dim rc As New Rectangle(ci(1), ri(1), ci(2), h)
                        Dim fixedCell As Boolean = ri(0) = 0 OrElse c = 0
                        Dim back As Color = If(fixedCell, SystemColors.Control, BackColor)
                        Dim fore As Color = ForeColor
                        Dim fnt As Font = Font
                        If Not fixedCell AndAlso r.IsNode Then
                            ' Node rows of this stub take only BackColor, ForeColor and Font from
                            ' these styles, because CellStyle here has no other members.
                            Dim st As CellStyle = Styles(If(r.GroupOn < Cols.Fixed, CellStyleEnum.GrandTotal, CType(CellStyleEnum.Subtotal0 + Math.Min(Math.Max(r.Level, 0), 2), CellStyleEnum)))
                            back = Pick(st.BackColor, back) : fore = Pick(st.ForeColor, fore) : fnt = If(st.Font, fnt)
                        End If
                        If r.CellStyles IsNot Nothing AndAlso c < r.CellStyles.Length AndAlso r.CellStyles(c) IsNot Nothing Then
                            Dim st As CellStyle = r.CellStyles(c)
                            back = Pick(st.BackColor, back) : fore = Pick(st.ForeColor, fore) : fnt = If(st.Font, fnt)
                        End If
                        If Not fixedCell AndAlso ri(0) = mRow AndAlso (SelectionMode = SelectionModeEnum.Row OrElse c = mCol) Then
                            back = SystemColors.Highlight : fore = SystemColors.HighlightText
                        End If
                        Using b As New SolidBrush(back)
                            gr.FillRectangle(b, rc)
                        End Using
                        gr.DrawRectangle(gridPen, rc.X, rc.Y, rc.Width - 1, rc.Height - 1)
                        Dim v As Object = If(c < r.Data.Length, r.Data(c), Nothing)
                        Dim flags As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.NoPrefix Or TextFormatFlags.EndEllipsis
                        If ColList(c).TextAlign = TextAlignEnum.CenterCenter OrElse ri(0) = 0 Then
                            flags = flags Or TextFormatFlags.HorizontalCenter
                        ElseIf v IsNot Nothing AndAlso IsNumType(v.GetType()) Then
                            flags = flags Or TextFormatFlags.Right
                        End If
                        Dim tr As Rectangle = Rectangle.Inflate(rc, -2, 0)
                        If c = Tree.Column AndAlso ri(0) > 0 AndAlso maxLevel > 0 Then
                            Dim indent As Integer = 10 * If(r.IsNode, Math.Max(r.Level - 1, 0), maxLevel)
                            tr = New Rectangle(tr.X + indent, tr.Y, Math.Max(0, tr.Width - indent), tr.Height)
                        End If
                        TextRenderer.DrawText(gr, CellText(v, True), fnt, tr, fore, flags)
                    Next
                Next
            End Using
            If BorderStyle = Util.BaseControls.BorderStyleEnum.Fixed3D Then
                ControlPaint.DrawBorder3D(gr, ClientRectangle, Border3DStyle.Sunken)
            Else
                ControlPaint.DrawBorder(gr, ClientRectangle, SystemColors.ControlDarkDark, ButtonBorderStyle.Solid)
            End If
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Changed()
        End Sub
#End Region

#Region "Mouse and keys"
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            Focus()
            Dim r As Integer, c As Integer
            If HitTest(e.Location, r, c) Then
                If r = 0 AndAlso c > 0 Then
                    Dim rc As Rectangle = CellRect(0, c)
                    If e.X >= rc.Right - 4 Then
                        resizeCol = c : resizeX = e.X : resizeW = ColList(c).Width
                    End If
                ElseIf r >= Rows.Fixed Then
                    mRow = r
                    If c >= Cols.Fixed Then mCol = c
                    Invalidate()
                End If
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            If resizeCol > 0 Then ColList(resizeCol).Width = Math.Max(1, resizeW + e.X - resizeX)
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            resizeCol = -1
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            Dim v As Integer = vs.Value - Math.Sign(e.Delta) * 3
            vs.Value = Math.Max(0, Math.Min(Math.Max(0, vs.Maximum - vs.LargeChange + 1), v))
            MyBase.OnMouseWheel(e)
        End Sub

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Private Function MoveIn(ByVal list As List(Of Integer), ByVal cur As Integer, ByVal delta As Integer) As Integer
            If list.Count = 0 Then Return cur
            Dim k As Integer = list.IndexOf(cur)
            If k < 0 Then k = 0 Else k = Math.Max(0, Math.Min(list.Count - 1, k + delta))
            Return list(k)
        End Function

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            Dim page As Integer = Math.Max(1, DataArea.Height \ Rows.DefaultSize - 1)
            Select Case e.KeyCode
                Case Keys.Up : Row = MoveIn(ScrollRows(), mRow, -1)
                Case Keys.Down : Row = MoveIn(ScrollRows(), mRow, 1)
                Case Keys.PageUp : Row = MoveIn(ScrollRows(), mRow, -page)
                Case Keys.PageDown : Row = MoveIn(ScrollRows(), mRow, page)
                Case Keys.Home : Row = MoveIn(ScrollRows(), mRow, -RowList.Count)
                Case Keys.End : Row = MoveIn(ScrollRows(), mRow, RowList.Count)
                Case Keys.Left : Col = MoveIn(ScrollCols(), mCol, -1)
                Case Keys.Right : Col = MoveIn(ScrollCols(), mCol, 1)
                Case Keys.F2 : StartEditing(mRow, mCol)
            End Select
            MyBase.OnKeyDown(e)
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If Not e.Handled AndAlso Not Char.IsControl(e.KeyChar) AndAlso StartEditing(mRow, mCol, e.KeyChar) Then e.Handled = True
        End Sub
#End Region

    End Class
End Namespace
