' Sets up a user processor that is created on first access to the Lazy value. It uses the
' connection string given at construction or, when that is blank, the processor's parameterless
' constructor.
Imports Processors

Public Class UserService

#Region "Fields"

    Private _userProcessor As Lazy(Of UserProcessor)
    Private ReadOnly _connectionString As String = String.Empty

#End Region

#Region "Constructors"

    Sub New()
        _InitializeProcessors()
    End Sub

    Sub New(connectionString As String)
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub

#End Region

#Region "Private Methods"

    Private Sub _InitializeProcessors()

        _userProcessor = New Lazy(Of UserProcessor)(Function() _LoadUserProcessor())

    End Sub

    ''' <summary>
    ''' Whitespace counts as blank, so "  " also selects the parameterless constructor.
    ''' </summary>
    Private Function _LoadUserProcessor() As UserProcessor
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return New UserProcessor()
        Else
            Return New UserProcessor(_connectionString)
        End If

    End Function


#End Region


End Class
