''' <summary>
''' Reads legal descriptions: a sorted list of distinct non-blank survey names, and the legals of a
''' set of documents in document and then entry order.
''' </summary>
Public Class LegalsProcessor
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
    ''' The distinct survey names of the legals, sorted; blank names are left out.
    ''' </summary>
    Public Function GetSurveyNamesForDropDown() As List(Of String)
        ' A NULL survey_name also drops out, because trim(NULL) <> '' is NULL rather than true.
        Return Query("SELECT DISTINCT survey_name FROM legals WHERE trim(survey_name) <> '' ORDER BY survey_name",
                     Function(row) CStr(row("survey_name")))
    End Function

    Public Function GetLegalsByDocumentId(criteria As LegalsCriteria) As List(Of Legal)
        ' A DocumentIdFilter of Nothing is sent as NULL, and json_each(NULL) yields no rows, so
        ' the result is empty.
        Return Query("SELECT document_id, survey_name, description FROM legals WHERE document_id IN (SELECT value FROM json_each(@ids)) ORDER BY document_id, legal_id",
                     Function(row) New Legal With {.DocumentId = row("document_id"), .SurveyName = row("survey_name"), .Description = row("description")},
                     "@ids", criteria.DocumentIdFilter)
    End Function

#End Region

End Class
