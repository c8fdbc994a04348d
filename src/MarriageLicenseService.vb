Imports DocuProCommon.Core
Imports DocuProCommon.Enums
Imports DocuProCommon.Entities
Imports DocuProCommon.POCO.InitializationInfo
Imports Processors

''' <summary>
''' Service over a marriage license processor, created on first use. The constructors sit above
''' the fields, but the String.Empty initializer still runs before either constructor body.
''' </summary>
Public Class MarriageLicenseService

#Region "Constructors"

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    Public Sub New()
        ' _connectionString stays String.Empty here, so the loader uses the parameterless
        ' processor constructor.
        _InitializeProcessors()
    End Sub

    ''' <summary>
    ''' Overloaded constructor, used to handle different database connections.
    ''' </summary>
    ''' <param name="connectionString"></param>
    Public Sub New(ByVal connectionString As String)
        ' This assignment replaces the String.Empty initializer. Null or whitespace still
        ' selects the parameterless processor.
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub

#End Region

#Region "Variables"

    ''' <summary>
    ''' Lazy Marriage License Processor.
    ''' </summary>
    Private _marriageLicenseProcessor As Lazy(Of MarriageLicenseProcessor)

    ''' <summary>
    ''' The database connection to pass into the processor(s).
    ''' </summary>
    Private ReadOnly _connectionString As String = String.Empty

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Initialize the processors to be used in the service.
    ''' </summary>
    Private Sub _InitializeProcessors()
        ' The processor is built on the first Value read. Lazy caches a factory exception and
        ' rethrows it on later reads.
        _marriageLicenseProcessor = New Lazy(Of MarriageLicenseProcessor)(AddressOf _LoadMarriageLicenseProcessor)
    End Sub

    ''' <summary>
    ''' Based on whether there's a valid connection string, either new up a processor or pass in the connection string.
    ''' </summary>
    ''' <returns></returns>
    Private Function _LoadMarriageLicenseProcessor() As MarriageLicenseProcessor
        ' Whitespace-only counts as no connection string.
        Return If(String.IsNullOrWhiteSpace(_connectionString), New MarriageLicenseProcessor(), New MarriageLicenseProcessor(_connectionString))
    End Function

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Gets the marriage fields for a specific state.
    ''' </summary>
    ''' <param name="context"></param>
    ''' <returns></returns>
    Public Function GetMarriageFieldsForState(ByVal marriageState As MarriageStates, ByVal context As FieldValidationContexts) As List(Of MarriageStateFieldEntity)
        ' The context is passed through as given, unlike the settings form below, which always
        ' uses Setup.
        Return _marriageLicenseProcessor.Value.GetMarriageFieldsForState(marriageState, context)
    End Function

    ''' <summary>
    ''' Gets all of the initialization info needed for marriage license field validation settings.
    ''' </summary>
    ''' <param name="marriageState"></param>
    ''' <returns></returns>
    Public Function GetMarriageFieldValidationSettingsInitializationInfo(ByVal marriageState As MarriageStates) As MarriageFieldValidationInitializationInfo
        ' Fields are always read in the Setup context, whatever context other callers use.
        ' Field types and fields come from two separate processor calls.
        Dim initInfo As New MarriageFieldValidationInitializationInfo
        initInfo.MarriageFieldTypes = _marriageLicenseProcessor.Value.GetMarriageFieldTypes()
        initInfo.MarriageFields = _marriageLicenseProcessor.Value.GetMarriageFieldsForState(marriageState, FieldValidationContexts.Setup)
        Return initInfo
    End Function

    ''' <summary>
    ''' Gets a marriage state from a string passed in.
    ''' </summary>
    ''' <param name="stateString"></param>
    ''' <returns></returns>
    Public Function GetMarriageStateFromString(ByVal stateString As String) As MarriageStates
        ' Guard runs before Value, so the check comes ahead of creating the processor.
        Argument.IsNotNullOrEmpty(stateString, "stateString")
        Return _marriageLicenseProcessor.Value.GetMarriageStateFromString(stateString)
    End Function

    ''' <summary>
    ''' Updates the marriage license settings.
    ''' </summary>
    ''' <param name="marriageStateFieldEntities"></param>
    Public Sub UpdateMarriageLicenseSettings(ByVal marriageStateFieldEntities As List(Of MarriageStateFieldEntity))
        ' The list is passed through unchecked.
        _marriageLicenseProcessor.Value.UpdateMarriageLicenseSettings(marriageStateFieldEntities)
    End Sub

#End Region

End Class
