''' <summary>
''' Checks ReportsService against a fresh database for each test, each seeded with only the rows
''' that test reads. The registration and licence tests fetch one record by id and then a batch by
''' an id list. The fee and reception tests share the four seeded documents in _documents and the
''' one-month criteria from _May. They switch criteria flags on to see which report sections get
''' filled, and from which documents. The form-settings test checks values read from seeded option,
''' security key, department and lookup rows.
''' </summary>
Public Class ReportsServiceTests

    ''' <summary>
    ''' Documents 99 and 102 fall one day before and one day after the month _May covers, so they
    ''' show whether both bounds are inclusive and whether each section follows the selection.
    ''' Document 100 has two Recording fees, 10 and 5, that a breakdown must sum. Its grantors are
    ''' two type 1 parties, of which only the first is primary. The relation rows chain 102 to 101
    ''' and 101 to 100.
    ''' </summary>
    Private Const _documents As String = "INSERT INTO instrument_types VALUES (1, 'Deed', 1), (2, 'Lien', 1);" &
        "INSERT INTO documents VALUES (99, 'D-099', 1, '2026-04-30'), (100, 'D-100', 1, '2026-05-01'), (101, 'D-101', 2, '2026-05-31'), (102, 'D-102', 1, '2026-06-01');" &
        "INSERT INTO document_fees VALUES (100, 'Recording', 10), (100, 'Recording', 5), (100, 'Preservation', 1), (101, 'Recording', 20), (102, 'Recording', 7);" &
        "INSERT INTO parties (document_id, party_type, name, address, is_primary) VALUES (100, 1, 'Smith, John', '1 Main St', 1), (100, 1, 'Smith, Jane', '1 Main St', 0), " &
        "(100, 2, 'Bank of Hope', NULL, 1), (102, 1, 'Doe, Al', NULL, 1);" &
        "INSERT INTO legals (document_id, survey_name) VALUES (100, 'Pine Ridge'), (102, 'Cedar Flats');" &
        "INSERT INTO related_documents VALUES (101, 100), (102, 101);"

    ''' <summary>
    ''' Builds a new criteria object on each call, so flags one test sets never reach another; the
    ''' range runs from the first to the last day of the month.
    ''' </summary>
    Private Shared Function _May() As FeeAndReceptionReportCriteria(Of FeeAndReceptionReportIntermediateItem)
        Return New FeeAndReceptionReportCriteria(Of FeeAndReceptionReportIntermediateItem) With {.StartDate = New Date(2026, 5, 1), .EndDate = New Date(2026, 5, 31)}
    End Function

    <Fact>
    Public Sub BusinessRegistrationItemAndRenewalBatch()
        Dim service As New ReportsService(TestDatabase.Create("INSERT INTO business_registrations VALUES (1, 'Acme Feed', 'Ann Lee', '2027-01-31'), (2, 'Bolt Hardware', 'Bo Ng', '2027-02-28'), (3, 'Corner Cafe', 'Cy Oh', '2027-03-31');"))
        Dim item = service.GetBusinessRegistrationReportItem(2)
        Assert.Equal("Bolt Hardware Bo Ng 2027-02-28", $"{item.BusinessName} {item.OwnerName} {item.ExpirationDate:yyyy-MM-dd}")
        ' The batch gives only the listed ids, here 1 and 3, in list order, and leaves id 2 out.
        Assert.Equal({"Acme Feed", "Corner Cafe"}, service.GetBusinessRegistrationRenewalReportData(New List(Of Integer) From {1, 3}).Select(Function(registration) registration.BusinessName))
    End Sub

    <Fact>
    Public Sub CPLRenewalItemAndBatch()
        Dim service As New ReportsService(TestDatabase.Create("INSERT INTO cpls VALUES (1, 'CPL-001', 'Dee Fox', '2027-04-30'), (2, 'CPL-002', 'Ed Ray', '2027-05-31'), (3, 'CPL-003', 'Flo Yu', '2027-06-30');"))
        Dim item = service.GetCPLRenewalReportItem(1)
        Assert.Equal("CPL-001 Dee Fox 2027-04-30", $"{item.LicenseNumber} {item.HolderName} {item.ExpirationDate:yyyy-MM-dd}")
        ' Ids 2 and 3 come back as their licence numbers in list order, and id 1 is left out.
        Assert.Equal({"CPL-002", "CPL-003"}, service.GetCPLRenewalReportData(New List(Of Integer) From {2, 3}).Select(Function(cpl) cpl.LicenseNumber))
    End Sub

    <Fact>
    Public Sub FeeAndReceptionSectionsCoverExactlyTheSelectedDocuments()
        Dim criteria = _May()
        criteria.ShowAccountBreakdown = True
        criteria.ShowAllParties = True
        criteria.ShowLegals = True
        criteria.ShowRelatedDocuments = True

        Dim data = New ReportsService(TestDatabase.Create(_documents)).GetFeeAndReceptionReportData(criteria)

        ' Only 100 and 101 are selected: documents on the first and last day are inside the range,
        ' and the ones a day outside it are not.
        Assert.Equal({"100 D-100 Deed", "101 D-101 Lien"}, data.Documents.Select(Function(document) $"{document.DocumentId} {document.DocumentNumber} {document.InstrumentType}"))
        ' Fees are grouped by document and account and summed, so document 100's Recording rows
        ' give 10 + 5 = 15. Within a document, Preservation sorts before Recording, and document
        ' 102's fee of 7 is absent.
        Assert.Equal({"100 Preservation 1", "100 Recording 15", "101 Recording 20"}, data.RevenueAccountsBreakdown.Select(Function(account) $"{account.DocumentId} {account.RevenueAccount} {account.Amount}"))
        ' Grantors are party type 1 and grantees party type 2, taken from selected documents only,
        ' so document 102's primary grantor is left out.
        Assert.Equal({"Smith, John", "Smith, Jane"}, data.Grantors.Select(Function(party) party.Name))
        Assert.Equal({"Bank of Hope"}, data.Grantees.Select(Function(party) party.Name))
        ' With ShowAllParties set but neither primary flag, the primary sections stay Nothing.
        Assert.Null(data.PrimaryGrantors)
        Assert.Equal({"Pine Ridge"}, data.Legals.Select(Function(legal) legal.SurveyName))
        ' "To" relations are rows whose own document is selected: 101 points to 100, while the row
        ' from 102 is dropped because 102 is outside the range.
        Assert.Equal({"101>100 D-100"}, data.RelatedToDocuments.Select(Function(related) $"{related.DocumentId}>{related.RelatedDocumentId} {related.RelatedDocumentNumber}"))
        ' "From" relations are rows whose target is selected, so the row from 102 to 101 is kept
        ' although 102 itself is unselected. Here DocumentId is the selected target and
        ' RelatedDocumentId is the referring document.
        Assert.Equal({"100<101", "101<102"}, data.RelatedFromDocuments.Select(Function(related) $"{related.DocumentId}<{related.RelatedDocumentId}"))
    End Sub

    <Fact>
    Public Sub FeeAndReceptionSectionsWithTheirFlagOffStayAsConstructed()
        Dim data = New ReportsService(TestDatabase.Create(_documents)).GetFeeAndReceptionReportData(_May())
        Assert.Equal(2, data.Documents.Count)
        ' With every Show flag off, each section stays Nothing rather than becoming an empty list,
        ' while Documents is still filled.
        Assert.All({data.RevenueAccountsBreakdown, data.PrimaryGrantors, data.PrimaryGrantees, data.Grantors, data.Grantees, data.Legals, data.RelatedToDocuments, data.RelatedFromDocuments}, Sub(section) Assert.Null(section))
    End Sub

    <Fact>
    Public Sub FeeAndReceptionPartiesHonourPrimaryFlagsAndTransposeNames()
        Dim service As New ReportsService(TestDatabase.Create(_documents))
        Dim criteria = _May()
        criteria.ShowAddresses = True
        criteria.OnlyPrimary = True
        criteria.TransposeFirstAndLastName = True
        ' Transposition splits a name at the comma and swaps the two parts, so the primary
        ' grantor's last-comma-first name prints as first name then last name. The grantee's name
        ' has no comma and stays as it is.
        criteria.TranspositionDeliminateCharachter = ","c
        Dim data = service.GetFeeAndReceptionReportData(criteria)
        Assert.Equal({"John Smith 1 Main St"}, data.PrimaryGrantors.Select(Function(party) $"{party.Name} {party.Address}"))
        Assert.Equal({"Bank of Hope"}, data.PrimaryGrantees.Select(Function(party) party.Name))

        criteria.OnlyPrimary = False
        criteria.ExcludePrimary = True
        criteria.TransposeFirstAndLastName = False
        data = service.GetFeeAndReceptionReportData(criteria)
        ' With ExcludePrimary set, the Primary sections hold the non-primary parties instead, so
        ' only the second grantor appears, untransposed. The criteria object is reused, so
        ' ShowAddresses is still on.
        Assert.Equal({"Smith, Jane"}, data.PrimaryGrantors.Select(Function(party) party.Name))
        ' The only grantee is primary, so this section is an empty list, not Nothing as it is when
        ' no party flag is set.
        Assert.Empty(data.PrimaryGrantees)
    End Sub

    <Fact>
    Public Sub FeeAndReceptionDocumentIdsAndInstrumentSummaries()
        Dim service As New ReportsService(TestDatabase.Create(_documents))
        ' Ids come back in ascending order for the same inclusive range.
        Assert.Equal({100, 101}, service.GetFeeAndReceptionReportDocumentIds(_May()))
        ' Summaries take the id list as given, with no date filter, so 102 counts. Deeds 100 and
        ' 102 give 2 documents and 16 + 7 = 23 in fees; lien 101 gives 1 document and 20.
        Assert.Equal({"Deed 2 23", "Lien 1 20"}, service.GetFeeAndReceptionReportInstrumentSummaries(New List(Of Integer) From {100, 101, 102}).Select(Function(summary) $"{summary.InstrumentType} {summary.DocumentCount} {summary.TotalFees}"))
    End Sub

    <Fact>
    Public Sub FeeAndReceptionFormSettings()
        ' User 5 holds the view_res key and belongs only to department 2, while user 6 is in
        ' department 1. No option sets the page label, the long time format, the extended fields
        ' licence or the custom label 1 flag.
        Dim service As New ReportsService(TestDatabase.Create(
            "INSERT INTO options (option_key, option_value) VALUES ('county_name', 'Benton'), ('book_label', 'Volume'), ('show_volcert', '1'), ('legal_custom1_label', 'Lot'), ('use_str', 'y');" &
            "INSERT INTO user_security_keys VALUES (5, 'view_res');" &
            "INSERT INTO book_types VALUES (1, 'Official');  INSERT INTO classes VALUES (1, 'Real Property'); INSERT INTO customers VALUES (1, 'Title Co');" &
            "INSERT INTO instrument_groups VALUES (1, 'Deeds'); INSERT INTO departments VALUES (1, 'Recording'), (2, 'Vitals'); INSERT INTO user_departments VALUES (5, 2), (6, 1);"))

        Dim info As DocuProCommon.ReportCriteriaForms.InitializationInfo.FeeAndReceptionReportFormInitializationInfo = service.GetFeeAndReceptionReportFormInitializationInfo(5, "records-server", "records")

        ' The page label has no option and falls back to its default text, and show_volcert '1'
        ' reads as true.
        Assert.Equal("Benton Volume Page", $"{info.CountyName} {info.BookLabel} {info.PageLabel}")
        Assert.True(info.AuthorizedToViewRestrictedDocuments)
        Assert.True(info.ShowVolumeCert)
        Assert.False(info.UseLongTimeFormat)
        Assert.False(info.IsLicensedForExtendedFieldsModule)
        ' Single() requires each list to hold exactly one item. Departments gives only user 5's
        ' department, and InstrumentTypes is filled from the instrument_groups rows.
        Assert.Equal({"Official", "Real Property", "Title Co", "Vitals", "Deeds"}, {info.BookTypes, info.Classes, info.Customers, info.Departments, info.InstrumentTypes}.Select(Function(items) items.Single().Text))
        Assert.Equal("Lot", info.LegalsSubreportInitializationInfo.CustomLabel1)
        ' The use_str value 'y' reads as true, while setting the custom label 1 text alone does
        ' not turn ShowCustomLabel1 on.
        Assert.True(info.LegalsSubreportInitializationInfo.UseTownshipSectionRange)
        Assert.False(info.LegalsSubreportInitializationInfo.ShowCustomLabel1)
    End Sub

End Class
