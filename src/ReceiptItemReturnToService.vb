Imports DocuProCommon.Core
Imports DocuProCommon.Entities
Imports Processors

''' <summary>
''' Service over a single receipt item return-to processor, created on first use.
''' </summary>
Public Class ReceiptItemReturnToService


#Region "Constructors"

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    Public Sub New()
        ' _connectionString has no initializer, so here it stays Nothing. IsNullOrWhiteSpace
        ' treats Nothing like empty, so the loader uses the parameterless processor.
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
    ''' Lazy ReceiptItemReturnToProcessor processor.
    ''' </summary>
    Private _receiptItemReturnToProcessor As Lazy(Of ReceiptItemReturnToProcessor)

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
        _receiptItemReturnToProcessor = New Lazy(Of ReceiptItemReturnToProcessor)(AddressOf _LoadReceiptItemReturnToProcessor)
    End Sub

    ''' <summary>
    ''' Based on whether there's a valid connection string, either new up a processor or pass in the connection string.
    ''' </summary>
    ''' <returns></returns>
    Private Function _LoadReceiptItemReturnToProcessor() As ReceiptItemReturnToProcessor
        ' Whitespace-only counts as no connection string.
        Return If(String.IsNullOrWhiteSpace(_connectionString), New ReceiptItemReturnToProcessor(), New ReceiptItemReturnToProcessor(_connectionString))
    End Function

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Adds a ReceiptItemReturnToEntity.
    ''' </summary>
    ''' <param name="returnEntity"></param>
    Public Function AddReceiptItemReturnTo(ByVal returnEntity As ReceiptItemReturnToEntity) As Integer
        ' Returns the processor's Integer result unchanged.
        Return _receiptItemReturnToProcessor.Value.AddReceiptItemReturnTo(returnEntity)
    End Function


    ''' <summary>
    ''' Looks up by receipt item id, not by an id of the return-to record.
    ''' </summary>
    Public Function GetByReceiptItemId(ByVal receiptItemId As Integer) As ReceiptItemReturnToEntity
        Return _receiptItemReturnToProcessor.Value.GetByReceiptItemId(receiptItemId)
    End Function

    ''' <summary>
    ''' Updates a ReceiptItemReturnToEntity.
    ''' </summary>
    ''' <param name="returnEntity"></param>
    Public Sub UpdateReceiptItemReturnTo(ByVal returnEntity As ReceiptItemReturnToEntity)
        _receiptItemReturnToProcessor.Value.UpdateReceiptItemReturnTo(returnEntity)
    End Sub

    ''' <summary>
    ''' Deletes a ReceiptItemReturnToEntity
    ''' </summary>
    ''' <param name="receiptItemId"></param>
    Public Sub DeleteReceiptItemReturnTo(ByVal receiptItemId As Integer)
        ' Delete is also keyed by receipt item id.
        _receiptItemReturnToProcessor.Value.DeleteReceiptItemReturnTo(receiptItemId)
    End Sub

#End Region

End Class
