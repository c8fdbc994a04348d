' Looks up a document's current workflow state by checking the id and delegating to a
' WorkflowProcessor that is created on first use.
Imports DocuProCommon.Core
Imports DocumentWorkflowState = DocuProCommon.POCO.DocumentWorkflowState

Public Class WorkflowService


    Private _workflowProcessor As Lazy(Of Processors.WorkflowProcessor)
    Private ReadOnly _connectionString As String = String.Empty


#Region "Constructors"
    Public Sub New()
        _InitializeProcessors()
    End Sub


    Public Sub New(connectionString As String)
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub

#End Region

#Region "PrivateMethods"
    Private Sub _InitializeProcessors()
        ' Nothing is built until GetDocumentCurrentState first reads Value, and both constructors
        ' set _connectionString before this runs.
        _workflowProcessor = New Lazy(Of Processors.WorkflowProcessor)(Function() _LoadWorkflowProcessor())

    End Sub

    Private Function _LoadWorkflowProcessor() As Processors.WorkflowProcessor
        ' Null, empty or whitespace strings, including the parameterless constructor's default,
        ' use the processor's default constructor.
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return New Processors.WorkflowProcessor
        Else
            Return New Processors.WorkflowProcessor(_connectionString)
        End If
    End Function

#End Region

#Region "Public Methods"

    Public Function GetDocumentCurrentState(documentId As Integer) As DocumentWorkflowState
        ' The id is converted to text because this check takes a string.
        Argument.IsNumericStringNotNullAndGreaterThanZero(CStr(documentId), "documentId")
        Return _workflowProcessor.Value.GetDocumentCurrentState(documentId)
    End Function


#End Region


End Class
