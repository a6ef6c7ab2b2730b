Imports MySqlConnector
Imports System.Text.RegularExpressions

Namespace sys_ConData
    ''' <summary>
    ''' Truy cập dữ liệu: MariaDB (database dbo) thay cho SQL Server của sản phẩm.
    ''' Chuỗi kết nối lấy từ biến môi trường S10_CONNECTION.
    ''' </summary>
    Public Class sys_ConData
        Public Enum cmdType
            StoredProcedure = 4
        End Enum

        Private strConnect As String
        Private strTenThuTuc As String = ""
        Private cmdMoi As MySqlCommand

        Public Sub New()
            Dim str As String = Environment.GetEnvironmentVariable("S10_CONNECTION")
            If String.IsNullOrEmpty(str) Then str = "Server=127.0.0.1;Port=3310;Database=dbo;User ID=s10;Password=s10;CharSet=utf8mb4"
            Dim csb As New MySqlConnectionStringBuilder(str)
            ' Ngày 0000-00-00 của MariaDB trả về Date.MinValue thay vì báo lỗi.
            csb.ConvertZeroDateTime = True
            strConnect = csb.ConnectionString
        End Sub

        ''' <summary>Bắt đầu một lệnh mới; tên luôn là thủ tục (cmdType chỉ có một nghĩa).</summary>
        Public Sub Add_NewCommand(ByVal CommandName As String, Optional ByVal cmdType As cmdType = cmdType.StoredProcedure)
            strTenThuTuc = CommandName.Trim()
            cmdMoi = New MySqlCommand()
        End Sub

        Public Sub Add_MyParametersCommand(ByVal strName As String, ByVal type As SqlDbType, ByVal value As Object)
            Try
                Dim v As Object = value
                If v Is Nothing OrElse IsDBNull(v) Then
                    v = DBNull.Value
                Else
                    Select Case type
                        Case SqlDbType.NVarChar, SqlDbType.VarChar, SqlDbType.NChar, SqlDbType.Char, SqlDbType.NText, SqlDbType.Text
                            v = Convert.ToString(v)
                        Case SqlDbType.Int
                            v = Convert.ToInt32(v)
                        Case SqlDbType.Decimal, SqlDbType.Money
                            v = Convert.ToDecimal(v)
                        Case SqlDbType.DateTime, SqlDbType.Date
                            v = Convert.ToDateTime(v)
                    End Select
                End If
                cmdMoi.Parameters.AddWithValue(strName, v)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>CALL ten(@p1, @p2, ...): tham số theo thứ tự đã thêm.</summary>
        Public Function Get_NewCommand() As MySqlCommand
            Dim ds As New List(Of String)
            For Each p As MySqlParameter In cmdMoi.Parameters
                ds.Add(If(p.ParameterName.StartsWith("@"), p.ParameterName, "@" & p.ParameterName))
            Next
            cmdMoi.CommandText = "CALL " & strTenThuTuc & "(" & String.Join(", ", ds.ToArray()) & ")"
            Return cmdMoi
        End Function

        Public Function ExecCommand_ReturnTable(ByVal cmd As MySqlCommand) As DataTable
            Try
                Using cn As New MySqlConnection(strConnect)
                    cn.Open()
                    cmd.Connection = cn
                    Dim dt As New DataTable
                    Using da As New MySqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                    cmd.Connection = Nothing
                    Return dt
                End Using
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function ExecQuery_ReturnTable(ByVal strSql As String) As DataTable
            Try
                Return ExecCommand_ReturnTable(New MySqlCommand(ChuyenSQL(strSql)))
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>Ô đầu tiên của dòng đầu; Nothing khi không có dòng.</summary>
        Public Function ExecQuery_Scalar(ByVal strSql As String) As Object
            Try
                Using cn As New MySqlConnection(strConnect)
                    cn.Open()
                    Using cmd As New MySqlCommand(ChuyenSQL(strSql), cn)
                        Return cmd.ExecuteScalar()
                    End Using
                End Using
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>Hai dạng T-SQL của các form: "exec ten a,b" -> CALL ten(a,b); "select top N ..." -> "select ... LIMIT N".</summary>
        Private Function ChuyenSQL(ByVal strSql As String) As String
            Dim s As String = Regex.Replace(strSql, "^\s*exec\s+([\w.]+)\s*(.*?)\s*$", "CALL $1($2)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Return Regex.Replace(s, "^\s*(select)\s+top\s+(\d+)\s+(.*?)\s*$", "$1 $3 LIMIT $2", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        End Function
    End Class
End Namespace
