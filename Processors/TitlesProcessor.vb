Public Class TitlesProcessor
    Inherits ProcessorBase

#Region "Constructors"

    Sub New()
        MyBase.New(DefaultConnectionString)
    End Sub

    Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The liens on the title that the criteria name.
    ''' </summary>
    Public Function GetLiens(criteria As LienCriteria) As List(Of Lien)
        Return Query("SELECT * FROM liens WHERE title_id = @titleId ORDER BY lien_id", AddressOf _MapLien, "@titleId", criteria.TitleId)
    End Function

    ''' <summary>
    ''' Each title with an unreleased lien that the document recorded, once for each such lien.
    ''' </summary>
    Public Function GetTitlesWithUnreleasedLiensByDocumentNumber(criteria As TitleLienCriteria) As List(Of TitleLien)
        Return Query("SELECT t.title_number, l.* FROM liens l JOIN titles t ON t.title_id = l.title_id " &
                     "WHERE l.document_id = @documentId AND l.is_released = 0 ORDER BY t.title_id, l.lien_id",
                     Function(row) New TitleLien With {.TitleId = row("title_id"), .TitleNumber = row("title_number"), .Lien = _MapLien(row)},
                     "@documentId", criteria.DocumentId)
    End Function

    ''' <summary>
    ''' Releases every given lien and records the terminating document, in one transaction.
    ''' </summary>
    Public Sub TerminateAndReleaseLiens(arguments As LienTerminationArguments)
        ExecuteInTransaction("UPDATE liens SET is_released = 1, termination_document_id = @terminationDocumentId WHERE lien_id = @lienId",
                             arguments.Liens.Select(Function(lien) New Object() {"@lienId", lien.LienId, "@terminationDocumentId", arguments.TerminationDocumentId}))
    End Sub

#End Region

#Region "Private Methods"

    Private Function _MapLien(row As Dictionary(Of String, Object)) As Lien
        Return New Lien With {.LienId = row("lien_id"), .TitleId = row("title_id"), .DocumentId = row("document_id"), .HolderName = row("holder_name"),
                              .IsReleased = row("is_released"), .TerminationDocumentId = If(row("termination_document_id") Is Nothing, New Integer?, CInt(row("termination_document_id")))}
    End Function

#End Region

End Class
