Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel

Namespace sys_ExportExcel
    ''' <summary>
    ''' Fills an Excel template for a report: the template is copied to a work file and opened in
    ''' Excel, values and whole data rows are written into its cells, rows are added below the
    ''' template's two data rows, then the workbook is saved and left open in Excel for the user.
    ''' Rows and columns are counted from 0 here; row 0 is the sheet's row StartRow (CreateTemplate).
    ''' Paths may be written with '\' (as on Windows); it is turned into this system's separator.
    ''' </summary>
    Public Class sys_ExportExcel
        ''' <summary>Horizontal alignment of written cells. General and E, H, xlTextMaKH,
        ''' xlTextTenCty keep the template cell's alignment.</summary>
        Public Enum isTextAlign
            TextAlign_General = 0
            TextAlign_Left = 1
            TextAlign_Center = 2
            TextAlign_Right = 3
            TextAlignJustify = 4
            E = 5
            H = 6
            xlTextMaKH = 7
            xlTextTenCty = 8
        End Enum

        Private aaFormatNum As String
        Private aaFormatDate As String
        Private aaCanCot As Boolean
        Private aaDongDau As Integer = 1

        ''' <param name="FormatNum">Excel number format for numeric values.</param>
        ''' <param name="FormatDate">Excel number format for dates.</param>
        ''' <param name="bTuDongCanCot">True: column widths are fitted to their contents before saving.</param>
        Public Sub New(ByVal FormatNum As String, ByVal FormatDate As String, Optional ByVal bTuDongCanCot As Boolean = False)
            aaFormatNum = FormatNum
            aaFormatDate = FormatDate
            aaCanCot = bTuDongCanCot
        End Sub

        ' A path under the program's folder is taken under the application's base folder: the same folder
        ' when the program runs, the test output (where the templates are copied) when a test host runs it.
        Private Shared Function aaDuongDan(ByVal s As String) As String
            Dim strGoc As String = System.Windows.Forms.Application.StartupPath
            If s.StartsWith(strGoc) Then s = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c) & s.Substring(strGoc.Length)
            Return s.Replace("\"c, Path.DirectorySeparatorChar)
        End Function

        ''' <summary>Copies the template to strFile (its folder is created when missing) and opens
        ''' the copy in oExcel. StartRow is the sheet row (from 1) that row 0 stands for.</summary>
        Public Sub CreateTemplate(ByVal strFile As String, ByVal strTemplate As String, ByRef oExcel As Excel.Application, ByRef wBook As Excel.Workbook, ByRef wSheets As Excel.Sheets, Optional ByVal StartRow As Integer = 1)
            Try
                strFile = aaDuongDan(strFile)
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(strFile)))
                File.Copy(aaDuongDan(strTemplate), strFile, True)
                wBook = oExcel.Workbooks.Open(strFile)
                wSheets = wBook.Worksheets
                aaDongDau = StartRow
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Writes value at (row, col): a DataRow is written whole, its columns side by side from
        ''' col on. Numbers get the FormatNum format and dates FormatDate. toRow/toCol (-1 = none)
        ''' merge the cell up to that row/column. iFont sets the font size, isNhayDoiMau writes in
        ''' a highlight colour, SetRowHeight sets the row height from the font, autoROWHEIGHT wraps
        ''' the text and fits the row height, newFormat first clears the template's formats.
        ''' iSheet is the worksheet number (from 1).
        ''' </summary>
        Public Sub XuatDuLieu(ByVal oExcel As Excel.Application, ByVal wBook As Excel.Workbook, ByVal wSheets As Excel.Sheets, ByVal value As Object, ByVal row As Integer, Optional ByVal col As Integer = 0, Optional ByVal toRow As Integer = -1, Optional ByVal toCol As Integer = -1, Optional ByVal isNhayDoiMau As Boolean = False, Optional ByVal SetRowHeight As Boolean = False, Optional ByVal iFont As Integer = 10, Optional ByVal isTextAlign As isTextAlign = sys_ExportExcel.isTextAlign.TextAlign_General, Optional ByVal autoROWHEIGHT As Boolean = False, Optional ByVal newFormat As Boolean = False, Optional ByVal iSheet As Integer = 1)
            Try
                Dim ws As Excel.Worksheet = wSheets(iSheet)
                Dim r As Integer = row + aaDongDau
                Dim c As Integer = col + 1
                Dim giaTri() As Object
                If TypeOf value Is DataRow Then
                    giaTri = CType(value, DataRow).ItemArray
                Else
                    giaTri = New Object() {value}
                End If
                Dim rg As Excel.Range = ws.Range(ws.Cells(r, c), ws.Cells(r, c + Math.Max(giaTri.Length, 1) - 1))
                Dim gop As Boolean = False
                If toRow >= 0 OrElse toCol >= 0 Then
                    If toRow < 0 Then toRow = row
                    If toCol < 0 Then toCol = col
                    gop = (toRow <> row OrElse toCol <> col)
                    If gop Then rg = ws.Range(ws.Cells(r, c), ws.Cells(toRow + aaDongDau, toCol + 1))
                End If
                If newFormat Then rg.ClearFormats()
                For i As Integer = 0 To giaTri.Length - 1
                    Dim o As Excel.Range = ws.Cells(r, c + i)
                    Dim v As Object = giaTri(i)
                    If TypeOf v Is DBNull Then v = Nothing
                    If TypeOf v Is Date Then
                        o.NumberFormat = aaFormatDate
                    ElseIf v IsNot Nothing AndAlso Not TypeOf v Is String AndAlso Not TypeOf v Is Boolean AndAlso IsNumeric(v) Then
                        o.NumberFormat = aaFormatNum
                    End If
                    o.Value = v
                Next
                If gop Then rg.Merge()
                rg.Font.Size = iFont
                If isNhayDoiMau Then rg.Font.ColorIndex = 3
                Select Case CInt(isTextAlign)
                    Case 1, -4131 : rg.HorizontalAlignment = -4131
                    Case 2, -4108 : rg.HorizontalAlignment = -4108
                    Case 3, -4152 : rg.HorizontalAlignment = -4152
                    Case 4, -4130 : rg.HorizontalAlignment = -4130
                End Select
                If SetRowHeight Then rg.RowHeight = iFont * 2
                If autoROWHEIGHT Then
                    rg.WrapText = True
                    ws.Rows(r).AutoFit()
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>Inserts iRowCopy empty rows at RowIndex (counted from 0, row 0 being the sheet's
        ''' row iRowStart), i.e. above the row that was there; they take the formats of the row
        ''' above. Called with the template's second data row, so n rows fit 2 + (n - 2).</summary>
        Public Sub InsertRow(ByVal oExcel As Excel.Application, ByVal wBook As Excel.Workbook, ByVal wSheets As Excel.Sheets, ByVal RowIndex As Integer, ByVal iRowCopy As Integer, Optional ByVal iRowStart As Integer = 1)
            Try
                If iRowCopy <= 0 Then Exit Sub
                Dim ws As Excel.Worksheet = wSheets(1)
                ws.Rows((RowIndex + iRowStart) & ":" & (RowIndex + iRowStart + iRowCopy - 1)).Insert()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>Saves the workbook, shows Excel to the user and lets go of the objects (set to
        ''' Nothing). Any of them may already be Nothing.</summary>
        Public Sub CreateTemplate_Destroy(ByRef oExcel As Excel.Application, ByRef wBook As Excel.Workbook, ByRef wSheets As Excel.Sheets)
            Try
                If aaCanCot AndAlso wSheets IsNot Nothing Then
                    For i As Integer = 1 To wSheets.Count
                        wSheets(i).Columns().AutoFit()
                    Next
                End If
                If wBook IsNot Nothing Then wBook.Save()
                If oExcel IsNot Nothing Then oExcel.Visible = True
            Finally
                wSheets = Nothing
                wBook = Nothing
                oExcel = Nothing
            End Try
        End Sub

        ''' <summary>Deletes every file in the folder strPath.</summary>
        Public Sub DeleteAllFileExcel(ByVal strPath As String)
            Try
                For Each f As String In Directory.GetFiles(aaDuongDan(strPath))
                    File.Delete(f)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class
End Namespace

''' <summary>VB6 alignment constants, still passed as XuatDuLieu's alignment (vbLeftJustify = the
''' template's own alignment, vbCenter = centred).</summary>
Public Module HangSoVB6
    Public Const vbLeftJustify As Integer = 0
    Public Const vbCenter As Integer = 2
End Module
