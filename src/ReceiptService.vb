Imports DocuProCommon.Core
Imports DocuProCommon.Entities
Imports DocuProCommon.ExportClasses.FeeStructures
Imports Processors

''' <summary>
''' Service over a single receipt processor, created on first use.
''' </summary>
Public Class ReceiptService


#Region "Constructors"

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    Public Sub New()
        ' _connectionString has no initializer and stays Nothing here. The loader then uses
        ' the parameterless processor.
        _InitializeProcessors()
    End Sub

    ''' <summary>
    ''' Overloaded constructor, used to handle different database connections.
    ''' </summary>
    ''' <param name="connectionString"></param>
    Public Sub New(ByVal connectionString As String)
        ' Null or whitespace here gives the same processor as the default constructor.
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub

#End Region

#Region "Variables"

    ''' <summary>
    ''' Lazy ReceiptProcessor processor.
    ''' </summary>
    Private _receiptProcessor As Lazy(Of ReceiptProcessor)

    ''' <summary>
    ''' The database connection to pass into the processor(s).
    ''' </summary>
    Private ReadOnly _connectionString As String

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Initialize the processors to be used in the service.
    ''' </summary>
    Private Sub _InitializeProcessors()
        ' The factory runs once, on the first Value read. A failure in it is cached and
        ' rethrown on every later access.
        _receiptProcessor = New Lazy(Of ReceiptProcessor)(AddressOf _LoadReceiptProcessor)
    End Sub

    ''' <summary>
    ''' Based on whether there's a valid connection string, either new up a processor or pass in the connection string.
    ''' </summary>
    ''' <returns></returns>
    Private Function _LoadReceiptProcessor() As ReceiptProcessor
        ' Whitespace-only counts as no connection string.
        Return If(String.IsNullOrWhiteSpace(_connectionString), New ReceiptProcessor(), New ReceiptProcessor(_connectionString))
    End Function

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Adds FeeStructureEntities.
    ''' </summary>
    ''' <param name="feeStructureEntities"></param>
    Public Sub AddFeeStructureEntities(ByVal feeStructureEntities As List(Of FeeStructureEntity))
        _receiptProcessor.Value.AddFeeStructureEntities(feeStructureEntities)
    End Sub


    ''' <summary>
    ''' The list is passed through unchecked.
    ''' </summary>
    Public Sub AddMissingFeeInputsFromFeeStructureImport(ByVal feeInputsToAdd As List(Of FeeInput))
        _receiptProcessor.Value.AddMissingFeeInputsFromFeeStructureImport(feeInputsToAdd)
    End Sub

    ''' <summary>
    ''' Takes a single Char code, while GetUnmatchedFeeInputs takes codes as strings.
    ''' </summary>
    Public Function ConvertFeeInputCodeToName(ByVal feeInputCode As Char) As String
        Return _receiptProcessor.Value.ConvertFeeInputCodeToName(feeInputCode)
    End Function

    ''' <summary>
    ''' Inputs and structures come from two separate processor calls that share the same id
    ''' list.
    ''' </summary>
    Public Function GetFeeInputSetupDataForExport(ByVal feeStructureIds As List(Of Integer)) As FeeSetupExport
        Dim setupExport As New FeeSetupExport
        setupExport.FeeInputs = _receiptProcessor.Value.GetFeeInputsForExport(feeStructureIds)
        setupExport.FeeStructures = _receiptProcessor.Value.GetFeeStructuresForExport(feeStructureIds)
        Return setupExport
    End Function

    ''' <summary>
    ''' Names are passed through as given. Any matching rules belong to the processor.
    ''' </summary>
    Public Function GetMatchingFeeStructures(ByVal feeStructureNamesToFind As List(Of String)) As List(Of String)
        Return _receiptProcessor.Value.GetMatchingFeeStructures(feeStructureNamesToFind)
    End Function

    ''' <summary>
    ''' Codes are passed through as given, and the result is the processor's list.
    ''' </summary>
    Public Function GetUnmatchedFeeInputs(ByVal feeInputCodesToCheck As List(Of String)) As List(Of String)
        Return _receiptProcessor.Value.GetUnmatchedFeeInputs(feeInputCodesToCheck)
    End Function

#End Region

End Class
