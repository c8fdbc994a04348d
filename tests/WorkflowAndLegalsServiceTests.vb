''' <summary>
''' Checks WorkflowService's current-state lookup and LegalsService's survey-name list, each against
''' its own seeded database.
''' </summary>
Public Class WorkflowAndLegalsServiceTests

    <Fact>
    Public Sub CurrentStateIsTheLatestAndNothingWithoutAny()
        Dim service As New WorkflowService(TestDatabase.Create(
            "INSERT INTO document_workflow_states (document_id, workflow_state, state_date) VALUES " &
            "(10, 'Verified', '2026-03-02'), (10, 'Recorded', '2026-03-05'), (10, 'Scanned', '2026-03-01'), (11, 'Indexed', '2026-04-01');"))
        ' The latest row is picked by state date, not insertion order: Scanned is inserted last
        ' but has the earliest date, and document 11's row is ignored.
        Dim state = service.GetDocumentCurrentState(10)
        Assert.Equal("Recorded", state.WorkflowState)
        Assert.Equal(New Date(2026, 3, 5), state.StateDate)
        ' A document with no rows gives Nothing, while a zero id throws.
        Assert.Null(service.GetDocumentCurrentState(12))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() service.GetDocumentCurrentState(0))
    End Sub

    <Fact>
    Public Sub SurveyNamesAreDistinctAndSorted()
        Dim service As New LegalsService(TestDatabase.Create(
            "INSERT INTO legals (document_id, survey_name) VALUES (1, 'Pine Ridge'), (2, 'Cedar Flats'), (3, 'Pine Ridge'), (4, NULL), (5, '');"))
        ' Duplicate names merge into one, NULL and empty names are left out, and the rest sort in
        ' ascending order.
        Assert.Equal({"Cedar Flats", "Pine Ridge"}, service.GetSurveyNamesForDropDown())
    End Sub

End Class
