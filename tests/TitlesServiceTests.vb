''' <summary>
''' Checks TitlesService lien queries and lien release against seeded titles and liens. Each test
''' builds its own database, so the release test's writes never reach the query tests. The release
''' test reads its results back through GetTitlesWithUnreleasedLiensByDocumentNumber and GetLiens.
''' </summary>
Public Class TitlesServiceTests

    ''' <summary>
    ''' Document 50 carries liens on both titles, one of which (lien 5) is already released, so a
    ''' lookup by document must also filter on is_released.
    ''' </summary>
    Private Const _liens As String = "INSERT INTO titles VALUES (1, 'T-100'), (2, 'T-200');" &
        "INSERT INTO liens (lien_id, title_id, document_id, holder_name, is_released) VALUES " &
        "(1, 1, 50, 'First Bank', 0), (2, 1, 51, 'Credit Union', 1), (3, 2, 50, 'Auto Loans', 0), (4, 2, 52, 'Second Bank', 0), (5, 2, 50, 'Old Loan', 1);"

    <Fact>
    Public Sub GetLiensGivesTheTitlesLiensWithHolderAndRelease()
        Dim liens = New TitlesService(TestDatabase.Create(_liens)).GetLiens(New LienCriteria With {.TitleId = 1})
        Assert.Equal({"First Bank", "Credit Union"}, liens.Select(Function(lien) lien.HolderName))
        ' The is_released values 0 and 1 come back as False and True, in lien id order.
        Assert.Equal({False, True}, liens.Select(Function(lien) lien.IsReleased))
    End Sub

    <Fact>
    Public Sub TitlesWithUnreleasedLiensOfADocumentLeaveReleasedLiensOut()
        Dim titles = New TitlesService(TestDatabase.Create(_liens)).GetTitlesWithUnreleasedLiensByDocumentNumber(New TitleLienCriteria With {.DocumentId = 50})
        ' Lien 5 also belongs to document 50 but is released, so only liens 1 and 3 remain, each
        ' paired with its title number.
        Assert.Equal({"T-100 1 First Bank", "T-200 3 Auto Loans"}, titles.Select(Function(title) $"{title.TitleNumber} {title.Lien.LienId} {title.Lien.HolderName}"))
    End Sub

    <Fact>
    Public Sub TerminateAndReleaseLiensReleasesOnlyTheGivenLiensInOneTransaction()
        Dim service As New TitlesService(TestDatabase.Create(_liens))
        ' Kept as a lambda so that each call queries the database afresh.
        Dim unreleased = Function() service.GetTitlesWithUnreleasedLiensByDocumentNumber(New TitleLienCriteria With {.DocumentId = 50}).Count

        ' The Nothing entry makes the call fail. The count still being 2 afterwards shows that
        ' lien 1, listed before it, was not released either, so the whole batch is rolled back.
        Assert.ThrowsAny(Of Exception)(Sub() service.TerminateAndReleaseLiens(New LienTerminationArguments With {.TerminationDocumentId = 90, .Liens = New List(Of Lien) From {New Lien With {.LienId = 1}, Nothing}}))
        Assert.Equal(2, unreleased())

        service.TerminateAndReleaseLiens(New LienTerminationArguments With {.TerminationDocumentId = 90, .Liens = New List(Of Lien) From {New Lien With {.LienId = 1}, New Lien With {.LienId = 3}}})
        Assert.Equal(0, unreleased())
        Dim liens = service.GetLiens(New LienCriteria With {.TitleId = 2})
        ' Only lien 3 gets termination document 90. Lien 4 stays unreleased, and lien 5, released
        ' in the seed data, has no termination document, so it prints as nothing.
        Assert.Equal({"3 True 90", "4 False ", "5 True "}, liens.Select(Function(lien) $"{lien.LienId} {lien.IsReleased} {lien.TerminationDocumentId}"))
    End Sub

End Class
