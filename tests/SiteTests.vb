Imports System.Collections.Generic
Imports System.Net
Imports System.Net.Http
Imports Xunit

''' <summary>
''' xUnit builds one Site for the whole class but a new instance of this class for each test, so
''' every test gets a new client and a session that starts empty.
''' </summary>
Public Class SiteTests
    Implements IClassFixture(Of Site)

    Private ReadOnly site As Site
    Private ReadOnly client As HttpClient

    Public Sub New(ByVal site As Site)
        Me.site = site
        client = site.NewClient()
    End Sub

    ''' <summary>Sets session values the way the rest of the application does, and returns the session.</summary>
    Private Function SetSession(ByVal query As String) As String
        ' The handler stores each name=value pair of the query, then returns every session value;
        ' an empty query reads the session without changing it.
        Return client.GetStringAsync("test/session.ashx?" & query).Result
    End Function

    Private Function GetPage() As HttpResponseMessage
        Return client.GetAsync("error/customerror.aspx").Result
    End Function

    Private Sub AssertRedirect(ByVal response As HttpResponseMessage, ByVal path As String)
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        ' Location may be relative, so it is resolved against the site address and only the path
        ' is compared.
        Assert.Equal(path, New Uri(site.Address, response.Headers.Location).AbsolutePath)
    End Sub

    <Fact>
    Public Sub PageWithNoErrorShowsHelpAndHidesTheCloseLink()
        ' No session values have been set yet, so the page runs with no error.
        Dim response As HttpResponseMessage = GetPage()
        Dim html As String = response.Content.ReadAsStringAsync().Result

        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Assert.Matches("<title>\s*Passwordstate\s*</title>", html)
        Assert.Contains(Passwordstate.Common.ReturnCSSStyling(), html)
        Assert.Contains("SELECT * FROM DebugInfo", html)
        Assert.Matches("<div class=""popupFooter"" id=""popupFooter"" style=""display: none;"">\s*<a id=""CloseButton""[^>]*>Close</a>\s*</div>", html)
    End Sub

    <Fact>
    Public Sub ResourcesThePageNamesAreServed()
        ' Each path must answer 200 with the given media type.
        For Each resource As KeyValuePair(Of String, String) In New Dictionary(Of String, String) From {
                {"App_Themes/stylesheet-8000.css", "text/css"},
                {"App_JScript/jquery-1.12.4.min.js", "application/javascript"},
                {"images/black-error-16.png", "image/png"}}
            Dim response As HttpResponseMessage = client.GetAsync(resource.Key).Result
            Assert.Equal(HttpStatusCode.OK, response.StatusCode)
            Assert.Equal(resource.Value, response.Content.Headers.ContentType.MediaType)
        Next
    End Sub

    <Fact>
    Public Sub SqlClientErrorRedirectsToItsHelpAndKeepsTheError()
        SetSession("ErrorCode=Provider SQLNCLI11 is not registered&UserID=u1&PaneWidth=800")
        AssertRedirect(GetPage(), "/help/sqlclient.aspx")
        ' Reading the session after the redirect shows ErrorCode is kept for the help page.
        Assert.Contains("ErrorCode=Provider SQLNCLI11 is not registered", SetSession(""))
    End Sub

    <Fact>
    Public Sub ConnectionErrorInAnyCaseRedirectsToConnectivityPage()
        ' The phrase is in mixed case, so the redirect relies on a case-insensitive match.
        SetSession("ErrorCode=A network error occurred while Establishing A Connection To SQL Server&UserID=u1&PaneWidth=800")
        AssertRedirect(GetPage(), "/error/dbconnectivityerror.aspx")
    End Sub

    <Fact>
    Public Sub ErrorWithAnEndedSessionRedirectsToSessionEnd()
        ' An empty PaneWidth counts as an ended session even though UserID is set.
        SetSession("ErrorCode=Object reference not set&UserID=u1&PaneWidth=")
        AssertRedirect(GetPage(), "/sessionendprep.aspx")
    End Sub

    <Fact>
    Public Sub ServerNotFoundErrorStaysOnThePageWhenTheSessionHasEnded()
        ' No UserID or PaneWidth is set, yet this error gets 200 rather than a redirect.
        SetSession("ErrorCode=SQL Server does not exist or access denied.")
        Assert.Equal(HttpStatusCode.OK, GetPage().StatusCode)
    End Sub

    <Fact>
    Public Sub ErrorIsShownThenClearedFromTheSession()
        ' After the page has shown the error, ErrorCode and stacktrace must be gone while UserID
        ' and PaneWidth remain.
        SetSession("ErrorCode=Object reference not set&stacktrace=at Page_Load&UserID=u1&PaneWidth=800")
        Assert.Equal(HttpStatusCode.OK, GetPage().StatusCode)
        Dim session As String = SetSession("")
        Assert.DoesNotContain("ErrorCode=", session)
        Assert.DoesNotContain("stacktrace=", session)
        Assert.Contains("UserID=u1", session)
        Assert.Contains("PaneWidth=800", session)
    End Sub

    <Fact>
    Public Sub CloseLinkPostsBackAndLeavesTheSessionAlone()
        ' The page is fetched first, with an empty session, to get its hidden form fields.
        Dim html As String = GetPage().Content.ReadAsStringAsync().Result
        Dim before As String = SetSession("ErrorCode=Provider SQLNCLI11 is not registered")
        ' __EVENTTARGET names CloseButton, as the page's postback script would; the note field
        ' carries markup, and the post must still answer 200.
        Dim fields As New Dictionary(Of String, String) From {{"__EVENTTARGET", "CloseButton"}, {"__EVENTARGUMENT", ""}, {"note", "<b>markup</b>"}}
        For Each name As String In {"__VIEWSTATE", "__EVENTVALIDATION"}
            ' Attribute values are HTML-encoded in the page, so they are decoded before posting; a
            ' field the regex does not find is sent as an empty string.
            fields(name) = WebUtility.HtmlDecode(Text.RegularExpressions.Regex.Match(html, "id=""" & name & """ value=""([^""]*)""").Groups(1).Value)
        Next

        Dim response As HttpResponseMessage = client.PostAsync("error/customerror.aspx", New FormUrlEncodedContent(fields)).Result

        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Assert.Equal(before, SetSession(""))
    End Sub

End Class
