Namespace Cylaza.Mediware.CAS.Domain
    ' Runs the BLL classes' SQL on the database of Web.config's connection string Pharmacy, its values passed as @p0, @p1, ...
    Friend Module DataAccess
        ''' <summary>
        ''' Fill opens and closes the connection itself, so no Open is needed here; a query with no
        ''' rows gives an empty table.
        ''' </summary>
        Friend Function GetTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim table As New DataTable
            Using connection As New Npgsql.NpgsqlConnection(ConnectionString())
                Dim adapter As New Npgsql.NpgsqlDataAdapter(NewCommand(connection, sql, values))
                adapter.Fill(table)
            End Using
            Return table
        End Function

        ''' <summary>
        ''' Unlike Fill, ExecuteNonQuery needs an open connection; the affected-row count is
        ''' dropped, so a WHERE that matches nothing passes silently.
        ''' </summary>
        Friend Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
            Using connection As New Npgsql.NpgsqlConnection(ConnectionString())
                connection.Open()
                NewCommand(connection, sql, values).ExecuteNonQuery()
            End Using
        End Sub

        Private Function NewCommand(ByVal connection As Npgsql.NpgsqlConnection, ByVal sql As String, ByVal values() As Object) As Npgsql.NpgsqlCommand
            Dim command As New Npgsql.NpgsqlCommand(sql, connection)
            For i As Integer = 0 To values.Length - 1
                ' Each value binds as @p plus its index, e.g. the second value as @p1; Nothing
                ' goes as SQL NULL, and an array such as String() binds as a PostgreSQL array.
                command.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            Return command
        End Function

        Private Function ConnectionString() As String
            Return System.Configuration.ConfigurationManager.ConnectionStrings("Pharmacy").ConnectionString
        End Function
    End Module
End Namespace
