''' <summary>
''' The start: shows the company the database names, and signs the user on and out.
''' </summary>
Public Class Home
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If IsPostBack Then Exit Sub

        ' The Session_Start handler stores this login object for every session, so it is expected
        ' to be present here.
        Dim UserAccount As UserProfile.Login = Session("User Account")
        lnkItemQuery.Visible = UserAccount.User.AccessGranted

        If UserAccount.Check_Connectivity Then
            lblCompany.InnerText = UserAccount.Company.CompanyName
        Else
            lblCompany.InnerText = "Connection to the database failed."
        End If
    End Sub

    Private Sub btnSignOn_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSignOn.ServerClick
        Dim UserAccount As UserProfile.Login = Session("User Account")

        Try
            ' A false result leaves the link unchanged and shows nothing. Only an exception
            ' reaches the user, as its message passed with txtUser.
            If UserAccount.SignOn(txtUser.Value, txtPassword.Value) Then
                'Every date on the pages follows the user's format.
                gDate_Format = UserAccount.User.DateFormat
                lnkItemQuery.Visible = True
            End If
        Catch ex As Exception
            Msgbox(Me, txtUser, ex.Message)
        End Try
    End Sub

    Private Sub btnSignOut_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSignOut.ServerClick
        Dim UserAccount As UserProfile.Login = Session("User Account")

        ' The session keeps the same login object after logout, so a later sign-on on this page
        ' reuses it.
        UserAccount.System_Logout()
        lnkItemQuery.Visible = False
    End Sub

End Class
