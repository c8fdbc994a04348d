''' <summary>
''' A related_documents row says that document_id relates to related_document_id.
''' </summary>
Public Class RelatedDocumentProcessor
    Inherits ProcessorBase

#Region "Constructors"

    ''' <summary>
    ''' The parameterless constructor connects through the base class's DefaultConnectionString,
    ''' while the other lets a caller point this processor at any database.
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
    ''' The documents that the given documents relate to.
    ''' </summary>
    Public Function GetRelatedToDocumentsByDocumentId(documentIds As List(Of Int32)) As List(Of RelatedDocument)
        ' Matches the given ids against document_id and returns the other end of each row
        ' (related_document_id) along with that document's number.
        Return _GetRelatedDocuments("document_id", "related_document_id", documentIds)
    End Function

    ''' <summary>
    ''' The documents that relate to the given documents.
    ''' </summary>
    Public Function GetRelatedFromDocumentsByDocumentId(documentIds As List(Of Int32)) As List(Of RelatedDocument)
        ' Runs the same query with the columns swapped, so DocumentId is the given document and
        ' RelatedDocumentId is the document that points at it. For a row (5, 9), asking with {9}
        ' yields DocumentId 9 and RelatedDocumentId 5.
        Return _GetRelatedDocuments("related_document_id", "document_id", documentIds)
    End Function

#End Region

#Region "Private Methods"

    Private Function _GetRelatedDocuments(documentColumn As String, relatedColumn As String, documentIds As List(Of Int32)) As List(Of RelatedDocument)
        ' The LEFT JOIN keeps a relation whose related document row is missing; its document
        ' number then comes back null.
        Return Query($"SELECT r.{documentColumn} AS document_id, r.{relatedColumn} AS related_id, d.document_number FROM related_documents r " &
                     $"LEFT JOIN documents d ON d.document_id = r.{relatedColumn} WHERE r.{documentColumn} IN (SELECT value FROM json_each(@ids)) ORDER BY 1, 2",
                     Function(row) New RelatedDocument With {.DocumentId = row("document_id"), .RelatedDocumentId = row("related_id"), .RelatedDocumentNumber = row("document_number")},
                     "@ids", documentIds)
    End Function

#End Region

End Class
