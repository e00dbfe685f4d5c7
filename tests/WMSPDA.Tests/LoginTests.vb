Imports System.Configuration
Imports Xunit

''' <summary>Check connectivity, sign on and sign out through UserProfile.Login against the database.</summary>
Public Class LoginTests
    ''' <summary>
    ''' TUSER's profile column holds the upper-case SHA-256 hex of the user ID followed by the
    ''' password, so only "secret" matches.
    ''' </summary>
    Public Sub New()
        AddTestUser()
    End Sub

    <Fact>
    Public Sub CheckConnectivityReadsTheCompany()
        Dim account As New UserProfile.Login
        Assert.True(account.Check_Connectivity)
        ' Check_Connectivity is expected to fill Company.CompanyName from the COMPANY row of
        ' sys_config.
        Assert.Equal(Sql("SELECT cfg_description FROM sys_config WHERE cfg_code = 'COMPANY'"), account.Company.CompanyName)
    End Sub

    <Fact>
    Public Sub CheckConnectivityFailsWithoutTheDatabase()
        Dim account As New UserProfile.Login
        ' ConnectionString takes the Encrypt form of the text. An unknown DSN must make
        ' Check_Connectivity return False rather than throw.
        account.ConnectionString = Encrypt("Provider=MSDASQL; DSN=NoSuchDSN; UID=x; PWD=y")
        Assert.False(account.Check_Connectivity)
    End Sub

    <Fact>
    Public Sub SignOnGrantsAccessAndReadsTheProfile()
        Dim account As New UserProfile.Login
        Assert.True(account.SignOn("TUSER", "secret"))
        Assert.Equal("Test User", account.User.UserName)
        Assert.Equal("Test Group", account.User.GroupName)
        ' TGRP's level in user_groups is 50, which is expected to map to SuperUsers. After
        ' sign-on, the Connection's DBUser reads wms_user.
        Assert.Equal(UserProfile.AccessLevel.SuperUsers, account.User.UserAccess)
        Assert.Equal("yyyy-MM-dd", account.User.DateFormat)
        Assert.Equal("wms_user", account.Connection.DBUser)
    End Sub

    <Fact>
    Public Sub EmptyPasswordGivesTheCipherMessage()
        Dim account As New UserProfile.Login
        Dim refused = Assert.Throws(Of ConfigurationErrorsException)(Function() account.SignOn("TUSER", ""))
        Assert.Equal("Password is required.", refused.Message)
    End Sub

    <Fact>
    Public Sub WrongPasswordThrowsAndCountsTheAttempt()
        ' Counts the server sessions of the wms_login account before and after a failed sign-on,
        ' to show the attempt leaves no connection open.
        Dim connections As String = "SELECT COUNT(*) FROM information_schema.processlist WHERE user = 'wms_login'"
        Dim openBefore As String = Sql(connections)
        Dim account As New UserProfile.Login
        Dim refused = Assert.Throws(Of ConfigurationErrorsException)(Function() account.SignOn("TUSER", "guess"))
        Assert.Equal("Invalid Login/Password", refused.Message)
        ' One failed attempt counts once in Attempts and leaves AccessGranted False.
        Assert.Equal(1, account.Attempts)
        Assert.False(account.User.AccessGranted)
        Assert.Equal(openBefore, Sql(connections))
    End Sub

    <Fact>
    Public Sub LogoutRecordsTheSignOut()
        Dim account As New UserProfile.Login
        account.SignOn("TUSER", "secret")
        ' Logout returns True and clears AccessGranted.
        Assert.True(account.System_Logout())
        Assert.False(account.User.AccessGranted)
        Assert.Equal("1", Sql("SELECT COUNT(*) FROM users WHERE user_id = 'TUSER' AND last_logout IS NOT NULL"))
    End Sub
End Class
