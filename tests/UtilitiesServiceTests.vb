''' <summary>
''' Checks UtilitiesService option storage, event logging, string decryption and start-page
''' settings, each test on its own new database. Options are keyed by name and an optional user id.
''' The start-page tests show how missing, blank or out-of-range option values fall back to
''' defaults.
''' </summary>
Public Class UtilitiesServiceTests

    <Fact>
    Public Sub OptionsKeepGlobalAndUserValuesApartAndReplaceOnSet()
        Dim service As New UtilitiesService(TestDatabase.Create())
        service.SetOption(New OptionCriteria With {.OptionKey = "email_ssl", .OptionValue = "false"})
        ' The same key for user 7 is an entry separate from the global one set just above.
        service.SetOption(New OptionCriteria With {.OptionKey = "email_ssl", .OptionValue = "true", .UserId = 7})
        service.SetOption(New OptionCriteria With {.OptionKey = "county_name", .OptionValue = "Adams"})
        ' Setting a key again replaces its value, so reading it gives the later value.
        service.SetOption(New OptionCriteria With {.OptionKey = "county_name", .OptionValue = "Benton"})

        Assert.Equal("Benton", service.GetOption(New OptionCriteria With {.OptionKey = "county_name"}))
        Assert.False(service.GetBooleanOption(New OptionCriteria With {.OptionKey = "email_ssl"}))
        Assert.True(service.GetBooleanOption(New OptionCriteria With {.OptionKey = "email_ssl", .UserId = 7}))
        Assert.True(service.DoesOptionExist(New OptionCriteria With {.OptionKey = "county_name"}))
        ' A user lookup does not fall back to the global entry, and county_name exists only
        ' globally.
        Assert.False(service.DoesOptionExist(New OptionCriteria With {.OptionKey = "county_name", .UserId = 7}))
        ' User 8 has no entry, so the result is Nothing rather than the global "false".
        Assert.Null(service.GetOption(New OptionCriteria With {.OptionKey = "email_ssl", .UserId = 8}))
    End Sub

    <Fact>
    Public Sub SetOptionRefusesBlankValue()
        Dim service As New UtilitiesService(TestDatabase.Create())
        ' xUnit's Assert.Throws demands the exact type, so a missing value must raise
        ' ArgumentNullException and an empty one plain ArgumentException.
        Assert.Throws(Of ArgumentNullException)(Sub() service.SetOption(New OptionCriteria With {.OptionKey = "county_name"}))
        Assert.Throws(Of ArgumentException)(Sub() service.SetOption(New OptionCriteria With {.OptionKey = "county_name", .OptionValue = ""}))
    End Sub

    <Fact>
    Public Sub AddEventLogStoresTheEntry()
        Dim connectionString = TestDatabase.Create()
        Call New UtilitiesService(connectionString).AddEventLog(New EventLogArgs With {.UserId = 3, .EventType = "Login", .Description = "Signed in"})
        ' Read with TestDatabase.Scalar because the service has no call to read the log back; the
        ' three columns are joined with '|'.
        Assert.Equal("3|Login|Signed in", TestDatabase.Scalar(connectionString, "SELECT user_id || '|' || event_type || '|' || description FROM event_log"))
    End Sub

    <Fact>
    Public Sub DecryptStringReadsAValueEncryptedAsTheReadmeShows()
        Dim service As New UtilitiesService(TestDatabase.Create())
        Assert.Equal("Secret text", service.DecryptString("on8y4112TCcZYamRANNw1SP32PDLheAoYJeeEWejd5f="))
    End Sub

    <Fact>
    Public Sub StartPageSettingsComeFromOptionsAndTheUsersPermissions()
        ' User 6 holds view_nonvalidated, so user 5 lacking it shows that permissions are read per
        ' user.
        Dim service As New UtilitiesService(TestDatabase.Create(
            "INSERT INTO user_security_keys VALUES (5, 'view_res'), (6, 'view_nonvalidated');" &
            "INSERT INTO options (option_key, option_value) VALUES ('assessor_tab_label', 'Parcel'), ('max_locate_docs', '75'), " &
            "('legal_custom1_label', 'Lot'), ('legal_custom2_label', '  '), ('show_custom1', 'true'), ('show_custom2', 'false');"))

        Dim info = service.GetStartPageInitializationInfo(5)

        Assert.True(info.CanViewRestrictedDocuments)
        Assert.False(info.CanViewNonValidatedDocuments)
        Assert.Equal("Parcel", info.AssessorLabel)
        Assert.Equal(75, info.MaxRecords)
        ' A label made only of spaces and a label with no option both give the default "Custom N"
        ' text.
        Assert.Equal({"Lot", "Custom 2", "Custom 3"}, {info.CustomLegalLabel1, info.CustomLegalLabel2, info.CustomLegalLabel3})
        ' Only the 'true' value turns a flag on; 'false' and a missing option both give False.
        Assert.Equal({True, False, False}, {info.ShowCustomLegalLabel1, info.ShowCustomLegalLabel2, info.ShowCustomLegalLabel3})
    End Sub

    <Fact>
    Public Sub StartPageMaxRecordsBelowFiftyGivesFourHundred()
        Dim service As New UtilitiesService(TestDatabase.Create("INSERT INTO options (option_key, option_value) VALUES ('max_locate_docs', '30');"))
        ' A stored value of 30 is below 50, so 400 is used instead.
        Assert.Equal(400, service.GetStartPageInitializationInfo(5).MaxRecords)
    End Sub

End Class
