''' <summary>
''' Makes a database from db/schema.sql at the path it is given, sets options through
''' UtilitiesService, reads them back and prints the start page settings.
''' </summary>
Module Program

    Sub Main(args As String())
        ' args(0) is the database file path, so running with no argument throws.
        Dim connectionString = "Data Source=" & args(0)
        ' The schema is read from the program's own directory rather than the working directory.
        ' It runs before any service is used so that the tables exist.
        Processors.ProcessorBase.RunScript(connectionString, IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "schema.sql")))

        Dim utilities As New UtilitiesService(connectionString)
        ' OptionCriteria with no UserId are stored under user 0, the global row.
        utilities.SetOption(New OptionCriteria With {.OptionKey = "assessor_tab_label", .OptionValue = "Parcel Number"})
        utilities.SetOption(New OptionCriteria With {.OptionKey = "max_locate_docs", .OptionValue = "250"})
        utilities.SetOption(New OptionCriteria With {.OptionKey = "show_custom1", .OptionValue = "true"})
        ' This is stored only under user 1, so the global check below prints False.
        utilities.SetOption(New OptionCriteria With {.OptionKey = "email_server", .OptionValue = "smtp.example.org", .UserId = 1})

        Console.WriteLine($"assessor_tab_label = {utilities.GetOption(New OptionCriteria With {.OptionKey = "assessor_tab_label"})}")
        ' Reads user 1's own row, which holds the value set above.
        Console.WriteLine($"email_server of user 1 = {utilities.GetOption(New OptionCriteria With {.OptionKey = "email_server", .UserId = 1})}")
        Console.WriteLine($"email_server set globally: {utilities.DoesOptionExist(New OptionCriteria With {.OptionKey = "email_server"})}")

        ' Builds user 1's start page settings from the database that was just prepared.
        Dim startPage = utilities.GetStartPageInitializationInfo(1)
        Console.WriteLine($"Start page: assessor label '{startPage.AssessorLabel}', max records {startPage.MaxRecords}, " &
                          $"legal labels '{startPage.CustomLegalLabel1}' (shown: {startPage.ShowCustomLegalLabel1}), '{startPage.CustomLegalLabel2}' (shown: {startPage.ShowCustomLegalLabel2}), " &
                          $"can view restricted: {startPage.CanViewRestrictedDocuments}")
    End Sub

End Module
