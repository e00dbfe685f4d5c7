Imports System.Web
Imports System.Web.UI

''' <summary>
''' Browser-side actions for the wrappers in modPublic, each registered as a start-up script of
''' the page. With no page given the page of the current request is used; with no request there
''' is nothing to show it on. Messages arrive already escaped for a quoted script string.
''' </summary>
Public Class ClientScripts

    Public Shared Sub setFocus(ByVal pg As Page, ByVal pgElement As Control)
        setFocus(pg, "Form1", pgElement)
    End Sub
    Public Shared Sub setFocus(ByVal pg As Page, ByVal pgName As String, ByVal pgElement As Control)
        Register(pg, Element(pgName, pgElement) & ".focus();")
    End Sub

    Public Shared Sub MsgBox(ByVal pg As Page, ByVal pgElement As Control, ByVal Msg As String)
        MsgBox(pg, "Form1", pgElement, Msg)
    End Sub
    Public Shared Sub MsgBox(ByVal pg As Page, ByVal pgName As String, ByVal pgElement As Control, ByVal Msg As String)
        Dim script As String = "alert('" & Msg & "');"
        If pgElement IsNot Nothing Then script &= Element(pgName, pgElement) & ".focus();"
        Register(pg, script)
    End Sub

    Public Shared Function NewSite(ByVal pg As Page, ByVal URL As String) As Boolean
        Return Register(pg, "window.open('" & URL & "');")
    End Function
    Public Shared Sub LogoutExit(ByVal pg As Page, ByVal URL As String)
        Register(pg, "window.location.href = '" & URL & "';")
    End Sub
    Public Shared Sub LogoutClose(ByVal pg As Page)
        Register(pg, "window.close();")
    End Sub

    ''' <summary>Asks the question; with an element given, OK clicks it.</summary>
    Public Shared Function Confirm(ByVal pg As Page, ByVal Msg As String) As Boolean
        Return Register(pg, "confirm('" & Msg & "');")
    End Function
    Public Shared Function Confirm(ByVal pg As Page, ByVal pgElement As Control, ByVal Msg As String) As Boolean
        Return Confirm(pg, "Form1", pgElement, Msg)
    End Function
    Public Shared Function Confirm(ByVal pg As Page, ByVal pgName As String, ByVal pgElement As Control, ByVal Msg As String) As Boolean
        Return Register(pg, "if (confirm('" & Msg & "')) " & Element(pgName, pgElement) & ".click();")
    End Function

    Private Shared Function Element(ByVal pgName As String, ByVal pgElement As Control) As String
        Return "document.forms['" & pgName & "'].elements['" & pgElement.UniqueID & "']"
    End Function

    Private Shared Function Register(ByVal pg As Page, ByVal script As String) As Boolean
        If pg Is Nothing AndAlso HttpContext.Current IsNot Nothing Then pg = TryCast(HttpContext.Current.Handler, Page)
        If pg Is Nothing Then Return False
        pg.ClientScript.RegisterStartupScript(GetType(ClientScripts), script, script, True)
        Return True
    End Function
End Class
