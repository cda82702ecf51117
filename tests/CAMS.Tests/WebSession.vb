Imports System.Net
Imports System.Net.Http
Imports System.Web

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A browser's side of the site for the tests: keeps the session cookie, follows redirects, and posts
''' a page's form back with its hidden fields, inputs and selections, as the page's script would.
''' </summary>
Public Class WebSession
    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("CAMS_URL"), "http://127.0.0.1:8090/CAMS/")
    Private ReadOnly _client As HttpClient
    Public Property Html As String = ""
    Public Property Url As Uri
    Public Property Referer As String

    Public Sub New()
        Dim handler As New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = True}
        _client = New HttpClient(handler)
    End Sub

    Public Function GetPage(ByVal path As String) As String
        Return Send(New HttpRequestMessage(HttpMethod.Get, New Uri(New Uri(BaseUrl), path)))
    End Function

    ''' <summary>Posts the current page's form with the given name/value pairs set over its own fields.</summary>
    Public Function Post(ByVal ParamArray pairs() As String) As String
        Dim fields As Dictionary(Of String, String) = FormFields(Html, pairs)
        Dim action As Match = Regex.Match(Html, "<form[^>]*action=""([^""]*)""", RegexOptions.IgnoreCase)
        Dim target As New Uri(Url, HttpUtility.HtmlDecode(If(action.Success, action.Groups(1).Value, Url.ToString)))
        Dim body As New List(Of String)
        For Each f As KeyValuePair(Of String, String) In fields
            body.Add(HttpUtility.UrlEncode(f.Key) & "=" & HttpUtility.UrlEncode(f.Value))
        Next
        Dim msg As New HttpRequestMessage(HttpMethod.Post, target)
        msg.Content = New StringContent(String.Join("&", body), System.Text.Encoding.UTF8, "application/x-www-form-urlencoded")
        Return Send(msg)
    End Function

    ''' <summary>Posts the current page's form as multipart, with a chosen file in the file input fileField.</summary>
    Public Function Upload(ByVal fileField As String, ByVal fileName As String, ByVal content As Byte(), ByVal ParamArray pairs() As String) As String
        Dim form As New MultipartFormDataContent
        Dim fields As Dictionary(Of String, String) = FormFields(Html, pairs)
        For Each f As KeyValuePair(Of String, String) In fields
            form.Add(New StringContent(f.Value), """" & f.Key & """")
        Next
        Dim filePart As New ByteArrayContent(content)
        filePart.Headers.ContentType = New Headers.MediaTypeHeaderValue("application/vnd.ms-excel")
        form.Add(filePart, """" & fileField & """", """" & fileName & """")
        Return Send(New HttpRequestMessage(HttpMethod.Post, Url) With {.Content = form})
    End Function

    Public Function PostBack(ByVal eventTarget As String, ByVal ParamArray pairs() As String) As String
        Dim all As New List(Of String)({"__EVENTTARGET", eventTarget, "__EVENTARGUMENT", ""})
        all.AddRange(pairs)
        Return Post(all.ToArray)
    End Function

    ''' <summary>A new session that logs in as the user (from the referring page and at the login address, when given), as the login page's button does.</summary>
    Public Shared Function LoggedIn(ByVal user As String, ByVal password As String, Optional ByVal referer As String = Nothing, Optional ByVal loginUrl As String = "frmLogin.aspx") As WebSession
        Dim web As New WebSession With {.Referer = referer}
        web.GetPage(loginUrl)
        web.Post("txtUser", user, "txtPassword", password, "btnLogon.x", "10", "btnLogon.y", "10")
        Return web
    End Function

    Private Function Send(ByVal msg As HttpRequestMessage) As String
        msg.Headers.Referrer = New Uri(If(Referer, If(Url, msg.RequestUri).ToString))
        Dim resp As HttpResponseMessage = _client.SendAsync(msg).Result
        Url = resp.RequestMessage.RequestUri
        Html = resp.Content.ReadAsStringAsync().Result
        Return Html
    End Function

    ''' <summary>The fields a page's form posts, with the given name/value pairs set over them.</summary>
    Public Shared Function FormFields(ByVal page As String, ByVal ParamArray pairs() As String) As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each tag As Match In Regex.Matches(page, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim type As String = Attr(tag.Value, "type").ToLower
            Dim name As String = Attr(tag.Value, "name")
            If name = "" OrElse type = "submit" OrElse type = "image" OrElse type = "button" OrElse type = "file" Then Continue For
            If (type = "checkbox" OrElse type = "radio") AndAlso Not Regex.IsMatch(tag.Value, "\bchecked\b", RegexOptions.IgnoreCase) Then Continue For
            fields(name) = If(type = "checkbox" AndAlso Attr(tag.Value, "value") = "", "on", Attr(tag.Value, "value"))
        Next
        For Each sel As Match In Regex.Matches(page, "<select\b([^>]*)>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim options As MatchCollection = Regex.Matches(sel.Groups(2).Value, "<option\b[^>]*>", RegexOptions.IgnoreCase)
            If options.Count = 0 Then Continue For
            Dim chosen As String = Attr(options(0).Value, "value")
            For Each opt As Match In options
                If Regex.IsMatch(opt.Value, "\bselected\b", RegexOptions.IgnoreCase) Then chosen = Attr(opt.Value, "value")
            Next
            fields(Attr("<x " & sel.Groups(1).Value & ">", "name")) = chosen
        Next
        For Each area As Match In Regex.Matches(page, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            fields(Attr("<x " & area.Groups(1).Value & ">", "name")) = HttpUtility.HtmlDecode(area.Groups(2).Value)
        Next
        For i As Integer = 0 To pairs.Length - 2 Step 2
            fields(pairs(i)) = pairs(i + 1)
        Next
        Return fields
    End Function

    Public Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(tag, "\b" & name & "\s*=\s*(""([^""]*)""|'([^']*)'|([^\s>]+))", RegexOptions.IgnoreCase)
        If Not m.Success Then Return ""
        Return HttpUtility.HtmlDecode(m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value)
    End Function

    ''' <summary>The value the current page's form posts for the field (Nothing when it posts none).</summary>
    Public Function Field(ByVal name As String) As String
        Dim fields As Dictionary(Of String, String) = FormFields(Html)
        Return If(fields.ContainsKey(name), fields(name), Nothing)
    End Function

    ''' <summary>The text of the element with the given id on the current page ("" when absent).</summary>
    Public Function Text(ByVal id As String) As String
        Dim m As Match = Regex.Match(Html, "<(\w+)[^>]*\bid=""" & id & """[^>]*>(.*?)</\1>", RegexOptions.Singleline)
        Return If(m.Success, HttpUtility.HtmlDecode(m.Groups(2).Value).Trim, "")
    End Function
End Class
