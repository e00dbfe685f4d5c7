Imports Xunit

Public Class AuthorizationTests
    <Fact>
    Public Sub ApprovesAnotherUserWithConfirmedPassword()
        ' Authorised takes an authoriser, a password and its confirmation, and the entry's maker;
        ' this one passes because both passwords match and the authoriser differs from the maker.
        Assert.True(New Authorization().Authorised("BOSS", "secret", "secret", "CLERK"))
    End Sub

    <Fact>
    Public Sub RefusesMakerAuthorisingHisOwnEntry()
        Assert.False(New Authorization().Authorised("CLERK", "secret", "secret", "CLERK"))
    End Sub

    <Fact>
    Public Sub RefusesConfirmationThatDiffers()
        Assert.False(New Authorization().Authorised("BOSS", "secret", "secrets", "CLERK"))
    End Sub
End Class
