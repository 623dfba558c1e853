Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web

' A browser's requests to the site that bash run.sh test started (CAREDESK_URL): it keeps the session cookie,
' and a postback sends every field of the last page as a browser does, with the fields given changed.
Public Class Browser
    Public Const Prefix As String = "ctl00$DoctorContentPlaceHolder$"
    Public Const PageUrl As String = "/CareDesk/PatientSearch.aspx"
    Private ReadOnly _client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    Public Page As String
    Public Url As String

    Public Sub New(Optional ByVal sUserCode As String = Nothing)
        _client.BaseAddress = New Uri(Environment.GetEnvironmentVariable("CAREDESK_URL"))
        If sUserCode IsNot Nothing Then
            [Get]("/SignIn.aspx?UserCode=" & sUserCode & "&UserName=Tester&HoCode=H1&DoCode=")
        End If
    End Sub

    Public Function [Get](ByVal sUrl As String) As String
        Return Load(_client.GetAsync(sUrl).Result)
    End Function

    Private Function Load(ByVal response As HttpResponseMessage) As String
        Page = response.Content.ReadAsStringAsync().Result
        Url = response.RequestMessage.RequestUri.PathAndQuery
        Return Page
    End Function

    ''' <summary>The fields that a browser posts from the page: inputs (checked boxes and radios only) and selects.</summary>
    Public Function Fields() As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Page, "<input ([^>]*)>")
            Dim attrs As Dictionary(Of String, String) = Regex.Matches(m.Groups(1).Value, "(\w+)=""([^""]*)""").Cast(Of Match).
                ToDictionary(Function(a) a.Groups(1).Value, Function(a) HttpUtility.HtmlDecode(a.Groups(2).Value))
            Dim sType As String = If(attrs.ContainsKey("type"), attrs("type"), "text")
            If Not attrs.ContainsKey("name") OrElse sType = "button" Then Continue For
            If (sType = "radio" OrElse sType = "checkbox") AndAlso Not attrs.ContainsKey("checked") Then Continue For
            form(attrs("name")) = If(attrs.ContainsKey("value"), attrs("value"), If(sType = "checkbox", "on", ""))
        Next
        For Each m As Match In Regex.Matches(Page, "<select name=""([^""]+)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim selected As Match = Regex.Match(m.Groups(2).Value, "selected=""selected"" value=""([^""]*)""")
            form(m.Groups(1).Value) = If(selected.Success, selected, Regex.Match(m.Groups(2).Value, "value=""([^""]*)""")).Groups(1).Value
        Next
        Return form
    End Function

    ''' <summary>Posts the page back to the control named (a button or a grid's pager); a field set to Nothing is left out.</summary>
    Public Function Post(ByVal sTarget As String, ByVal ParamArray changes() As String) As String
        Dim form As Dictionary(Of String, String) = Fields()
        form("__EVENTTARGET") = Prefix & sTarget
        For i As Integer = 0 To changes.Length - 1 Step 2
            Dim sName As String = If(changes(i) = "OptOP" OrElse changes(i).StartsWith("__"), changes(i), Prefix & changes(i))
            If changes(i + 1) Is Nothing Then form.Remove(sName) Else form(sName) = changes(i + 1)
        Next
        Return Load(_client.PostAsync(Url, New FormUrlEncodedContent(form)).Result)
    End Function

    ''' <summary>The patient numbers in a grid's rows.</summary>
    Public Function GridPatients(ByVal sGrid As String) As String()
        Dim m As Match = Regex.Match(Page, "<table[^>]*id=""" & sGrid & """.*?</table>", RegexOptions.Singleline)
        Return Regex.Matches(m.Value, "<tr>\s*<td[^>]*>(HN\d+)</td>").Cast(Of Match).Select(Function(r) r.Groups(1).Value).ToArray()
    End Function
End Class
