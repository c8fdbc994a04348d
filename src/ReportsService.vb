' Exposes report data and report-form setup by forwarding each request to lazily created
' processors: reports, account, legals, related-document, security and utilities. The fee and
' reception report is built in stages. The document list comes first, and its ids then drive the
' optional account breakdown, party, legal and related-document lookups, each switched on by a
' flag on the criteria. Form and tract-index initialization methods read configuration options by
' key and user permissions into initialization info objects. All processors are built from the one
' connection string fixed at construction.
Imports Processors
Imports DocuProCommon.Arguments
Imports DocuProCommon.Enums
Imports DocuProCommon.Criteria
Imports DocuProCommon.Core
Imports DocuProCommon.Core.Exceptions
Imports DocuProCommon.POCO
Imports DocuProCommon.POCO.Documents
Imports DocuProCommon.POCO.Lookups
Imports DocuProCommon.Reports
Imports DocuProCommon.Reports.Criteria
Imports DocuProCommon.Reports.InitializationInfo
Imports DocuProCommon.Reports.POCO
Imports DocuProCommon.ReportCriteriaForms.InitializationInfo
Public Class ReportsService
    ''' <summary>
    ''' Each processor is wrapped in Lazy, so it is constructed only on the first read of Value. A
    ''' call that touches only the reports processor never builds the others. The wrappers are
    ''' assigned by _InitializeProcessors, which both constructors call.
    ''' </summary>
    Private _accountProcessor As Lazy(Of AccountProcessor)
    Private _utilitiesProcessor As Lazy(Of UtilitiesProcesor)
    Private _reportsProcessor As Lazy(Of ReportsProcessor)
    Private _securityProcessor As Lazy(Of SecurityProcessor)
    Private _legalsProcessor As Lazy(Of LegalsProcessor)
    Private _relatedDocumentProcessor As Lazy(Of RelatedDocumentProcessor)
    ''' <summary>
    ''' Nothing, empty or whitespace makes every loader below use the processor's parameterless
    ''' constructor. The parameterless service constructor leaves this Nothing.
    ''' </summary>
    Private ReadOnly _connectionString As String

#Region "Constructors"
    Sub New()
        _InitializeProcessors()
    End Sub
    ''' <summary>
    ''' The string is stored before the Lazy wrappers are created. The factories read it only when a
    ''' processor is first needed, and ReadOnly keeps it from changing after construction.
    ''' </summary>
    Sub New(connectionString As String)
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub
#End Region

#Region "Business Registration Report"

    Public Function GetBusinessRegistrationReportItem(businessRegistrationId As Integer) As BusinessRegistrationReportItem
        Return _reportsProcessor.Value.GetBusinessRegistrationReportItem(businessRegistrationId)
    End Function

    Public Function GetBusinessRegistrationRenewalReportData(businessRegistrationIds As List(Of Integer)) As List(Of BusinessRegistrationReportItem)
        ' The null check runs before the call reaches the reports processor.
        Argument.IsNotNull(businessRegistrationIds, "cplIds")

        Return _reportsProcessor.Value.GetBusinessRegistrationRenewalReportData(businessRegistrationIds)
    End Function

#End Region

#Region "CPL Renewal"
    Public Function GetCPLRenewalReportItem(cplId As Integer) As CPLRenewalReportItem
        Return _reportsProcessor.Value.GetCPLRenewalReportItem(cplId)
    End Function

    Public Function GetCPLRenewalReportData(cplIds As List(Of Integer)) As List(Of CPLRenewalReportItem)

        Argument.IsNotNull(cplIds, "cplIds")

        Return _reportsProcessor.Value.GetCPLRenewalReportData(cplIds)

    End Function

#End Region

#Region "Fee & Reception Report"
    ''' <summary>
    ''' The order matters here. The documents are fetched first, and every later section is keyed by
    ''' their ids, so each section always describes the same set of documents.
    ''' </summary>
    Public Function GetFeeAndReceptionReportData(criteria As FeeAndReceptionReportCriteria(Of FeeAndReceptionReportIntermediateItem)) As FeeAndReceptionReportData

        Argument.IsNotNull(criteria, "criteria")

        Dim documentIds As List(Of Int32)
        Dim reportData = New FeeAndReceptionReportData()

        reportData.Documents = _reportsProcessor.Value.GetFeeAndReceptionReportDocuments(criteria)
        ' The id list is built once and shared by every follow-up lookup. For example, documents
        ' with ids 5 and 9 give the list [5, 9] to the account, party, legal and related-document
        ' queries alike. If no documents come back, those queries get an empty list.
        documentIds = reportData.Documents.Select(Function(document) document.DocumentId).ToList()
        If criteria.ShowAccountBreakdown Then

            ' Sections whose flag is off are not queried and keep whatever
            ' FeeAndReceptionReportData sets by default.
            reportData.RevenueAccountsBreakdown = _accountProcessor.Value.GetRevenueAccountBreakdownsByDocumentId(documentIds)
        End If
        ' Or means party data is loaded when either flag is set. The helper then decides which of
        ' the four party properties to fill.
        If criteria.ShowAddresses Or criteria.ShowAllParties Then
            _LoadFeeAndReceptionReportPartyData(criteria, reportData, documentIds)
        End If


        If criteria.ShowLegals Then
            ' The legals query is narrowed only by the document-id filter.
            Dim legalCriteria As New LegalsCriteria
            legalCriteria.DocumentIdFilter = documentIds
            reportData.Legals = _legalsProcessor.Value.GetLegalsByDocumentId(legalCriteria)
        End If

        If criteria.ShowRelatedDocuments Then
            ' Links in both directions are fetched for the same ids, into two separate properties.
            reportData.RelatedToDocuments = _relatedDocumentProcessor.Value.GetRelatedToDocumentsByDocumentId(documentIds)
            reportData.RelatedFromDocuments = _relatedDocumentProcessor.Value.GetRelatedFromDocumentsByDocumentId(documentIds)
        End If

        Return reportData


    End Function


    ''' <summary>
    ''' Runs the same criteria as GetFeeAndReceptionReportData but returns only the matching ids.
    ''' </summary>
    Public Function GetFeeAndReceptionReportDocumentIds(criteria As FeeAndReceptionReportCriteria(Of FeeAndReceptionReportIntermediateItem)) As List(Of Integer)

        Argument.IsNotNull(criteria, "criteria")

        Return _reportsProcessor.Value.GetFeeAndReceptionReportDocumentIds(criteria)

    End Function

    ''' <summary>
    ''' The ids go straight to the reports processor without an argument check.
    ''' </summary>
    Public Function GetFeeAndReceptionReportInstrumentSummaries(documentIds As List(Of Int32)) As List(Of FeeAndReceptionReportInstrumentSummary)
        Return _reportsProcessor.Value.GetFeeAndReceptionReportInstrumentSummaries(documentIds)
    End Function



    ''' <summary>
    ''' Fills either the primary-party properties or the plain Grantors and Grantees. If
    ''' ShowAddresses is set, PrimaryGrantors and PrimaryGrantees are filled whatever ShowAllParties
    ''' is. Grantors and Grantees are filled only when ShowAllParties is set without ShowAddresses.
    ''' For example, ShowAllParties = True with ShowAddresses = False fills Grantors and Grantees
    ''' and leaves the primary properties untouched.
    ''' </summary>
    Private Sub _LoadFeeAndReceptionReportPartyData(criteria As FeeAndReceptionReportCriteria(Of FeeAndReceptionReportIntermediateItem),
                                                    reportData As FeeAndReceptionReportData,
                                                    documentIds As List(Of Int32))

        ' One criteria object is built with the shared filters (name transposition, document ids,
        ' primary inclusion or exclusion). Only PartyType is changed between the grantor and
        ' grantee queries.
        Dim partyCriteria As New PartyCriteria
        partyCriteria.Deliminate = criteria.TransposeFirstAndLastName
        partyCriteria.DeliminateChar = criteria.TranspositionDeliminateCharachter
        partyCriteria.DocumentIds = documentIds
        partyCriteria.ExcludePrimary = criteria.ExcludePrimary
        partyCriteria.OnlyPrimary = criteria.OnlyPrimary

        If criteria.ShowAllParties Then
            If criteria.ShowAddresses Then

                ' PartyType must be set immediately before each query, because the same object is
                ' reused and the previous query's type would otherwise carry over.
                partyCriteria.PartyType = PartyTypes.Grantor
                reportData.PrimaryGrantors = _reportsProcessor.Value.GetFeeAndReceptioniReportParties(partyCriteria)

                partyCriteria.PartyType = PartyTypes.Grantee
                reportData.PrimaryGrantees = _reportsProcessor.Value.GetFeeAndReceptioniReportParties(partyCriteria)

            Else

                partyCriteria.PartyType = PartyTypes.Grantor
                reportData.Grantors = _reportsProcessor.Value.GetFeeAndReceptioniReportParties(partyCriteria)

                partyCriteria.PartyType = PartyTypes.Grantee
                reportData.Grantees = _reportsProcessor.Value.GetFeeAndReceptioniReportParties(partyCriteria)
            End If

        Else

            If criteria.ShowAddresses Then

                partyCriteria.PartyType = PartyTypes.Grantor
                reportData.PrimaryGrantors = _reportsProcessor.Value.GetFeeAndReceptioniReportParties(partyCriteria)

                partyCriteria.PartyType = PartyTypes.Grantee
                reportData.PrimaryGrantees = _reportsProcessor.Value.GetFeeAndReceptioniReportParties(partyCriteria)
            End If
        End If
    End Sub

    ''' <summary>
    ''' userId is used for the restricted-document permission and the department list. serverName
    ''' and databaseName are used only for the extended-fields licence check. Each property is a
    ''' separate processor call, and option values are stored exactly as returned, with no fallback
    ''' for blank values.
    ''' </summary>
    Public Function GetFeeAndReceptionReportFormInitializationInfo(userId As Int32, serverName As String, databaseName As String)

        Argument.IsNotNullOrEmpty(userId, "userId")
        Argument.IsNotNullOrEmpty(serverName, "serverName")
        Argument.IsNotNullOrEmpty(databaseName, "databaseName")

        Dim initInfo As New FeeAndReceptionReportFormInitializationInfo
        With initInfo
            .AssessorTabLabel = _utilitiesProcessor.Value.GetOption(New OptionCriteria With {.OptionKey = "assessor_tab_label"})
            ' Authorization is checked against the "view_res" security key for this user id.
            .AuthorizedToViewRestrictedDocuments = _securityProcessor.Value.IsUserAuthorized(userId, "view_res")
            .BookLabel = _utilitiesProcessor.Value.GetBookLabel()
            .BookTypes = _utilitiesProcessor.Value.GetBookTypeComboBoxItems()
            .Classes = _utilitiesProcessor.Value.GetClassComboBoxItems()
            .CountyName = _utilitiesProcessor.Value.GetOption(New OptionCriteria With {.OptionKey = "county_name"})
            .Customers = _utilitiesProcessor.Value.GetCustomerDropDownItems()
            .Departments = _utilitiesProcessor.Value.GetDepartmentDropDownItems(userId)
            .Disclaimer = _utilitiesProcessor.Value.GetOption(New OptionCriteria With {.OptionKey = "fnr_disclaimer"})
            .InstrumentTypes = _utilitiesProcessor.Value.GetInstrumentGroupComboBoxItems()
            ' The licence check needs the server and database names in addition to the "XF" module
            ' key.
            .IsLicensedForExtendedFieldsModule = _utilitiesProcessor.Value.IsLicensedFor("XF", serverName, databaseName)
            .PageLabel = _utilitiesProcessor.Value.GetPageLabel()
            .ShowVolumeCert = _utilitiesProcessor.Value.GetBooleanOption(New OptionCriteria With {.OptionKey = "show_volcert"})
            .UseMetesAndBounds = _utilitiesProcessor.Value.GetBooleanOption(New OptionCriteria() With {.OptionKey = "use_metes"})
            .UseLongTimeFormat = _utilitiesProcessor.Value.GetBooleanOption(New OptionCriteria() With {.OptionKey = "use_long_time_format"})
        End With

        ' The subreport object must exist before the With block below assigns into it. A With
        ' block over Nothing would throw NullReferenceException on its first member assignment.
        initInfo.LegalsSubreportInitializationInfo = New FeeAndReceptionLegalsSubreportInitializationInfo
        ' setup legals subreport
        With initInfo.LegalsSubreportInitializationInfo
            .CustomLabel1 = _utilitiesProcessor.Value.GetOption(New OptionCriteria() With {.OptionKey = "legal_custom1_label"})
            .CustomLabel2 = _utilitiesProcessor.Value.GetOption(New OptionCriteria() With {.OptionKey = "legal_custom2_label"})
            .CustomLabel3 = _utilitiesProcessor.Value.GetOption(New OptionCriteria() With {.OptionKey = "legal_custom3_label"})
            .LegalSubdivisionOnly = _utilitiesProcessor.Value.GetBooleanOption(New OptionCriteria() With {.OptionKey = "lgl_subdiv_only"})
            .ShowCustomLabel1 = _utilitiesProcessor.Value.GetBooleanOption(New OptionCriteria() With {.OptionKey = "show_custom1"})
            .ShowCustomLabel2 = _utilitiesProcessor.Value.GetBooleanOption(New OptionCriteria() With {.OptionKey = "show_custom2"})
            .ShowCustomLabel3 = _utilitiesProcessor.Value.GetBooleanOption(New OptionCriteria() With {.OptionKey = "show_custom3"})
            .UseTownshipSectionRange = _utilitiesProcessor.Value.GetBooleanOption(New OptionCriteria() With {.OptionKey = "use_str"})
        End With
        Return initInfo
    End Function


#End Region


#Region "Report Definitions"

    ''' <summary>
    ''' The report-definition methods are plain pass-throughs to the reports processor, with no
    ''' argument checks.
    ''' </summary>
    Public Function GetReportDefinitionComboBoxItemsByReportType(reportType As ReportTypes) As List(Of StandardComboBoxItem)
        Return _reportsProcessor.Value.GetReportDefinitionComboBoxItemsByReportType(reportType)
    End Function

    Public Function GetReportName(reportDefinitionId As Int32) As String
        Return _reportsProcessor.Value.GetReportName(reportDefinitionId)
    End Function

    Public Function GetReportTypeForReportDefinition(reportDefinitionId As Int32) As ReportTypes
        Return _reportsProcessor.Value.GetReportTypeForReportDefinition(reportDefinitionId)
    End Function

#End Region

#Region "Tract Index"

    Public Function GetTractIndexReportInitializationInfo() As TractIndexReportInitializationInfo
        Dim initInfo As New TractIndexReportInitializationInfo()
        ' The display text is read as a raw option so a default can be substituted below.
        Dim volcertDisplayText As String = _utilitiesProcessor.Value.GetOption(New OptionCriteria With {.OptionKey = "volcert_display"})

        initInfo.ShowVolCert = _utilitiesProcessor.Value.GetBooleanOption(New OptionCriteria With {.OptionKey = "show_volcert"})
        ' A blank or whitespace option falls back to the fixed label. For example, "" gives
        ' "VolCert", while "Volume" is used as is.
        initInfo.VolCertLabelText = If(String.IsNullOrWhiteSpace(volcertDisplayText), "VolCert", volcertDisplayText)

        Return initInfo
    End Function

#End Region

#Region "Sub Definitions"

    ''' <summary>
    ''' The id list is forwarded unchecked. The removal itself is done by the reports processor.
    ''' </summary>
    Public Sub RemoveSubdefinitionRecordsForReport(subDefinitionIdsToRemove As List(Of Int32))

        _reportsProcessor.Value.RemoveSubdefinitionRecordsForReport(subDefinitionIdsToRemove)
    End Sub

#End Region
#Region "Private Methods"

    ''' <summary>
    ''' Only the Lazy wrappers are created here, and no processor is built yet. The lambdas call
    ''' instance loaders, so _connectionString is read at first use, after the constructor has set
    ''' it.
    ''' </summary>
    Private Sub _InitializeProcessors()
        _accountProcessor = New Lazy(Of AccountProcessor)(Function() _LoadAccountProcessor())
        _utilitiesProcessor = New Lazy(Of UtilitiesProcesor)(Function() _LoadUtilitiesProcesor())
        _reportsProcessor = New Lazy(Of ReportsProcessor)(Function() _LoadReportsProcessor())
        _securityProcessor = New Lazy(Of SecurityProcessor)(Function() _LoadSecurityProcessor())
        _legalsProcessor = New Lazy(Of LegalsProcessor)(Function() _LoadLegalsProcessor())
        _relatedDocumentProcessor = New Lazy(Of RelatedDocumentProcessor)(Function() _LoadRelatedDocumentProcessor())
    End Sub

    ''' <summary>
    ''' Every loader below follows the same rule. A blank connection string selects the
    ''' parameterless constructor; otherwise the stored string is passed on.
    ''' </summary>
    Private Function _LoadAccountProcessor() As AccountProcessor

        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return New AccountProcessor()
        Else
            Return New AccountProcessor(_connectionString)
        End If

    End Function

    Private Function _LoadUtilitiesProcesor() As UtilitiesProcesor

        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return New UtilitiesProcesor()
        Else
            Return New UtilitiesProcesor(_connectionString)
        End If

    End Function

    Private Function _LoadRelatedDocumentProcessor() As RelatedDocumentProcessor

        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return New RelatedDocumentProcessor()
        Else
            Return New RelatedDocumentProcessor(_connectionString)
        End If

    End Function
    Private Function _LoadReportsProcessor() As ReportsProcessor

        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return New ReportsProcessor()
        Else
            Return New ReportsProcessor(_connectionString)
        End If

    End Function

    Private Function _LoadSecurityProcessor() As SecurityProcessor

        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return New SecurityProcessor()
        Else
            Return New SecurityProcessor(_connectionString)
        End If

    End Function

    Private Function _LoadLegalsProcessor() As LegalsProcessor

        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return New LegalsProcessor()
        Else
            Return New LegalsProcessor(_connectionString)
        End If

    End Function

#End Region

End Class
