Imports Npgsql

Namespace Passwordstate

    ''' <summary>
    ''' Runs SQL against the site's PostgreSQL database, named by the connection string
    ''' "PasswordLists" in web.config. Values are passed as the parameters @p0, @p1, ...
    ''' </summary>
    Public Module Database

        Function Query(sql As String, ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            Using connection As New NpgsqlConnection(Configuration.ConfigurationManager.ConnectionStrings("PasswordLists").ConnectionString),
                  command As New NpgsqlCommand(sql, connection)
                For i = 0 To values.Length - 1
                    command.Parameters.AddWithValue("p" & i, values(i))
                Next
                connection.Open()
                Using reader = command.ExecuteReader()
                    dt.Load(reader)
                End Using
            End Using
            Return dt
        End Function

    End Module

End Namespace
