Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' Drives the running site as a browser does: keeps the session cookie, and posts back the last
''' page's form fields with __EVENTTARGET and __EVENTARGUMENT set.
''' </summary>
Public Class Browser
    Private Shared ReadOnly Site As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("WMSPDA_PORT"), "8080") & "/"
    Private ReadOnly Cookies As New CookieContainer
    Public Page As String = ""

    Public Function Open(ByVal url As String) As String
        Using client As New WebClient
            client.Headers(HttpRequestHeader.Cookie) = Cookies.GetCookieHeader(New Uri(Site))
            Page = client.DownloadString(Site & url)
            Keep(client)
        End Using
        Return Page
    End Function

    ''' <summary>Posts back to url as a click on target would; values override the form's fields.</summary>
    Public Function PostBack(ByVal url As String, ByVal target As String, Optional ByVal argument As String = "",
                             Optional ByVal values As Dictionary(Of String, String) = Nothing) As String
        Dim form As New Specialized.NameValueCollection
        For Each input As Match In Regex.Matches(Page, "<input [^>]*>")
            Dim name As String = Attribute(input.Value, "name")
            If name <> "" AndAlso Attribute(input.Value, "type") <> "button" Then form(name) = Attribute(input.Value, "value")
        Next
        For Each list As Match In Regex.Matches(Page, "<select name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            form(list.Groups(1).Value) = Regex.Match(list.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""").Groups(1).Value
        Next
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = argument
        If values IsNot Nothing Then
            For Each field In values
                form(field.Key) = field.Value
            Next
        End If
        Using client As New WebClient
            client.Headers(HttpRequestHeader.Cookie) = Cookies.GetCookieHeader(New Uri(Site))
            Page = Text.Encoding.UTF8.GetString(client.UploadValues(Site & url, form))
            Keep(client)
        End Using
        Return Page
    End Function

    ''' <summary>Signs TUSER on with this password through the Home page.</summary>
    Public Function SignOn(ByVal password As String) As String
        Return PostBack("Home.aspx", "btnSignOn", values:=New Dictionary(Of String, String) From {{"txtUser", "TUSER"}, {"txtPassword", password}})
    End Function

    Private Sub Keep(ByVal client As WebClient)
        Dim setCookie As String = client.ResponseHeaders(HttpResponseHeader.SetCookie)
        If setCookie IsNot Nothing Then Cookies.SetCookies(New Uri(Site), setCookie)
    End Sub

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(tag, " " & name & "=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>The value of the input with this ID on the last page.</summary>
    Public Function Value(ByVal id As String) As String
        Return Attribute(Regex.Match(Page, "<input [^>]*id=""" & id & """[^>]*>").Value, "value")
    End Function

    ''' <summary>The texts of the options of the list with this ID, and the selected one.</summary>
    Public Function Options(ByVal id As String) As String()
        Dim list As String = Regex.Match(Page, "<select [^>]*id=""" & id & """[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        Return Regex.Matches(list, "<option[^>]*>([^<]*)</option>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    Public Function Selected(ByVal id As String) As String
        Dim list As String = Regex.Match(Page, "<select [^>]*id=""" & id & """[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        Return Regex.Match(list, "<option selected=""selected"" value=""([^""]*)""").Groups(1).Value
    End Function

    ''' <summary>The cells of the grid with this ID, row by row, cells joined by "|".</summary>
    Public Function Rows(ByVal id As String) As String()
        Dim grid As String = Regex.Match(Page, "<table [^>]*id=""" & id & """[^>]*>(.*?)</table>", RegexOptions.Singleline).Groups(1).Value
        Return Regex.Matches(grid, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match)().
            Select(Function(row) String.Join("|", Regex.Matches(row.Groups(1).Value, "<td[^>]*>([^<]*)</td>").Cast(Of Match)().Select(Function(c) c.Groups(1).Value))).ToArray()
    End Function

    ''' <summary>The messages the page shows in an alert.</summary>
    Public Function Alerts() As String()
        Return Regex.Matches(Page, "alert\('(.*?)'\);").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function
End Class
