' Stand-in for Microsoft's Data Application Block SqlHelper: runs stored procedures on MariaDB.
Imports MySqlConnector

Namespace Microsoft.ApplicationBlocks.Data
    Public NotInheritable Class SqlHelper
        Private Shared Function Command(cn As MySqlConnection, spName As String, values() As Object) As MySqlCommand
            Dim cmd As New MySqlCommand("", cn)
            Dim names(values.Length - 1) As String
            For i As Integer = 0 To values.Length - 1
                names(i) = "@p" & i
                Dim v As Object = values(i)
                If v Is Nothing Then v = DBNull.Value
                If TypeOf v Is Boolean Then v = If(CBool(v), 1, 0)
                cmd.Parameters.AddWithValue(names(i), v)
            Next
            ' Values bind by position to @p0, @p1 and so on, with no count check; the real
            ' SqlHelper reads the procedure's parameters from SQL Server and throws
            ' ArgumentException when the value count differs.
            cmd.CommandText = "CALL " & spName & "(" & String.Join(", ", names) & ")"
            Return cmd
        End Function

        Public Shared Function ExecuteReader(connectionString As String, spName As String, ParamArray parameterValues() As Object) As IDataReader
            Dim cn As New MySqlConnection(connectionString)
            cn.Open()
            Try
                Return Command(cn, spName, parameterValues).ExecuteReader(CommandBehavior.CloseConnection)
            Catch
                cn.Dispose()
                Throw
            End Try
        End Function

        Public Shared Function ExecuteScalar(connectionString As String, spName As String, ParamArray parameterValues() As Object) As Object
            Using cn As New MySqlConnection(connectionString)
                cn.Open()
                Return Command(cn, spName, parameterValues).ExecuteScalar()
            End Using
        End Function

        Public Shared Function ExecuteNonQuery(connectionString As String, spName As String, ParamArray parameterValues() As Object) As Integer
            Using cn As New MySqlConnection(connectionString)
                cn.Open()
                Return Command(cn, spName, parameterValues).ExecuteNonQuery()
            End Using
        End Function
    End Class
End Namespace
