''' <summary>
''' Tests InstrumentService and ReportsService against a shared fixture. The fixture holds
''' instrument types, report definitions with their report types, links from an instrument type and
''' report type to a definition, and report subdefinitions. From the assertions, report types 1 and
''' 3 behave as CPLRenewal and BusinessRegistrationForm. Each test starts from a fresh database
''' built with TestDatabase.Create, so changes do not carry over between tests.
''' </summary>
Public Class InstrumentServiceTests

    Private Const _definitions As String = "INSERT INTO instrument_types VALUES (1, 'Deed', 1), (2, 'Business Registration', 0), (3, 'CPL', 0);" &
        "INSERT INTO report_definitions VALUES (10, 'CPL Card', 1), (11, 'CPL Letter', 1), (20, 'BR Renewal', 2), (30, 'BR Form', 3);" &
        "INSERT INTO instrument_type_report_definitions VALUES (3, 1, 11), (2, 2, 20), (2, 3, 30);" &
        "INSERT INTO report_subdefinitions VALUES (1, 10, 'Header'), (2, 10, 'Body'), (3, 11, 'Footer');"

    <Fact>
    Public Sub AnInstrumentTypesDefinitionsAndForms()
        Dim service As New InstrumentService(TestDatabase.Create(_definitions))
        ' Instrument type 2 is linked to definitions 20 and 30, which come back sorted by name, so
        ' "BR Form" comes first.
        Assert.Equal({"BR Form", "BR Renewal"}, service.GetReportDefinitionsForInstrumentType(2).Select(Function(definition) definition.Name))
        Assert.Equal(30, service.GetReportDefinitionIdForInstrumentTypeAndReportType(2, ReportTypes.BusinessRegistrationForm))
        ' An instrument type with no link for the report type gives 0, not Nothing.
        Assert.Equal(0, service.GetReportDefinitionIdForInstrumentTypeAndReportType(2, ReportTypes.CPLRenewal))
        Assert.Equal({20, 30}, service.GetInstrumentFormsForInstrumentType(2).Select(Function(form) form.ReportDefinitionId))
        ' Of types 2 and 3, only type 3 has a CPLRenewal link, to definition 11.
        Assert.Equal({"3 CPL Letter"}, service.GetInstrumentFormsForInstrumentAndReportType(New List(Of Integer) From {2, 3}, ReportTypes.CPLRenewal).Select(Function(form) $"{form.InstrumentTypeId} {form.Name}"))
    End Sub

    <Fact>
    Public Sub OptionsFormLoadsWhatIsSavedAndNothingClearsIt()
        Dim service As New InstrumentService(TestDatabase.Create(_definitions))
        service.UpdateInstrumentTypeReportDefinition(3, ReportTypes.CPLRenewal, 10)
        Dim info = service.GetInstrumentOptionsInitializationInfo(3)
        ' The CPL renewal choices are every definition of that report type, whether or not it is
        ' linked. After the update, the selection is 10 instead of the fixture's 11.
        Assert.Equal({"CPL Card", "CPL Letter"}, info.CPLRenewalFormatOptions.Select(Function(item) item.Text))
        Assert.Equal(10, info.SelectedCPLRenewalFormat)
        ' Type 3 has no BusinessRegistrationForm link, so only definition 30 is offered and the
        ' selection is 0.
        Assert.Equal({30}, info.BusinessRegistrationFormFormatOptions.Select(Function(item) item.Value))
        Assert.Equal(0, info.SelectedBusinessRegistrationRenewalFormat)

        ' Passing Nothing removes the link, so the selection falls back to 0.
        service.UpdateInstrumentTypeReportDefinition(3, ReportTypes.CPLRenewal, Nothing)
        Assert.Equal(0, service.GetInstrumentOptionsInitializationInfo(3).SelectedCPLRenewalFormat)
    End Sub

    <Fact>
    Public Sub IsInstrumentDocumentType()
        Dim service As New InstrumentService(TestDatabase.Create(_definitions))
        ' Deed is stored with the flag 1 and Business Registration with 0.
        Assert.True(service.IsInstrumentDocumentType(1))
        Assert.False(service.IsInstrumentDocumentType(2))
    End Sub

    <Fact>
    Public Sub ReportDefinitionLookups()
        Dim service As New ReportsService(TestDatabase.Create(_definitions))
        Assert.Equal({"20 BR Renewal"}, service.GetReportDefinitionComboBoxItemsByReportType(ReportTypes.BusinessRegistrationRenewal).Select(Function(item) $"{item.Value} {item.Text}"))
        Assert.Equal("CPL Letter", service.GetReportName(11))
        Assert.Equal(ReportTypes.BusinessRegistrationForm, service.GetReportTypeForReportDefinition(30))
    End Sub

    <Fact>
    Public Sub RemoveSubdefinitionRecordsKeepsTheOthers()
        Dim connectionString = TestDatabase.Create(_definitions)
        Call New ReportsService(connectionString).RemoveSubdefinitionRecordsForReport(New List(Of Integer) From {1, 3})
        ' group_concat joins the remaining ids, so "2" means that only subdefinition 2 survived.
        Assert.Equal("2", TestDatabase.Scalar(connectionString, "SELECT group_concat(report_subdefinition_id) FROM report_subdefinitions"))
    End Sub

    <Fact>
    Public Sub TractIndexSettingsComeFromOptions()
        Dim info = New ReportsService(TestDatabase.Create("INSERT INTO options (option_key, option_value) VALUES ('show_volcert', 'true'), ('volcert_display', 'Cert No');")).GetTractIndexReportInitializationInfo()
        Assert.True(info.ShowVolCert)
        Assert.Equal("Cert No", info.VolCertLabelText)
        ' With no options stored, the defaults apply: False and "VolCert".
        info = New ReportsService(TestDatabase.Create()).GetTractIndexReportInitializationInfo()
        Assert.False(info.ShowVolCert)
        Assert.Equal("VolCert", info.VolCertLabelText)
    End Sub

End Class
