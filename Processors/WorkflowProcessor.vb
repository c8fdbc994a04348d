''' <summary>
''' Finds a document's current workflow state in document_workflow_states by taking its newest row.
''' </summary>
Public Class WorkflowProcessor
    Inherits ProcessorBase

#Region "Constructors"

    ''' <summary>
    ''' Uses DefaultConnectionString.
    ''' </summary>
    Sub New()
        MyBase.New(DefaultConnectionString)
    End Sub

    Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The document's latest state, or Nothing when it has none.
    ''' </summary>
    Public Function GetDocumentCurrentState(documentId As Integer) As DocumentWorkflowState
        ' Newest state_date comes first, and ties go to the highest row id, so the later-inserted
        ' row wins. LIMIT 1 plus FirstOrDefault gives Nothing when the document has no state rows.
        Return Query("SELECT document_id, workflow_state, state_date FROM document_workflow_states WHERE document_id = @documentId " &
                     "ORDER BY state_date DESC, document_workflow_state_id DESC LIMIT 1",
                     Function(row) New DocumentWorkflowState With {.DocumentId = row("document_id"), .WorkflowState = row("workflow_state"), .StateDate = row("state_date")},
                     "@documentId", documentId).FirstOrDefault()
    End Function

#End Region

End Class
