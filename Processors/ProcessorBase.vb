''' <summary>
''' The shared data helper of every processor: opens a SqliteConnection on the processor's
''' connection string and runs parameterized SQL. Parameters are given as name, value pairs; a
''' list value goes in as JSON text, for IN (SELECT value FROM json_each(@name)).
''' </summary>
Public MustInherit Class ProcessorBase

#Region "Fields"

    ''' <summary>
    ''' The database of every processor built with its parameterless constructor.
    ''' </summary>
    Public Const DefaultConnectionString As String = "Data Source=docupro.db"

    ''' <summary>
    ''' Hex AES-256 key of the values stored encrypted (passwords and other secrets).
    ''' </summary>
    Private Const _secretKey As String = "efe617820c69524bd4f9340d8f161d101429e17cdda048ca818d7be6d617e891"

    Private ReadOnly _connectionString As String

#End Region

#Region "Constructors"

    Protected Sub New(connectionString As String)
        _connectionString = connectionString
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Runs a script, such as db/schema.sql, on a database that it creates when missing.
    ''' </summary>
    Public Shared Sub RunScript(connectionString As String, script As String)
        Using connection As New SqliteConnection(connectionString), command = _CreateCommand(connection, script, {})
            connection.Open()
            command.ExecuteNonQuery()
        End Using
    End Sub

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Maps each row, given as column name to value with NULL as Nothing.
    ''' </summary>
    Protected Function Query(Of T)(sql As String, map As Func(Of Dictionary(Of String, Object), T), ParamArray parameters() As Object) As List(Of T)
        Dim rows As New List(Of T)
        Using connection = _Open(), command = _CreateCommand(connection, sql, parameters), reader = command.ExecuteReader()
            While reader.Read()
                Dim row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                For i = 0 To reader.FieldCount - 1
                    row(reader.GetName(i)) = If(reader.IsDBNull(i), Nothing, reader.GetValue(i))
                Next
                rows.Add(map(row))
            End While
        End Using
        Return rows
    End Function

    ''' <summary>
    ''' The first column of the first row; Nothing for no row or NULL.
    ''' </summary>
    Protected Function Scalar(sql As String, ParamArray parameters() As Object) As Object
        Using connection = _Open(), command = _CreateCommand(connection, sql, parameters)
            Dim value = command.ExecuteScalar()
            Return If(TypeOf value Is DBNull, Nothing, value)
        End Using
    End Function

    Protected Function Execute(sql As String, ParamArray parameters() As Object) As Integer
        Using connection = _Open(), command = _CreateCommand(connection, sql, parameters)
            Return command.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Runs the statement once for each set of parameters, all in one transaction.
    ''' </summary>
    Protected Sub ExecuteInTransaction(sql As String, parameterSets As IEnumerable(Of Object()))
        Using connection = _Open(), transaction = connection.BeginTransaction()
            For Each parameters In parameterSets
                Using command = _CreateCommand(connection, sql, parameters)
                    command.ExecuteNonQuery()
                End Using
            Next
            transaction.Commit()
        End Using
    End Sub

    Protected Function QueryComboBoxItems(sql As String, ParamArray parameters() As Object) As List(Of StandardComboBoxItem)
        Return Query(sql, Function(row) New StandardComboBoxItem With {.Value = row("value"), .Text = row("text")}, parameters)
    End Function

    ''' <summary>
    ''' Reads a stored secret: Base64 of a 16-byte IV followed by the AES-256-CBC ciphertext.
    ''' </summary>
    Protected Shared Function Decrypt(encryptedString As String) As String
        Dim data = Convert.FromBase64String(encryptedString)
        Using aes = System.Security.Cryptography.Aes.Create()
            aes.Key = Convert.FromHexString(_secretKey)
            Return Text.Encoding.UTF8.GetString(aes.DecryptCbc(data.Skip(16).ToArray(), data.Take(16).ToArray()))
        End Using
    End Function

#End Region

#Region "Private Methods"

    Private Function _Open() As SqliteConnection
        Dim connection As New SqliteConnection(_connectionString)
        connection.Open()
        Return connection
    End Function

    Private Shared Function _CreateCommand(connection As SqliteConnection, sql As String, parameters() As Object) As SqliteCommand
        Dim command = connection.CreateCommand()
        command.CommandText = sql
        For i = 0 To parameters.Length - 1 Step 2
            Dim value = parameters(i + 1)
            If TypeOf value Is IEnumerable AndAlso TypeOf value IsNot String Then value = Text.Json.JsonSerializer.Serialize(value)
            command.Parameters.AddWithValue(parameters(i), If(value, DBNull.Value))
        Next
        Return command
    End Function

#End Region

End Class
