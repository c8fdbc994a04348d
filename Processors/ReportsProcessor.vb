Public Class ReportsProcessor
    Inherits ProcessorBase

    ''' <summary>
    ''' The fee and reception report's documents: those recorded from the start to the end date.
    ''' </summary>
    Private Const _feeAndReceptionDocumentsSql As String = "FROM documents d LEFT JOIN instrument_types t ON t.instrument_type_id = d.instrument_type_id " &
                                                           "WHERE date(d.recorded_date) BETWEEN date(@startDate) AND date(@endDate) ORDER BY d.recorded_date, d.document_id"

#Region "Constructors"

    ''' <summary>
    ''' The parameterless constructor uses DefaultConnectionString; the other takes an explicit
    ''' connection string.
    ''' </summary>
    Sub New()
        MyBase.New(DefaultConnectionString)
    End Sub

    Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

#End Region

#Region "Report Definitions"

    ''' <summary>
    ''' Value is the report_definition_id and Text is its name, sorted by name. With the test
    ''' fixture, BusinessRegistrationRenewal yields only definition 20, "BR Renewal".
    ''' </summary>
    Public Function GetReportDefinitionComboBoxItemsByReportType(reportType As ReportTypes) As List(Of StandardComboBoxItem)
        Return QueryComboBoxItems("SELECT report_definition_id AS value, name AS text FROM report_definitions WHERE report_type = @reportType ORDER BY name",
                                  "@reportType", reportType)
    End Function

    Public Function GetReportName(reportDefinitionId As Int32) As String
        Return Scalar("SELECT name FROM report_definitions WHERE report_definition_id = @id", "@id", reportDefinitionId)
    End Function

    ''' <summary>
    ''' The stored report_type is converted to ReportTypes on return; in the test fixture,
    ''' definition 30 comes back as BusinessRegistrationForm.
    ''' </summary>
    Public Function GetReportTypeForReportDefinition(reportDefinitionId As Int32) As ReportTypes
        Return Scalar("SELECT report_type FROM report_definitions WHERE report_definition_id = @id", "@id", reportDefinitionId)
    End Function

    ''' <summary>
    ''' Deletes by subdefinition id, not by report, and ids that are not in the table are simply
    ''' ignored. In the test, removing {1, 3} leaves only 2.
    ''' </summary>
    Public Sub RemoveSubdefinitionRecordsForReport(subDefinitionIdsToRemove As List(Of Int32))
        Execute("DELETE FROM report_subdefinitions WHERE report_subdefinition_id IN (SELECT value FROM json_each(@ids))", "@ids", subDefinitionIdsToRemove)
    End Sub

#End Region

#Region "Business Registration and CPL Renewal"

    ''' <summary>
    ''' FirstOrDefault gives Nothing when no registration has that id.
    ''' </summary>
    Public Function GetBusinessRegistrationReportItem(businessRegistrationId As Integer) As BusinessRegistrationReportItem
        Return GetBusinessRegistrationRenewalReportData(New List(Of Integer) From {businessRegistrationId}).FirstOrDefault()
    End Function

    ''' <summary>
    ''' Rows come back ordered by id, not in the order of the input list. Only four of the selected
    ''' columns are mapped, and a repeated input id still matches its row once.
    ''' </summary>
    Public Function GetBusinessRegistrationRenewalReportData(businessRegistrationIds As List(Of Integer)) As List(Of BusinessRegistrationReportItem)
        Return Query("SELECT * FROM business_registrations WHERE business_registration_id IN (SELECT value FROM json_each(@ids)) ORDER BY business_registration_id",
                     Function(row) New BusinessRegistrationReportItem With {.BusinessRegistrationId = row("business_registration_id"), .BusinessName = row("business_name"),
                                                                           .OwnerName = row("owner_name"), .ExpirationDate = row("expiration_date")},
                     "@ids", businessRegistrationIds)
    End Function

    ''' <summary>
    ''' Returns Nothing when no CPL has that id.
    ''' </summary>
    Public Function GetCPLRenewalReportItem(cplId As Integer) As CPLRenewalReportItem
        Return GetCPLRenewalReportData(New List(Of Integer) From {cplId}).FirstOrDefault()
    End Function

    ''' <summary>
    ''' Ordered by cpl_id regardless of input order; only four columns are mapped.
    ''' </summary>
    Public Function GetCPLRenewalReportData(cplIds As List(Of Integer)) As List(Of CPLRenewalReportItem)
        Return Query("SELECT * FROM cpls WHERE cpl_id IN (SELECT value FROM json_each(@ids)) ORDER BY cpl_id",
                     Function(row) New CPLRenewalReportItem With {.CPLId = row("cpl_id"), .LicenseNumber = row("license_number"),
                                                                 .HolderName = row("holder_name"), .ExpirationDate = row("expiration_date")},
                     "@ids", cplIds)
    End Function

#End Region

#Region "Fee and Reception Report"

    ''' <summary>
    ''' The LEFT JOIN keeps documents that have no instrument type, whose InstrumentType is then
    ''' null. date() cuts both sides to the day, so a document recorded late on the end day is still
    ''' included.
    ''' </summary>
    Public Function GetFeeAndReceptionReportDocuments(criteria As FeeAndReceptionReportCriteria(Of FeeAndReceptionReportIntermediateItem)) As List(Of FeeAndReceptionReportIntermediateItem)
        Return Query("SELECT d.document_id, d.document_number, d.recorded_date, t.name " & _feeAndReceptionDocumentsSql,
                     Function(row) New FeeAndReceptionReportIntermediateItem With {.DocumentId = row("document_id"), .DocumentNumber = row("document_number"),
                                                                                  .RecordedDate = row("recorded_date"), .InstrumentType = row("name")},
                     "@startDate", criteria.StartDate, "@endDate", criteria.EndDate)
    End Function

    ''' <summary>
    ''' Uses the same filter and order as GetFeeAndReceptionReportDocuments through the shared
    ''' constant, so these ids line up one to one with that method's rows. CInt turns the column
    ''' value into an Integer.
    ''' </summary>
    Public Function GetFeeAndReceptionReportDocumentIds(criteria As FeeAndReceptionReportCriteria(Of FeeAndReceptionReportIntermediateItem)) As List(Of Integer)
        Return Query("SELECT d.document_id " & _feeAndReceptionDocumentsSql, Function(row) CInt(row("document_id")),
                     "@startDate", criteria.StartDate, "@endDate", criteria.EndDate)
    End Function

    ''' <summary>
    ''' For each instrument type of the given documents: how many there are and their fees.
    ''' </summary>
    Public Function GetFeeAndReceptionReportInstrumentSummaries(documentIds As List(Of Int32)) As List(Of FeeAndReceptionReportInstrumentSummary)
        ' The inner query totals each document's fees, and COALESCE makes a document with no fees
        ' count as 0 instead of null. The outer SUM then adds these per type name. For example,
        ' two Deeds with fees of 10+5 and none give document_count 2 and total_fees 15. Types are
        ' grouped by name, so documents with no type fall into one null-named group.
        Return Query("SELECT t.name, COUNT(*) AS document_count, SUM((SELECT COALESCE(SUM(f.amount), 0) FROM document_fees f WHERE f.document_id = d.document_id)) AS total_fees " &
                     "FROM documents d LEFT JOIN instrument_types t ON t.instrument_type_id = d.instrument_type_id " &
                     "WHERE d.document_id IN (SELECT value FROM json_each(@ids)) GROUP BY t.name ORDER BY t.name",
                     Function(row) New FeeAndReceptionReportInstrumentSummary With {.InstrumentType = row("name"), .DocumentCount = row("document_count"), .TotalFees = row("total_fees")},
                     "@ids", documentIds)
    End Function

    ''' <summary>
    ''' The parties of one type on the given documents, primary ones only or none of them when
    ''' the criteria say so.
    ''' </summary>
    Public Function GetFeeAndReceptioniReportParties(criteria As PartyCriteria) As List(Of Party)
        ' When @onlyPrimary or @excludePrimary is 0, that filter is switched off. Setting both
        ' returns no rows, because is_primary cannot be both 1 and 0.
        Dim parties = Query("SELECT * FROM parties WHERE document_id IN (SELECT value FROM json_each(@ids)) AND party_type = @partyType " &
                            "AND (@onlyPrimary = 0 OR is_primary = 1) AND (@excludePrimary = 0 OR is_primary = 0) ORDER BY document_id, party_id",
                            Function(row) New Party With {.DocumentId = row("document_id"), .PartyType = row("party_type"), .Name = row("name"),
                                                          .Address = row("address"), .IsPrimary = row("is_primary")},
                            "@ids", criteria.DocumentIds, "@partyType", criteria.PartyType, "@onlyPrimary", criteria.OnlyPrimary, "@excludePrimary", criteria.ExcludePrimary)
        ' Names are reordered after the query. Each name is split at the first DeliminateChar
        ' only, and the two halves are swapped, so with a comma "A, B" becomes "B A". A name
        ' without the character is left unchanged.
        If criteria.Deliminate Then
            ' Null names are skipped so that Split is never called on Nothing.
            For Each party In parties.Where(Function(p) p.Name IsNot Nothing)
                Dim names = party.Name.Split(criteria.DeliminateChar, 2)
                ' This changes the Party objects in place inside the list that is returned. With
                ' more than one delimiter, "A, B, C" becomes "B, C A".
                If names.Length = 2 Then party.Name = names(1).Trim() & " " & names(0).Trim()
            Next
        End If
        Return parties
    End Function

#End Region

End Class
