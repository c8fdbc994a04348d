''' <summary>
''' Checks e-mail addresses; it reads no table.
''' </summary>
Public Class EmailProcessor
    Inherits ProcessorBase

#Region "Constructors"

    Sub New()
        MyBase.New(DefaultConnectionString)
    End Sub

    Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' True for a plain address such as name@example.com; Nothing, empty text, a display name
    ''' or a malformed address give False.
    ''' </summary>
    Public Function IsEmailAddressValid(emailAddress As String) As Boolean
        Dim address As Net.Mail.MailAddress = Nothing
        Return Net.Mail.MailAddress.TryCreate(emailAddress, address) AndAlso address.Address = emailAddress
    End Function

    Public Function AreAnyEmailAddressesInvalid(emailAddresses As List(Of String)) As Boolean
        Return emailAddresses.Any(Function(emailAddress) Not IsEmailAddressValid(emailAddress))
    End Function

#End Region

End Class
