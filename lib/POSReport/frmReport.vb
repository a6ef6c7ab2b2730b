' POSReport.frmReport: plainest working stand-in for the product's report viewer. The report renderer
' behind the real viewer (report layouts per report name) is not rebuilt: this window shows the report's
' name as its title, the company lines of dtCompany, the criteria of dtFind and the rows of dtInfo in a
' read-only grid, with dates and numbers in ThamSo's FormatDate and FormatNumReport (defaults if absent).
Imports System.Globalization

Namespace POSReport
    Public Class frmReport
        Inherits Form
        Public ReadOnly lblTieuDe As New Label, g As New DataGridView
        Private strFormatDate As String = "dd/MM/yyyy", strFormatNum As String = "#,##0.##"

        Public Sub New(ByVal ds As DataSet, ByVal strReportName As String, ByVal o As sys_ConData.sys_ConData, ByVal lg As String)
            Try
                Text = strReportName
                Width = 1000 : Height = 650
                If ds.Tables.Contains("ThamSo") AndAlso ds.Tables("ThamSo").Rows.Count > 0 Then
                    Dim r As DataRow = ds.Tables("ThamSo").Rows(0)
                    If Convert.ToString(r("FormatDate")) <> "" Then strFormatDate = r("FormatDate")
                    If Convert.ToString(r("FormatNumReport")) <> "" Then strFormatNum = r("FormatNumReport")
                End If
                Dim s As New System.Text.StringBuilder
                If ds.Tables.Contains("dtCompany") AndAlso ds.Tables("dtCompany").Rows.Count > 0 Then
                    For Each c As String In New String() {"CompanyName", "CompanyAddress", "Tel"}
                        If ds.Tables("dtCompany").Columns.Contains(c) Then s.AppendLine(aaDinhDang(ds.Tables("dtCompany").Rows(0)(c)))
                    Next
                End If
                s.AppendLine().AppendLine(strReportName)
                If ds.Tables.Contains("dtFind") AndAlso ds.Tables("dtFind").Rows.Count > 0 Then
                    For Each c As DataColumn In ds.Tables("dtFind").Columns
                        s.AppendLine(c.ColumnName & ": " & aaDinhDang(ds.Tables("dtFind").Rows(0)(c)))
                    Next
                End If
                lblTieuDe.Text = s.ToString
                lblTieuDe.AutoSize = True
                lblTieuDe.Dock = DockStyle.Top
                g.ReadOnly = True : g.AllowUserToAddRows = False : g.AllowUserToDeleteRows = False
                g.Dock = DockStyle.Fill
                If ds.Tables.Contains("dtInfo") Then
                    Dim dt As DataTable = ds.Tables("dtInfo")
                    For Each c As DataColumn In dt.Columns
                        g.Columns.Add(c.ColumnName, c.ColumnName)
                        If aaLaSo(c.DataType) Then g.Columns(c.ColumnName).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    Next
                    For Each r As DataRow In dt.Rows
                        g.Rows.Add(Array.ConvertAll(r.ItemArray, Function(v) CObj(aaDinhDang(v))))
                    Next
                End If
                Controls.Add(g) : Controls.Add(lblTieuDe)
            Catch ex As Exception
                MessageBox.Show("Lỗi:" & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub

        ' A value as the report prints it: dates in FormatDate, numbers in FormatNumReport, the rest as text.
        Public Function aaDinhDang(ByVal v As Object) As String
            If TypeOf v Is Date Then Return CDate(v).ToString(strFormatDate, CultureInfo.InvariantCulture)
            If v IsNot Nothing AndAlso aaLaSo(v.GetType) Then Return CType(v, IFormattable).ToString(strFormatNum, CultureInfo.InvariantCulture)
            Return Convert.ToString(v)
        End Function

        Private Shared Function aaLaSo(ByVal t As Type) As Boolean
            Return Array.IndexOf(New Type() {GetType(Decimal), GetType(Double), GetType(Single), GetType(Integer), GetType(Long), GetType(Short), GetType(Byte), GetType(SByte), GetType(UInteger), GetType(ULong), GetType(UShort)}, t) >= 0
        End Function
    End Class
End Namespace
