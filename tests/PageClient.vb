Imports System.Net
Imports System.Web

''' <summary>
''' Signs in through the stand-in and posts the page's form back as a browser does: every input
''' of the last response (ticked check boxes only, disabled fields left out), with changes.
''' </summary>
Public Class PageClient
    Public Const Site As String = "http://127.0.0.1:8080/"
    Private ReadOnly http As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    Public Property Html As String
    Public Property Url As String

    Public Sub Open(ByVal path As String)
        Take(http.GetAsync(Site & path).Result)
    End Sub

    Public Sub SignIn(ByVal userCode As String)
        Open("Login.aspx")
        Post(New Dictionary(Of String,String) From {{"txtUserCode",userCode},{"btnLogin","Sign in"}})
    End Sub

    ''' <summary>A server-click button or a repeater command, named by __EVENTTARGET.</summary>
    Public Sub Click(ByVal target As String,Optional ByVal changes As Dictionary(Of String,String) = Nothing)
        If changes Is Nothing Then changes = New Dictionary(Of String,String)
        changes("__EVENTTARGET") = target
        Post(changes)
    End Sub

    ''' <summary>Posts the form with those fields changed; a field set to Nothing is left out.</summary>
    Public Sub Post(ByVal changes As Dictionary(Of String,String))
        Dim fields As New Dictionary(Of String,String)
        For Each tag As Match In Regex.Matches(Html,"<input\b[^>]*>")
            Dim type As String = Attr(tag.Value,"type")
            If Attr(tag.Value,"name") Is Nothing OrElse tag.Value.Contains("disabled=") OrElse
               {"button","submit","image"}.Contains(type) OrElse (type = "checkbox" And Not tag.Value.Contains("checked=")) Then Continue For
            fields(Attr(tag.Value,"name")) = If(type = "checkbox","on",If(Attr(tag.Value,"value"),""))
        Next
        For Each area As Match In Regex.Matches(Html,"<textarea\b([^>]*)>(.*?)</textarea>",RegexOptions.Singleline)
            If Not area.Groups(1).Value.Contains("disabled=") Then fields(Attr(area.Value,"name")) = WebUtility.HtmlDecode(area.Groups(2).Value.TrimStart(ChrW(13)).TrimStart(ChrW(10)))
        Next
        For Each change In changes
            If change.Value Is Nothing Then fields.Remove(change.Key) Else fields(change.Key) = change.Value
        Next
        Dim body As String = String.Join("&",fields.Select(Function(f) HttpUtility.UrlEncode(f.Key) & "=" & HttpUtility.UrlEncode(f.Value)))
        Take(http.PostAsync(Url,New StringContent(body,Text.Encoding.UTF8,"application/x-www-form-urlencoded")).Result)
    End Sub

    ''' <summary>The name prefix of the repeater row whose hidden field has that value.</summary>
    Public Function Row(ByVal hiddenField As String,ByVal value As String) As String
        Dim found As Match = Regex.Match(Html,"name=""([^""]*\$)" & hiddenField & """[^>]*value=""" & Regex.Escape(value) & """")
        Assert.True(found.Success,hiddenField & "=" & value & " is not on the page")
        Return found.Groups(1).Value
    End Function

    ''' <summary>The value of the input or text area with that name.</summary>
    Public Function Value(ByVal name As String) As String
        Dim tag As Match = Regex.Match(Html,"<(input|textarea)\b[^>]*name=""" & Regex.Escape(name) & """[^>]*>([^<]*)")
        Assert.True(tag.Success,name & " is not on the page")
        Return WebUtility.HtmlDecode(If(tag.Groups(1).Value = "input",If(Attr(tag.Value,"value"),""),tag.Groups(2).Value.Trim()))
    End Function

    Private Shared Function Attr(ByVal tag As String,ByVal name As String) As String
        Dim found As Match = Regex.Match(tag,"\b" & name & "=""([^""]*)""")
        Return If(found.Success,WebUtility.HtmlDecode(found.Groups(1).Value),Nothing)
    End Function

    Private Sub Take(ByVal response As HttpResponseMessage)
        Assert.Equal(HttpStatusCode.OK,response.StatusCode)
        Url = response.RequestMessage.RequestUri.ToString()
        Html = response.Content.ReadAsStringAsync().Result
    End Sub
End Class
