Imports DocuProCommon.Enums
Imports DocuProCommon.POCO
Imports Processors

''' <summary>
''' Service over an instrument processor and a reports processor. Each is created on the first
''' read of its Value.
''' </summary>
Public Class InstrumentService
#Region "Variables"

    ''' <summary>
    ''' Lazy instrument processor.
    ''' </summary>
    Private _instrumentProcessor As Lazy(Of InstrumentProcessor)

    ''' <summary>
    ''' Lazy reports processor.
    ''' </summary>
    Private _reportsProcessor As Lazy(Of ReportsProcessor)

    ''' <summary>
    ''' The database connection to pass into the processor(s).
    ''' </summary>
    Private ReadOnly _connectionString As String = String.Empty

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    Public Sub New()
        ' With no connection string, both loaders build processors with their parameterless
        ' constructors.
        _InitializeProcessors()
    End Sub

    ''' <summary>
    ''' Overloaded constructor, used to handle different database connections.
    ''' </summary>
    ''' <param name="connectionString"></param>
    Public Sub New(ByVal connectionString As String)
        ' Null, empty or whitespace here still selects the parameterless processor
        ' constructors.
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Initialize the processors to be used in the service.
    ''' </summary>
    Private Sub _InitializeProcessors()
        ' Factories run once each, on first use. An exception thrown during creation is cached
        ' by Lazy and rethrown on every later access.
        _instrumentProcessor = New Lazy(Of InstrumentProcessor)(AddressOf _LoadInstrumentProcessor)
        _reportsProcessor = New Lazy(Of ReportsProcessor)(AddressOf _LoadReportsProcessor)
    End Sub

    ''' <summary>
    ''' Based on whether there's a valid connection string, either new up a processor or pass in the connection string.
    ''' </summary>
    ''' <returns></returns>
    Private Function _LoadInstrumentProcessor() As InstrumentProcessor
        ' Whitespace-only counts as no connection string.
        Return If(String.IsNullOrWhiteSpace(_connectionString), New InstrumentProcessor(), New InstrumentProcessor(_connectionString))
    End Function

    ''' <summary>
    ''' Based on whether there's a valid connection string, either new up a processor or pass in the connection string.
    ''' </summary>
    ''' <returns></returns>
    Private Function _LoadReportsProcessor() As ReportsProcessor
        Return If(String.IsNullOrWhiteSpace(_connectionString), New ReportsProcessor(), New ReportsProcessor(_connectionString))
    End Function

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Gets the report definitions for a specific instrument.
    ''' </summary>
    ''' <param name="instrumentTypeId"></param>
    ''' <returns></returns>
    Public Function GetReportDefinitionsForInstrumentType(ByVal instrumentTypeId As Integer) As List(Of ReportDefinition)
        Return _instrumentProcessor.Value.GetReportDefinitionsForInstrumentType(instrumentTypeId)
    End Function

    ''' <summary>
    ''' instrumentId is forwarded unchanged as the first argument of the processor call.
    ''' </summary>
    Public Function GetReportDefinitionIdForInstrumentTypeAndReportType(ByVal instrumentId As Integer, ByVal reportType As ReportTypes) As Integer
        Return _instrumentProcessor.Value.GetReportDefinitionIdForInstrumentTypeAndReportType(instrumentId, reportType)
    End Function

    ''' <summary>
    ''' Gets the instrument forms for a specific instrument.
    ''' </summary>
    ''' <param name="instrumentTypeId"></param>
    ''' <returns></returns>
    Public Function GetInstrumentFormsForInstrumentType(ByVal instrumentTypeId As Integer) As List(Of InstrumentForm)
        Return _instrumentProcessor.Value.GetInstrumentFormsForInstrumentType(instrumentTypeId)
    End Function

    ''' <summary>
    ''' Takes a list of instrument type ids, all matched against a single report type.
    ''' </summary>
    Public Function GetInstrumentFormsForInstrumentAndReportType(ByVal instrumentTypes As List(Of Integer), ByVal reportType As ReportTypes) As List(Of InstrumentForm)
        Return _instrumentProcessor.Value.GetInstrumentFormsForInstrumentAndReportType(instrumentTypes, reportType)
    End Function

    ''' <summary>
    ''' Reads both processors, so the first call creates both. Each report type gets two values:
    ''' the combo box items for all definitions of that type, and the definition id currently
    ''' selected for instrumentId. Adding a report type needs both values set.
    ''' </summary>
    Public Function GetInstrumentOptionsInitializationInfo(ByVal instrumentId As Integer) As DocuProCommon.OptionsForms.InitializationInfo.InstrumentOptionsInitializationInfo

        Dim initializationInfo As New DocuProCommon.OptionsForms.InitializationInfo.InstrumentOptionsInitializationInfo()
        ' Each pair is independent of the others, so their order does not matter.
        initializationInfo.CPLRenewalFormatOptions = _reportsProcessor.Value.GetReportDefinitionComboBoxItemsByReportType(ReportTypes.CPLRenewal)
        initializationInfo.SelectedCPLRenewalFormat = _instrumentProcessor.Value.GetReportDefinitionIdForInstrumentTypeAndReportType(instrumentId, ReportTypes.CPLRenewal)

        initializationInfo.BusinessRegistrationRenewalFormatOptions = _reportsProcessor.Value.GetReportDefinitionComboBoxItemsByReportType(ReportTypes.BusinessRegistrationRenewal)
        initializationInfo.SelectedBusinessRegistrationRenewalFormat = _instrumentProcessor.Value.GetReportDefinitionIdForInstrumentTypeAndReportType(instrumentId, ReportTypes.BusinessRegistrationRenewal)

        initializationInfo.BusinessRegistrationFormFormatOptions = _reportsProcessor.Value.GetReportDefinitionComboBoxItemsByReportType(ReportTypes.BusinessRegistrationForm)
        initializationInfo.SelectedBusinessRegistrationFormFormat = _instrumentProcessor.Value.GetReportDefinitionIdForInstrumentTypeAndReportType(instrumentId, ReportTypes.BusinessRegistrationForm)

        Return initializationInfo
    End Function

    ''' <summary>
    ''' Checks if the instrument is of a document type.
    ''' </summary>
    ''' <param name="instrumentId"></param>
    ''' <returns></returns>
    Public Function IsInstrumentDocumentType(ByVal instrumentId As Integer) As Boolean
        Return _instrumentProcessor.Value.IsInstrumentDocumentType(instrumentId)
    End Function

    ''' <summary>
    ''' reportDefinitionId is nullable, and Nothing is passed to the processor as is.
    ''' </summary>
    Public Sub UpdateInstrumentTypeReportDefinition(ByVal instrumentTypeId As Integer, ByVal reportType As ReportTypes, ByVal reportDefinitionId As Integer?)
        _instrumentProcessor.Value.UpdateInstrumentTypeReportDefinition(instrumentTypeId, reportType, reportDefinitionId)
    End Sub

#End Region

End Class
