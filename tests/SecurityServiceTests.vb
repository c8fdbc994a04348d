''' <summary>
''' Checks SecurityService sign-in and permission checks against two seeded users whose stored
''' password values are identical, so the two differ only in that ann alone holds the view_res key.
''' </summary>
Public Class SecurityServiceTests

    ''' <summary>
    ''' ann's password is "s3cret!", stored encrypted.
    ''' </summary>
    Private Const _users As String = "INSERT INTO users VALUES (1, 'ann', 'OC7iptKNUs0ItFJZMTFA7x6We7V7YgsD/f03Oih5prg='), (2, 'bob', 'OC7iptKNUs0ItFJZMTFA7x6We7V7YgsD/f03Oih5prg=');" &
                                     "INSERT INTO user_security_keys VALUES (1, 'view_res');"

    <Fact>
    Public Sub IsValidUserNeedsAKnownUserWithItsPassword()
        Dim service As New SecurityService(TestDatabase.Create(_users))
        Assert.True(service.IsValidUser("ann", "s3cret!"))
        Assert.False(service.IsValidUser("ann", "S3cret!"))
        Assert.False(service.IsValidUser("carl", "s3cret!"))
        ' Password matching is case sensitive, an unknown user gives False, and an empty password
        ' throws ArgumentException instead of returning False.
        Assert.Throws(Of ArgumentException)(Sub() service.IsValidUser("ann", ""))
    End Sub

    <Fact>
    Public Sub IsUserAuthorizedNeedsTheUserToHoldTheKey()
        Dim service As New SecurityService(TestDatabase.Create(_users))
        Assert.True(service.IsUserAuthorized("ann", "view_res"))
        ' bob has the same password but lacks the key, and a key nobody holds gives False even for
        ' ann.
        Assert.False(service.IsUserAuthorized("bob", "view_res"))
        Assert.False(service.IsUserAuthorized("ann", "view_nonvalidated"))
    End Sub

End Class
