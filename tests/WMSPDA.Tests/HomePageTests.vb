Imports Xunit

''' <summary>The Home page over HTTP: check connectivity, sign on and sign out.</summary>
Public Class HomePageTests
    Private ReadOnly User As New Browser

    ''' <summary>
    ''' Each test starts from a freshly inserted TUSER and a first GET of Home.aspx, so PostBack has
    ''' that page's form fields to send back.
    ''' </summary>
    Public Sub New()
        AddTestUser()
        User.Open("Home.aspx")
    End Sub

    <Fact>
    Public Sub FirstLoadShowsTheCompany()
        ' The company text is read from sys_config when the test runs and is expected as the
        ' content of an h3 heading.
        Assert.Contains(">" & Sql("SELECT cfg_description FROM sys_config WHERE cfg_code = 'COMPANY'") & "</h3>", User.Page)
    End Sub

    <Fact>
    Public Sub SignOnLinksToItemQuery()
        Assert.Contains("href=""Item_Query.aspx""", User.SignOn("secret"))
        Assert.Empty(User.Alerts())
    End Sub

    <Fact>
    Public Sub EmptyPasswordShowsTheCipherMessage()
        Assert.DoesNotContain("Item_Query.aspx", User.SignOn(""))
        ' The page shows the same text that Login.SignOn throws for an empty password in
        ' LoginTests.
        Assert.Equal({"Password is required."}, User.Alerts())
    End Sub

    <Fact>
    Public Sub WrongPasswordShowsInvalidLogin()
        Assert.DoesNotContain("Item_Query.aspx", User.SignOn("guess"))
        Assert.Equal({"Invalid Login/Password"}, User.Alerts())
    End Sub

    <Fact>
    Public Sub SignOutRecordsIt()
        User.SignOn("secret")
        Assert.DoesNotContain("Item_Query.aspx", User.PostBack("Home.aspx", "btnSignOut"))
        ' Sign-out is seen only as last_logout becoming non-null, a column the fresh row from
        ' AddTestUser does not set.
        Assert.Equal("1", Sql("SELECT COUNT(*) FROM users WHERE user_id = 'TUSER' AND last_logout IS NOT NULL"))
    End Sub
End Class
