Option Strict On
Option Explicit On

Partial Public Class Home

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected WithEvents lblCompany As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents txtUser As Global.System.Web.UI.HtmlControls.HtmlInputText

    Protected WithEvents txtPassword As Global.System.Web.UI.HtmlControls.HtmlInputPassword

    Protected WithEvents btnSignOn As Global.System.Web.UI.HtmlControls.HtmlInputButton

    Protected WithEvents btnSignOut As Global.System.Web.UI.HtmlControls.HtmlInputButton

    Protected WithEvents lnkItemQuery As Global.System.Web.UI.HtmlControls.HtmlAnchor
End Class
