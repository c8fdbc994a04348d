''' <summary>
''' Logins against the users table, whose passwords are stored encrypted, and permissions as the
''' security keys that a user holds.
''' </summary>
Public Class SecurityProcessor
    Inherits ProcessorBase

#Region "Constructors"

    ''' <summary>
    ''' Uses DefaultConnectionString.
    ''' </summary>
    Sub New()
        MyBase.New(DefaultConnectionString)
    End Sub

    ''' <summary>
    ''' Uses the given connection string.
    ''' </summary>
    Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The stored password is decrypted with ProcessorBase's Decrypt and compared to the plain text
    ''' that was given.
    ''' </summary>
    Public Function IsValidUser(username As String, password As String) As Boolean
        Dim storedPassword As String = Scalar("SELECT password FROM users WHERE user_name = @username", "@username", username)
        ' An unknown user name gives Nothing, so the result is False and Decrypt is never called.
        Return storedPassword IsNot Nothing AndAlso Decrypt(storedPassword) = password
    End Function

    Public Function IsUserAuthorized(username As String, securityKey As String) As Boolean
        ' Resolves the user name through the join and returns True when at least one matching key
        ' row exists.
        Return Scalar("SELECT COUNT(*) FROM user_security_keys k JOIN users u ON u.user_id = k.user_id " &
                      "WHERE u.user_name = @username AND k.security_key = @securityKey",
                      "@username", username, "@securityKey", securityKey) > 0
    End Function

    Public Function IsUserAuthorized(userId As Integer, securityKey As String) As Boolean
        ' Same check by user_id, with no join to users.
        Return Scalar("SELECT COUNT(*) FROM user_security_keys WHERE user_id = @userId AND security_key = @securityKey",
                      "@userId", userId, "@securityKey", securityKey) > 0
    End Function

#End Region

End Class
