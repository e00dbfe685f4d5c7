''' <summary>The application's start: every session gets its sign-on account when it starts.</summary>
Public Class Global_asax
    Inherits System.Web.HttpApplication

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        Session("User Account") = New UserProfile.Login
    End Sub

End Class
