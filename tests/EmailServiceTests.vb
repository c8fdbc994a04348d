''' <summary>
''' Checks EmailService's address validation and the options read for the search results email form.
''' The options test stores rows for user 4 and for user 0, the global rows. It shows that some
''' settings come from the user's row and others only from the global row. Each test builds a fresh
''' database with TestDatabase.Create.
''' </summary>
Public Class EmailServiceTests

    <Fact>
    Public Sub EmailAddressesAreChecked()
        Dim service As New EmailService(TestDatabase.Create())
        Assert.True(service.IsEmailAddressValid("clerk@county.example.gov"))
        Assert.False(service.IsEmailAddressValid("clerk.county.example.gov"))
        Assert.False(service.IsEmailAddressValid("clerk@"))
        Assert.False(service.IsEmailAddressValid(""))
        ' One bad address in the list is enough to make the result True.
        Assert.False(service.AreAnyEmailAddressesInvalid(New List(Of String) From {"a@b.org", "c@d.org"}))
        Assert.True(service.AreAnyEmailAddressesInvalid(New List(Of String) From {"a@b.org", "c d.org"}))
    End Sub

    <Fact>
    Public Sub FormSettingsReadUserOptionsWithTheUserAndOthersGlobally()
        Dim service As New EmailService(TestDatabase.Create(
            "INSERT INTO options VALUES ('email_port', 4, '587x'), ('email_port', 0, '25'), ('email_server', 4, 'smtp.example.org'), " &
            "('email_ssl', 4, 'yes'), ('email_default_subject', 0, 'Your documents'), ('email_default_subject', 4, 'Mine'), " &
            "('use_email_disclaimer', 0, '1'), ('use_email_disclaimer', 4, '0');"))

        Dim info As DocuProCommon.Email.InitializationInfo.EmailSearchResultImagesInitializationInfo = service.GetEmailSearchResultsFormInitializationInfo(4)

        ' The expected 587, from user 4's stored '587x' rather than the global 25, shows that the
        ' port comes from the user's row with the trailing character dropped.
        Assert.Equal(587, info.EmailPort)
        Assert.Equal("smtp.example.org", info.EmailServer)
        Assert.True(info.EmailUsingSSL)
        ' The subject and disclaimer come from the global rows even though user 4 has its own rows
        ' for both.
        Assert.Equal("Your documents", info.DefaultEmailSubject)
        Assert.True(info.EmailsIncludeDisclaimer)
        ' No confirmation option is stored, so the result is False.
        Assert.False(info.SendEmailConfirmations)
    End Sub

End Class
