' Answers two security questions, whether a user holds a given security key and whether a username
' and password are valid. It checks that each string argument is non-empty and then forwards to a
' security processor created on first use. That processor gets the connection string passed at
' construction, or is built with its own parameterless constructor when the string is Nothing,
' empty or whitespace.
Imports DocuProCommon.Core
Imports DocuProCommon.Criteria
Imports Processors

Public Class SecurityService

#Region "Fields"

    Private _securityProcessor As Lazy(Of SecurityProcessor)

    Private ReadOnly _connectionString As String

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

    ''' <summary>
    ''' Both arguments are checked before the lazily created processor is first reached.
    ''' </summary>
    Public Function IsUserAuthorized(username As String, securityKey As String) As Boolean
        Argument.IsNotNullOrEmpty(username, "username")
        Argument.IsNotNullOrEmpty(securityKey, "securityKey")

        Return _securityProcessor.Value.IsUserAuthorized(username, securityKey)
    End Function
    Public Function IsValidUser(username As String, password As String) As Boolean
        Argument.IsNotNullOrEmpty(username, "username")
        Argument.IsNotNullOrEmpty(password, "password")

        Return _securityProcessor.Value.IsValidUser(username, password)
    End Function

#Region "Private Methods"

    Private Sub _InitializeProcessors()

        ' The processor is not built here, only on the first read of Value.
        _securityProcessor = New Lazy(Of SecurityProcessor)(Function() _LoadSecurityProcessor())

    End Sub

    Private Function _LoadSecurityProcessor() As SecurityProcessor

        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return New SecurityProcessor()
        Else
            Return New SecurityProcessor(_connectionString)
        End If

    End Function

#End Region

End Class
