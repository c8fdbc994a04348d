Imports Processors

''' <summary>
''' Service over a single legals processor, created on first use.
''' </summary>
Public Class LegalsService
#Region "Variables"

    ''' <summary>
    ''' Lazy legals processor.
    ''' </summary>
    Private _legalsProcessor As Lazy(Of LegalsProcessor)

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
        _InitializeProcessors()
    End Sub

    ''' <summary>
    ''' Overloaded constructor, used to handle different database connections.
    ''' </summary>
    ''' <param name="connectionString"></param>
    Public Sub New(ByVal connectionString As String)
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Initialize the processors to be used in the service.
    ''' </summary>
    Private Sub _InitializeProcessors()
        ' The factory is not run here. The processor, and any connection it opens, waits until
        ' the first Value read.
        _legalsProcessor = New Lazy(Of LegalsProcessor)(AddressOf _LoadLegalsProcessor)
    End Sub

    ''' <summary>
    ''' Based on whether there's a valid connection string, either new up a processor or pass in the connection string.
    ''' </summary>
    ''' <returns></returns>
    Private Function _LoadLegalsProcessor() As LegalsProcessor
        ' Whitespace-only counts as no connection string.
        Return If(String.IsNullOrWhiteSpace(_connectionString), New LegalsProcessor(), New LegalsProcessor(_connectionString))
    End Function

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The first call to this method is what creates the processor.
    ''' </summary>
    Public Function GetSurveyNamesForDropDown() As List(Of String)
        Return _legalsProcessor.Value.GetSurveyNamesForDropDown()
    End Function

#End Region

End Class
