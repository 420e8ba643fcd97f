Imports System.Configuration
Imports MySqlConnector

''' <summary>A browser session against the started example site, and direct database access for setup.</summary>
Public Class Site
    Public Shared ReadOnly BaseUrl As String = ConfigurationManager.AppSettings("SiteUrl")
    Public Shared ReadOnly MapPath As String = ConfigurationManager.AppSettings("ApplicationMapPath")
    ' Read once: System.Web's first use in this process swaps the configuration for machine.config's.
    Private Shared ReadOnly Db As String = ConfigurationManager.ConnectionStrings("SiteSqlServer").ConnectionString
    Public ReadOnly Client As HttpClient
    Public LastUrl As String

    ''' <summary>
    ''' Without a user name the session stays anonymous. With one, it fetches Login.aspx and posts
    ''' that page's form back with the name as both user name and password. The session's cookie
    ''' then rides on every later request, because the handler's single CookieContainer belongs to
    ''' this instance.
    ''' </summary>
    Public Sub New(Optional ByVal user As String = Nothing)
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(BaseUrl), .Timeout = TimeSpan.FromMinutes(3)}
        If user IsNot Nothing Then
            Dim page As String = [Get]("Login.aspx")
            Post(page, New Dictionary(Of String, String) From {{"txtUsername", user}, {"txtPassword", user}, {"cmdLogin", "Login"}})
        End If
    End Sub

    ''' <summary>
    ''' Blocks on the task's Result. LastUrl is taken from the response's request message, whose
    ''' RequestUri HttpClient updates after following redirects, so it is the address the returned
    ''' page actually came from.
    ''' </summary>
    Public Function Send(ByVal request As HttpRequestMessage) As HttpResponseMessage
        Dim r As HttpResponseMessage = Client.SendAsync(request).Result
        LastUrl = r.RequestMessage.RequestUri.ToString()
        Return r
    End Function

    ''' <summary>
    ''' A relative url is resolved against BaseAddress. Any status outside 2xx fails the test, and
    ''' the failure message carries the response body.
    ''' </summary>
    Public Function [Get](ByVal url As String) As String
        Dim r As HttpResponseMessage = Send(New HttpRequestMessage(HttpMethod.Get, url))
        Dim body As String = r.Content.ReadAsStringAsync().Result
        Assert.True(r.IsSuccessStatusCode, url & " answered " & r.StatusCode & ": " & body)
        Return body
    End Function

    ''' <summary>Posts the page's form back with its hidden fields and every input's current value, changed by the given fields.</summary>
    Public Function Post(ByVal page As String, ByVal fields As Dictionary(Of String, String), Optional ByVal fileField As String = Nothing, Optional ByVal fileName As String = Nothing, Optional ByVal fileData As Byte() = Nothing) As String
        ' Only the first form on the page is used. Its action is HTML-decoded because attributes
        ' arrive with entities such as &amp;.
        Dim form As Match = Regex.Match(page, "<form[^>]*action=""([^""]*)""")
        Dim action As String = WebUtility.HtmlDecode(form.Groups(1).Value)
        Dim values As New Dictionary(Of String, String)
        ' Mirrors what a browser submits. Inputs with no name, and submit, image and file inputs,
        ' are skipped. Checkboxes and radios count only when their tag contains "checked". A
        ' checked checkbox with no value attribute sends "on", and any other input with no value
        ' sends an empty string.
        For Each m As Match In Regex.Matches(page, "<input[^>]*>")
            Dim name As String = Attr(m.Value, "name"), type As String = Attr(m.Value, "type").ToLower()
            If name Is Nothing OrElse type = "submit" OrElse type = "image" OrElse type = "file" OrElse ((type = "checkbox" OrElse type = "radio") AndAlso Not m.Value.Contains("checked")) Then Continue For
            values(name) = If(Attr(m.Value, "value"), If(type = "checkbox", "on", ""))
        Next
        ' For each select, an option marked selected wins, whichever side of value its selected
        ' attribute sits on. Otherwise the first option with a value is used. Only one regex
        ' alternative can match, so joining both groups yields that alternative's value.
        For Each m As Match In Regex.Matches(page, "<select[^>]*name=""([^""]+)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim sel As Match = Regex.Match(m.Groups(2).Value, "<option[^>]*selected[^>]*value=""([^""]*)""|<option[^>]*value=""([^""]*)""[^>]*selected")
            If Not sel.Success Then sel = Regex.Match(m.Groups(2).Value, "<option[^>]*value=""([^""]*)""")
            If sel.Success Then values(WebUtility.HtmlDecode(m.Groups(1).Value)) = WebUtility.HtmlDecode(sel.Groups(1).Value & sel.Groups(2).Value)
        Next
        For Each m As Match In Regex.Matches(page, "<textarea[^>]*name=""([^""]+)""[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            ' The leading line break is trimmed because browsers drop the newline that follows an
            ' opening textarea tag.
            values(WebUtility.HtmlDecode(m.Groups(1).Value)) = WebUtility.HtmlDecode(m.Groups(2).Value).TrimStart(ChrW(10), ChrW(13))
        Next
        ' Given fields override scraped ones. A Nothing value removes the field entirely, which is
        ' how a test unchecks a checkbox or leaves a control out.
        For Each kv In fields
            If kv.Value Is Nothing Then values.Remove(kv.Key) Else values(kv.Key) = kv.Value
        Next
        Dim content As New MultipartFormDataContent()
        For Each kv In values
            ' Every field goes out as multipart form data, even when no file is attached.
            content.Add(New StringContent(kv.Value), """" & kv.Key & """")
        Next
        ' The file part is added only when fileField is given. fileName and fileData are then
        ' expected alongside it.
        If fileField IsNot Nothing Then content.Add(New ByteArrayContent(fileData), """" & fileField & """", """" & fileName & """")
        Dim target As New Uri(New Uri(LastUrl), action)
        Dim r As HttpResponseMessage = Send(New HttpRequestMessage(HttpMethod.Post, target) With {.Content = content})
        Dim body As String = r.Content.ReadAsStringAsync().Result
        Assert.True(r.IsSuccessStatusCode, target.ToString() & " answered " & r.StatusCode & ": " & body)
        Return body
    End Function

    ''' <summary>
    ''' Returns the decoded value of a double-quoted attribute, or Nothing when the attribute is
    ''' absent. A whitespace character must precede the name, so asking for "name" does not match
    ''' data-name="...".
    ''' </summary>
    Public Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    Public Shared Function Sql(ByVal text As String, ParamArray values As Object()) As Object
        Using cn As New MySqlConnection(Db)
            cn.Open()
            Dim cmd As New MySqlCommand(text, cn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Removes a module's slides and settings so a test starts from nothing.</summary>
    Public Shared Sub ResetModule(ByVal moduleId As Integer)
        Sql("DELETE FROM DreamSlider_Slides WHERE ModuleID = @p0", moduleId)
        Sql("DELETE FROM DreamSlider_Settings WHERE ModuleID = @p0", moduleId)
    End Sub
End Class
