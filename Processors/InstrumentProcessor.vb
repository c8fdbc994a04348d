''' <summary>
''' An instrument type chooses at most one report definition for each report type; each choice
''' is one of its instrument forms.
''' </summary>
Public Class InstrumentProcessor
    Inherits ProcessorBase

    ''' <summary>
    ''' This is the shared head of both form queries. It ends in a space so a WHERE clause can be
    ''' appended directly, and its inner join drops any link whose report definition row is missing.
    ''' </summary>
    Private Const _formsSql As String = "SELECT c.instrument_type_id, c.report_type, c.report_definition_id, d.name FROM instrument_type_report_definitions c " &
                                        "JOIN report_definitions d ON d.report_definition_id = c.report_definition_id "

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
    ''' Only d.* is selected, so ReportType comes from the definition's own report_type column, not
    ''' the link's.
    ''' </summary>
    Public Function GetReportDefinitionsForInstrumentType(instrumentTypeId As Integer) As List(Of ReportDefinition)
        Return Query("SELECT d.* FROM report_definitions d JOIN instrument_type_report_definitions c ON c.report_definition_id = d.report_definition_id " &
                     "WHERE c.instrument_type_id = @instrumentTypeId ORDER BY d.name",
                     Function(row) New ReportDefinition With {.ReportDefinitionId = row("report_definition_id"), .Name = row("name"), .ReportType = row("report_type")},
                     "@instrumentTypeId", instrumentTypeId)
    End Function

    ''' <summary>
    ''' The chosen definition's id, or 0 when none is chosen.
    ''' </summary>
    Public Function GetReportDefinitionIdForInstrumentTypeAndReportType(instrumentTypeId As Integer, reportType As ReportTypes) As Integer
        ' When no row matches, Scalar returns Nothing, which becomes 0 in the Integer return.
        Return Scalar("SELECT report_definition_id FROM instrument_type_report_definitions WHERE instrument_type_id = @instrumentTypeId AND report_type = @reportType",
                      "@instrumentTypeId", instrumentTypeId, "@reportType", reportType)
    End Function

    Public Function GetInstrumentFormsForInstrumentType(instrumentTypeId As Integer) As List(Of InstrumentForm)
        ' Results are ordered by report type, so a caller sees one form per report type when each
        ' pair holds a single choice.
        Return Query(_formsSql & "WHERE c.instrument_type_id = @instrumentTypeId ORDER BY c.report_type", AddressOf _MapInstrumentForm,
                     "@instrumentTypeId", instrumentTypeId)
    End Function

    Public Function GetInstrumentFormsForInstrumentAndReportType(instrumentTypes As List(Of Integer), reportType As ReportTypes) As List(Of InstrumentForm)
        ' An instrument type with no form of this report type is simply absent, so the result can
        ' be shorter than the list passed in; an empty list gives an empty result.
        Return Query(_formsSql & "WHERE c.instrument_type_id IN (SELECT value FROM json_each(@ids)) AND c.report_type = @reportType ORDER BY c.instrument_type_id",
                     AddressOf _MapInstrumentForm, "@ids", instrumentTypes, "@reportType", reportType)
    End Function

    ''' <summary>
    ''' COUNT always yields a row, so an unknown id gives 0 and therefore False.
    ''' </summary>
    Public Function IsInstrumentDocumentType(instrumentTypeId As Integer) As Boolean
        Return Scalar("SELECT COUNT(*) FROM instrument_types WHERE instrument_type_id = @instrumentTypeId AND is_document_type = 1",
                      "@instrumentTypeId", instrumentTypeId) > 0
    End Function

    ''' <summary>
    ''' Stores the choice; Nothing clears it.
    ''' </summary>
    Public Sub UpdateInstrumentTypeReportDefinition(instrumentTypeId As Integer, reportType As ReportTypes, reportDefinitionId As Integer?)
        ' A value saves the choice, while Nothing removes the pair's row rather than storing NULL.
        If reportDefinitionId.HasValue Then
            ' REPLACE overwrites an earlier choice for the same pair only when the table's unique
            ' key covers instrument type and report type.
            Execute("INSERT OR REPLACE INTO instrument_type_report_definitions (instrument_type_id, report_type, report_definition_id) VALUES (@instrumentTypeId, @reportType, @reportDefinitionId)",
                    "@instrumentTypeId", instrumentTypeId, "@reportType", reportType, "@reportDefinitionId", reportDefinitionId)
        Else
            ' Deleting a pair that has no choice changes nothing and raises no error.
            Execute("DELETE FROM instrument_type_report_definitions WHERE instrument_type_id = @instrumentTypeId AND report_type = @reportType",
                    "@instrumentTypeId", instrumentTypeId, "@reportType", reportType)
        End If
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' The keys must match the column names in _formsSql; the row dictionary ignores case, but a
    ''' renamed column throws KeyNotFoundException here.
    ''' </summary>
    Private Function _MapInstrumentForm(row As Dictionary(Of String, Object)) As InstrumentForm
        Return New InstrumentForm With {.InstrumentTypeId = row("instrument_type_id"), .ReportType = row("report_type"), .ReportDefinitionId = row("report_definition_id"), .Name = row("name")}
    End Function

#End Region

End Class
