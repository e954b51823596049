Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Script.Serialization

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A browser's session on the running site (SITE_URL, else http://127.0.0.1:8080)</summary>
Public Class Site
    Public Const PageUrl As String = "/Radiology/RadiologyResultStatus.aspx"
    Public Const Prefix As String = "ctl00$ContentPlaceHolder1$"
    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080")
    Private ReadOnly client As HttpClient
    Private lastUrl As Uri
    Public Html As String

    Public Sub New()
        client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(BaseUrl)}
    End Sub

    ''' <summary>Opens the page, signing in as the user on the way, as the sign-in page returns to it</summary>
    Public Shared Function SignIn(Optional user As String = "ADMIN", Optional query As String = "?DoCode=1") As Site
        Dim s As New Site
        s.Open(query)
        s.Post(s.Fields(), {"txtUser", user}, {"btnSignIn", "Sign in"})
        Return s
    End Function

    Public Function Open(query As String) As HttpResponseMessage
        Return Read(client.GetAsync(PageUrl & query).Result)
    End Function

    Private Function Read(response As HttpResponseMessage) As HttpResponseMessage
        lastUrl = response.RequestMessage.RequestUri
        Html = response.Content.ReadAsStringAsync().Result
        Return response
    End Function

    ''' <summary>The fields that a browser posts from the form as it stands</summary>
    Public Function Fields() As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)
        For Each tag As Match In Regex.Matches(Html, "<input\b[^>]*>")
            Dim name As String = Attr(tag.Value, "name"), type As String = Attr(tag.Value, "type")
            If name Is Nothing OrElse type = "button" OrElse type = "submit" OrElse (type = "checkbox" AndAlso Not tag.Value.Contains("checked")) Then Continue For
            values(name) = If(type = "checkbox", "on", HttpUtility.HtmlDecode(If(Attr(tag.Value, "value"), "")))
        Next
        For Each sel As Match In Regex.Matches(Html, "<select name=""([^""]+)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim selected As Match = Regex.Match(sel.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            values(sel.Groups(1).Value) = If(selected.Success, selected.Groups(1).Value, Regex.Match(sel.Groups(2).Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        Return values
    End Function

    Private Shared Function Attr(tag As String, name As String) As String
        Dim m As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(m.Success, m.Groups(1).Value, Nothing)
    End Function

    ''' <summary>Submits the form of the page shown, with the changes (Nothing: left out)</summary>
    Private Sub Post(values As Dictionary(Of String, String), ParamArray changes()() As String)
        For Each change As String() In changes
            If change(1) Is Nothing Then values.Remove(change(0)) Else values(change(0)) = change(1)
        Next
        Dim action As String = HttpUtility.HtmlDecode(Regex.Match(Html, "<form method=""post"" action=""([^""]*)""").Groups(1).Value)
        Read(client.PostAsync(New Uri(lastUrl, action), New FormUrlEncodedContent(values)).Result)
    End Sub

    ''' <summary>Clicks a button of the page (btnSearch, btnClear) with its fields changed as given (Nothing: unchecked); returns the rows</summary>
    Public Function Click(button As String, ParamArray changes()() As String) As List(Of String)
        Dim prefixed = changes.Select(Function(c) New String() {Prefix & c(0), c(1)}).ToList()
        prefixed.Add({"__EVENTTARGET", Prefix & button})
        prefixed.Add({"__EVENTARGUMENT", ""})
        Post(Fields(), prefixed.ToArray())
        Return Rows()
    End Function

    ''' <summary>The patient names of the rows listed</summary>
    Public Function Rows() As List(Of String)
        Return Regex.Matches(Html, "<td title=""([^""]*)""[^>]*class=""chkpatname""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    Public Function Value(field As String) As String
        Return Fields()(Prefix & field)
    End Function

    ''' <summary>Calls a page method as the page's script does; returns "d" of the answer</summary>
    Public Function CallMethod(method As String, args As Object) As String
        Dim json As New JavaScriptSerializer
        Dim response As HttpResponseMessage = client.PostAsync(PageUrl & "/" & method, New StringContent(json.Serialize(args), Encoding.UTF8, "application/json")).Result
        Return CStr(json.Deserialize(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)("d"))
    End Function
End Class
