' Stand-in for the AjaxControlToolkit controls that Item_Query declares, which no registry here
' serves: a script manager that renders nothing, and tabs drawn as server postbacks.
Imports System.Web.UI

''' <summary>Declared by the page; no partial rendering is used, so it renders nothing.</summary>
Public Class ToolkitScriptManager
    Inherits Control

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
    End Sub
End Class

''' <summary>One tab: its child controls are the page's own controls written inside it.</summary>
<ParseChildren(False), PersistChildren(True)>
Public Class TabPanel
    Inherits Control

    Public Property HeaderText As String
        Get
            Return CStr(ViewState("HeaderText"))
        End Get
        Set(ByVal value As String)
            ViewState("HeaderText") = value
        End Set
    End Property
End Class

''' <summary>
''' Holds the TabPanels. A header per panel posts back with its index; only the active panel's
''' content is rendered. A click on another header raises ActiveTabChanged.
''' </summary>
<ParseChildren(False), PersistChildren(True)>
Public Class TabContainer
    Inherits Control
    Implements IPostBackEventHandler

    Public Event ActiveTabChanged As EventHandler

    Public Property ActiveTabIndex As Integer
        Get
            Dim index As Object = ViewState("ActiveTabIndex")
            If index Is Nothing Then Return 0
            Return CInt(index)
        End Get
        Set(ByVal value As Integer)
            ViewState("ActiveTabIndex") = value
        End Set
    End Property

    Public Property ActiveTab As TabPanel
        Get
            Dim panels As List(Of TabPanel) = Tabs()
            If ActiveTabIndex < 0 OrElse ActiveTabIndex >= panels.Count Then Return Nothing
            Return panels(ActiveTabIndex)
        End Get
        Set(ByVal value As TabPanel)
            ActiveTabIndex = Tabs().IndexOf(value)
        End Set
    End Property

    Private Function Tabs() As List(Of TabPanel)
        Return Controls.OfType(Of TabPanel)().ToList()
    End Function

    Protected Overrides Sub AddParsedSubObject(ByVal obj As Object)
        If TypeOf obj Is TabPanel Then MyBase.AddParsedSubObject(obj)
    End Sub

    Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        Dim index As Integer = CInt(eventArgument)
        If index = ActiveTabIndex Then Exit Sub
        ActiveTabIndex = index
        RaiseEvent ActiveTabChanged(Me, EventArgs.Empty)
    End Sub

    ' Inactive panels are hidden before they pre-render, so the inputs that are not sent to the
    ' browser take no part in the next postback.
    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        MyBase.OnPreRender(e)
        Dim panels As List(Of TabPanel) = Tabs()
        For index As Integer = 0 To panels.Count - 1
            panels(index).Visible = (index = ActiveTabIndex)
        Next
    End Sub

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        Dim panels As List(Of TabPanel) = Tabs()
        writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID)
        writer.RenderBeginTag(HtmlTextWriterTag.Div)
        writer.AddAttribute(HtmlTextWriterAttribute.Class, "tabs_header")
        writer.RenderBeginTag(HtmlTextWriterTag.Div)
        For index As Integer = 0 To panels.Count - 1
            If index = ActiveTabIndex Then
                writer.AddAttribute(HtmlTextWriterAttribute.Class, "tabs_active")
            Else
                writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.ClientScript.GetPostBackClientHyperlink(Me, index.ToString()))
            End If
            writer.RenderBeginTag(HtmlTextWriterTag.A)
            writer.WriteEncodedText(panels(index).HeaderText)
            writer.RenderEndTag()
        Next
        writer.RenderEndTag()
        writer.AddAttribute(HtmlTextWriterAttribute.Class, "tabs_body")
        writer.RenderBeginTag(HtmlTextWriterTag.Div)
        RenderChildren(writer)
        writer.RenderEndTag()
        writer.RenderEndTag()
    End Sub
End Class
