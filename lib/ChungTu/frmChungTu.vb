' Shared read-only window of the document forms in lib/ChungTu (S01_Kho, S03_MuaHang, S04_BanHang,
' S05T_ThuChiTien): the header of one document as "field: value" rows above a grid of its lines.
' Documents are read through the procedures of db/zz_chungtu.sql, which take the document's ID1.
Namespace ChungTu
    Public Class frmChungTu
        Inherits Form
        Public ReadOnly gHeader As New DataGridView, gLines As New DataGridView
        Public dtHeader As DataTable, dtLines As DataTable

        ' Loads header (and lines, if strProcLines is given) of document ID1 and shows them.
        Protected Sub aaMoChungTu(ByVal strTitle As String, ByVal o As sys_ConData.sys_ConData, ByVal strProcHeader As String, ByVal strProcLines As String, ByVal ID1 As String)
            Try
                aaHienThi(strTitle & " " & ID1, aaLayDuLieu(o, strProcHeader, ID1), If(strProcLines Is Nothing, Nothing, aaLayDuLieu(o, strProcLines, ID1)))
            Catch ex As Exception
                MessageBox.Show("Lỗi:" & ex.Message, "Thong Bao", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub

        Private Shared Function aaLayDuLieu(ByVal o As sys_ConData.sys_ConData, ByVal strProc As String, ByVal ID1 As String) As DataTable
            o.Add_NewCommand(strProc, sys_ConData.sys_ConData.cmdType.StoredProcedure)
            o.Add_MyParametersCommand("@ID1", SqlDbType.NVarChar, ID1)
            Return o.ExecCommand_ReturnTable(o.Get_NewCommand())
        End Function

        ' Header: first row of dtH, one grid row per column. Lines: dtL in a grid (Nothing = no lines).
        Protected Sub aaHienThi(ByVal strTitle As String, ByVal dtH As DataTable, ByVal dtL As DataTable)
            dtHeader = dtH : dtLines = dtL
            Name = Me.GetType().Name ' CheckFormIsLoad tells windows apart by Name
            Text = strTitle
            Width = 900 : Height = 600
            For Each g As DataGridView In New DataGridView() {gHeader, gLines}
                g.ReadOnly = True : g.AllowUserToAddRows = False : g.AllowUserToDeleteRows = False
                g.Dock = DockStyle.Fill
            Next
            gHeader.Columns.Add("TenCot", "") : gHeader.Columns.Add("GiaTri", "")
            If dtH IsNot Nothing AndAlso dtH.Rows.Count > 0 Then
                For Each c As DataColumn In dtH.Columns
                    Dim v As Object = dtH.Rows(0)(c)
                    gHeader.Rows.Add(c.ColumnName, If(TypeOf v Is Date, CDate(v).ToString("dd/MM/yyyy"), Convert.ToString(v)))
                Next
            End If
            If dtL IsNot Nothing Then
                gHeader.Dock = DockStyle.Top : gHeader.Height = 200
                For Each c As DataColumn In dtL.Columns
                    gLines.Columns.Add(c.ColumnName, c.ColumnName)
                Next
                For Each r As DataRow In dtL.Rows
                    gLines.Rows.Add(r.ItemArray)
                Next
                Controls.Add(gLines)
            End If
            Controls.Add(gHeader)
        End Sub
    End Class
End Namespace
