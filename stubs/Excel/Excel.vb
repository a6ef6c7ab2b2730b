' Stand-in for Microsoft Excel's interop assembly (Microsoft.Office.Interop.Excel). Excel is a host
' program and is not rebuilt here; this file holds only what sys_ExportExcel calls.
' A workbook file is a tab-separated text sheet: one line per row, cells split by tabs.
' Formatting (merge, font, alignment, number format, row height, fit) is kept on the cells, not drawn.
' Visible = True shows each open workbook's cells in a plain window, as Excel would show them.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlVAlign
        xlVAlignCenter = -4108
    End Enum

    <CoClass(GetType(ApplicationClass))>
    Public Interface Application
        ReadOnly Property Workbooks As Workbooks
        Property Visible As Boolean
    End Interface

    Public Class ApplicationClass
        Implements Application
        Private ReadOnly mBooks As New Workbooks()
        Private mVisible As Boolean

        Public ReadOnly Property Workbooks As Workbooks Implements Application.Workbooks
            Get
                Return mBooks
            End Get
        End Property

        ' Becoming visible opens a window for every workbook that is open.
        Public Property Visible As Boolean Implements Application.Visible
            Get
                Return mVisible
            End Get
            Set(value As Boolean)
                If value AndAlso Not mVisible Then
                    ' Each workbook gets its own plain window, and setting Visible back to False
                    ' leaves these windows open; in Excel, False hides the application again.
                    For Each b As Workbook In mBooks.Items
                        Dim w As New ExcelWindow(b)
                        w.Show()
                    Next
                End If
                mVisible = value
            End Set
        End Property
    End Class

    Public Class Workbooks
        Friend ReadOnly Items As New List(Of Workbook)

        ''' <summary>
        ''' Reads the file as UTF-8 tab-separated text into a single sheet, with each empty field
        ''' stored as Nothing; Excel parses the file's own workbook format and keeps every sheet.
        ''' </summary>
        Public Function Open(Filename As String) As Workbook
            Dim b As New Workbook(Filename)
            Items.Add(b)
            Return b
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly mSheets As New Sheets()
        Private ReadOnly mFile As String

        Friend Sub New(fileName As String)
            mFile = Path.GetFullPath(fileName)
            Dim ws As New Worksheet()
            For Each line As String In File.ReadAllLines(mFile, Encoding.UTF8)
                Dim row As New List(Of Cell)
                For Each s As String In line.Split(ControlChars.Tab)
                    row.Add(New Cell With {.Value = If(s = "", Nothing, s)})
                Next
                ws.Data.Add(row)
            Next
            mSheets.Items.Add(ws)
        End Sub

        Public ReadOnly Property FullName As String
            Get
                Return mFile
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return mSheets
            End Get
        End Property

        ' Writes the first sheet back to the file.
        Public Sub Save()
            Dim lines As New List(Of String)
            For Each row As List(Of Cell) In mSheets.Items(0).Data
                Dim cells As New List(Of String)
                For Each c As Cell In row
                    cells.Add(Cell.Text(c.Value))
                Next
                lines.Add(String.Join(ControlChars.Tab, cells))
            Next
            File.WriteAllLines(mFile, lines, Encoding.UTF8)
        End Sub
    End Class

    Public Class Sheets
        Friend ReadOnly Items As New List(Of Worksheet)

        Default Public ReadOnly Property Item(Index As Integer) As Worksheet
            Get
                Return Items(Index - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
    End Class

    Friend Class Cell
        Public Value As Object
        Public Format As New Dictionary(Of String, Object)

        ' The text a cell is saved and shown as.
        Friend Shared Function Text(v As Object) As String
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return ""
            If TypeOf v Is Date Then
                Dim d As Date = CDate(v)
                Return d.ToString(If(d.TimeOfDay.Ticks = 0, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"), CultureInfo.InvariantCulture)
            End If
            Dim s As String = Convert.ToString(v, CultureInfo.InvariantCulture)
            Return s.Replace(ControlChars.Tab, " "c).Replace(ControlChars.Cr, " "c).Replace(ControlChars.Lf, " "c)
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Data As New List(Of List(Of Cell))

        ' Row and column numbers start at 1, as in Excel.
        Friend Function GetCell(r As Integer, c As Integer) As Cell
            While Data.Count < r
                Data.Add(New List(Of Cell))
            End While
            Dim row As List(Of Cell) = Data(r - 1)
            While row.Count < c
                row.Add(New Cell())
            End While
            Return row(c - 1)
        End Function

        Public Function Cells(RowIndex As Integer, ColumnIndex As Integer) As Range
            Return New Range(Me, RowIndex, ColumnIndex, RowIndex, ColumnIndex)
        End Function

        Public Function Range(Cell1 As Range, Cell2 As Range) As Range
            Return New Range(Me, Cell1.Row1, Cell1.Col1, Cell2.Row2, Cell2.Col2)
        End Function

        ' Whole rows: a row number or "first:last".
        Public Function Rows(Index As Object) As Range
            Dim p() As String = CStr(Index).Split(":"c)
            Return New Range(Me, CInt(p(0)), 1, CInt(p(p.Length - 1)), 0)
        End Function

        ' Every column of the sheet.
        Public Function Columns() As Range
            Return New Range(Me, 1, 1, Math.Max(Data.Count, 1), 0)
        End Function
    End Class

    ' A block of cells; Col2 = 0 means whole rows.
    Public Class Range
        Private ReadOnly mSheet As Worksheet
        Friend ReadOnly Row1, Col1, Row2, Col2 As Integer

        Friend Sub New(ws As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            mSheet = ws : Row1 = r1 : Col1 = c1 : Row2 = r2 : Col2 = c2
        End Sub

        Private Function AllCells() As List(Of Cell)
            Dim l As New List(Of Cell)
            For r As Integer = Row1 To Row2
                Dim last As Integer = Col2
                If last = 0 Then last = If(r <= mSheet.Data.Count, mSheet.Data(r - 1).Count, 0)
                For c As Integer = Col1 To last
                    l.Add(mSheet.GetCell(r, c))
                Next
            Next
            Return l
        End Function

        Private Property Fmt(name As String) As Object
            Get
                Dim l As List(Of Cell) = AllCells()
                Dim v As Object = Nothing
                ' Reads the first cell's setting alone; Excel returns Null when the cells of a
                ' range differ.
                If l.Count > 0 Then l(0).Format.TryGetValue(name, v)
                Return v
            End Get
            Set(value As Object)
                For Each c As Cell In AllCells()
                    c.Format(name) = value
                Next
            End Set
        End Property

        Public Property Value As Object
            Get
                ' Gives only the top-left cell's value; for a block of cells, Excel returns a
                ' two-dimensional array.
                Return mSheet.GetCell(Row1, Col1).Value
            End Get
            Set(v As Object)
                For Each c As Cell In AllCells()
                    c.Value = v
                Next
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        Friend Property FormatOf(name As String) As Object
            Get
                Return Fmt(name)
            End Get
            Set(value As Object)
                Fmt(name) = value
            End Set
        End Property

        Public Property HorizontalAlignment As Object
            Get
                Return Fmt("HorizontalAlignment")
            End Get
            Set(value As Object)
                Fmt("HorizontalAlignment") = value
            End Set
        End Property

        Public Property NumberFormat As Object
            Get
                Return Fmt("NumberFormat")
            End Get
            Set(value As Object)
                Fmt("NumberFormat") = value
            End Set
        End Property

        Public Property WrapText As Object
            Get
                Return Fmt("WrapText")
            End Get
            Set(value As Object)
                Fmt("WrapText") = value
            End Set
        End Property

        Public Property RowHeight As Object
            Get
                Return Fmt("RowHeight")
            End Get
            Set(value As Object)
                Fmt("RowHeight") = value
            End Set
        End Property

        Public Sub Merge()
            ' Records the area on every cell but keeps each cell's value; Excel keeps only the
            ' top-left value when it merges.
            Fmt("MergeArea") = String.Format("R{0}C{1}:R{2}C{3}", Row1, Col1, Row2, Col2)
        End Sub

        Public Sub ClearFormats()
            For Each c As Cell In AllCells()
                c.Format.Clear()
            Next
        End Sub

        Public Sub AutoFit()
            ' Sets a flag and changes no width or height, unlike Excel, which resizes the cells.
            Fmt("AutoFit") = True
        End Sub

        ' Inserts as many empty rows as this range has, above its first row; they take the
        ' formats of the row above, as Excel does.
        Public Sub Insert()
            If Row1 > 1 Then mSheet.GetCell(Row1 - 1, 1)
            mSheet.GetCell(Row1, 1)
            For i As Integer = 1 To Row2 - Row1 + 1
                Dim row As New List(Of Cell)
                If Row1 > 1 Then
                    For Each c As Cell In mSheet.Data(Row1 - 2)
                        row.Add(New Cell With {.Format = New Dictionary(Of String, Object)(c.Format)})
                    Next
                End If
                mSheet.Data.Insert(Row1 - 1, row)
            Next
        End Sub
    End Class

    Public Class Font
        Private ReadOnly mRange As Range

        Friend Sub New(r As Range)
            mRange = r
        End Sub

        Public Property Size As Object
            Get
                Return mRange.FormatOf("Font.Size")
            End Get
            Set(value As Object)
                mRange.FormatOf("Font.Size") = value
            End Set
        End Property

        Public Property ColorIndex As Object
            Get
                Return mRange.FormatOf("Font.ColorIndex")
            End Get
            Set(value As Object)
                mRange.FormatOf("Font.ColorIndex") = value
            End Set
        End Property
    End Class

    ' The window showing a workbook: its first sheet's cells under column letters and row numbers.
    Friend Class ExcelWindow
        Inherits Form

        Friend Sub New(b As Workbook)
            Text = "Excel - " & Path.GetFileName(b.FullName)
            Tag = b
            Size = New Size(900, 600)
            Dim g As New DataGridView With {.Name = "Sheet1", .Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}
            Controls.Add(g)
            Dim data As List(Of List(Of Cell)) = b.Worksheets(1).Data
            Dim n As Integer = 1
            For Each row As List(Of Cell) In data
                n = Math.Max(n, row.Count)
            Next
            For c As Integer = 1 To n
                Dim s As String = ""
                Dim k As Integer = c
                While k > 0
                    s = ChrW(AscW("A"c) + (k - 1) Mod 26) & s
                    k = (k - 1) \ 26
                End While
                g.Columns.Add(s, s)
            Next
            For Each row As List(Of Cell) In data
                Dim t(n - 1) As Object
                For c As Integer = 0 To row.Count - 1
                    t(c) = Cell.Text(row(c).Value)
                Next
                g.Rows(g.Rows.Add(t)).HeaderCell.Value = g.Rows.Count.ToString()
            Next
        End Sub
    End Class
End Namespace
