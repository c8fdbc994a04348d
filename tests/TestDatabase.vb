''' <summary>
''' A fresh database for each test, made from db/schema.sql with the rows that the test inserts.
''' </summary>
Public Module TestDatabase

    Public Function Create(Optional rows As String = "") As String
        Dim connectionString = "Data Source=" & IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")
        Processors.ProcessorBase.RunScript(connectionString, IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "schema.sql")) & rows)
        Return connectionString
    End Function

    ''' <summary>
    ''' Reads what a service stored but gives no call to read back.
    ''' </summary>
    Public Function Scalar(connectionString As String, sql As String) As String
        Using connection As New Microsoft.Data.Sqlite.SqliteConnection(connectionString), command = connection.CreateCommand()
            connection.Open()
            command.CommandText = sql
            Return command.ExecuteScalar()
        End Using
    End Function

End Module
