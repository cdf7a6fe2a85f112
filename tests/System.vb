Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

'Starts the whole system with the README's start command, on a fresh scratch folder, once for all tests
Public Class SystemFixture
    Implements IDisposable

    ''' <summary>
    ''' Four levels up from the test binaries' folder
    ''' </summary>
    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", ".."))
    Public Const SeltaRel As String = "http://127.0.0.1:8081/"
    Public Const SSFPublic As String = "http://127.0.0.1:8082/"
    Public Const Service As String = "http://127.0.0.1:8083/"
    ''' <summary>
    ''' Created once, when the class is first used, and shared with start.sh through SCRATCH_DIR
    ''' </summary>
    Public Shared ReadOnly Scratch As String = Directory.CreateTempSubdirectory("seltarel-tests").FullName
    Private ReadOnly Started As Process

    Public Sub New()
        Dim Info As New ProcessStartInfo("bash", Path.Combine(Root, "start.sh"))
        Info.Environment("SCRATCH_DIR") = Scratch
        Info.RedirectStandardOutput = True
        Started = Process.Start(Info)
        ' Each address gets its own wait of about 300 seconds of pauses, and a failed attempt may
        ' add up to the client's three-minute timeout
        For Each Url In {SeltaRel & "Default.aspx", SSFPublic & "Default.aspx", Service & "Account2.asmx"}
            Dim Page As New Browser
            Dim Waited As Integer = 0
            Do Until Page.TryGet(Url)
                Threading.Thread.Sleep(1000)
                Waited += 1
                If Waited > 300 Then Throw New TimeoutException(Url & " did not answer")
            Loop
        Next
    End Sub

    'The service's application restarts when its web.config changes, forgetting the keys it issued
    Public Shared Sub RestartService()
        File.SetLastWriteTime(Path.Combine(Root, "stubs", "FavoritesService", "web.config"), DateTime.Now)
        ' Pausing first keeps a reply from the instance that is still running from counting as the
        ' restarted service being ready
        Threading.Thread.Sleep(3000)
        Dim Page As New Browser
        ' Unlike the constructor, this wait has no limit
        Do Until Page.TryGet(Service & "Account2.asmx")
            Threading.Thread.Sleep(1000)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' True kills bash together with its child processes, so the servers it started stop too
        Started.Kill(True)
        Started.WaitForExit()
        ' Deleted only after the processes have exited
        Directory.Delete(Scratch, True)
    End Sub
End Class

''' <summary>
''' Tests marked with this collection share one SystemFixture, built before the first test and
''' disposed after the last
''' </summary>
<CollectionDefinition("System")>
Public Class SystemCollection
    Implements ICollectionFixture(Of SystemFixture)
End Class

'A browser's side of Web Forms: cookies, redirects, and posts of the current page's form
Public Class Browser
    Private ReadOnly Client As HttpClient
    Public Html As String
    Public Url As Uri
    Public ContentType As String

    Public Sub New()
        ' The cookie container keeps session and auth cookies across requests, and because
        ' redirects are followed, Url ends up at the final page
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = True})
        Client.Timeout = TimeSpan.FromMinutes(3)
    End Sub

    Public Function [Get](ByVal Address As String) As String
        Return Take(Client.GetAsync(Address).Result)
    End Function

    Public Function TryGet(ByVal Address As String) As Boolean
        Try
            ' Any exception, such as a refused connection or a timeout, counts as not ready, just
            ' like a status other than 200
            Return Client.GetAsync(Address).Result.StatusCode = HttpStatusCode.OK
        Catch
            Return False
        End Try
    End Function

    Private Function Take(ByVal Response As HttpResponseMessage) As String
        ' Html, Url and ContentType are stored before the assertion, so a failure message shows
        ' the body of the error page
        Html = Response.Content.ReadAsStringAsync().Result
        Url = Response.RequestMessage.RequestUri
        ContentType = Response.Content.Headers.ContentType?.ToString()
        Assert.True(Response.IsSuccessStatusCode, Url.ToString() & " answered " & CInt(Response.StatusCode) & ": " & Html)
        Return Html
    End Function

    'Posts the form as a browser does: its inputs with their values (checked ones only for radio buttons
    'and check boxes, no buttons), then Fields, which add or replace inputs; a Nothing value removes one
    Public Function Post(ByVal Fields As Dictionary(Of String, String)) As String
        Dim Values As New Dictionary(Of String, String)
        For Each Input As Match In Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim Attributes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            ' Only quoted attribute values are read, so unquoted ones count as missing
            For Each Attribute As Match In Regex.Matches(Input.Value, "(\w+)\s*=\s*[""']([^""']*)[""']")
                Attributes(Attribute.Groups(1).Value) = WebUtility.HtmlDecode(Attribute.Groups(2).Value)
            Next
            ' An input with no type attribute counts as text, as in HTML
            Dim Kind As String = If(Attributes.ContainsKey("type"), Attributes("type").ToLower(), "text")
            If Not Attributes.ContainsKey("name") OrElse Kind = "submit" OrElse Kind = "button" OrElse
                ((Kind = "radio" OrElse Kind = "checkbox") AndAlso Not Regex.IsMatch(Input.Value, "\bchecked\b")) Then Continue For
            ' If two inputs share a name, the later one wins, and a missing value is sent as an
            ' empty string
            Values(Attributes("name")) = If(Attributes.ContainsKey("value"), Attributes("value"), "")
        Next
        For Each Field In Fields
            ' For example, {"__EVENTTARGET","Save"} adds or overwrites that field, while
            ' {"Name",Nothing} leaves Name out of the post
            If Field.Value Is Nothing Then Values.Remove(Field.Key) Else Values(Field.Key) = Field.Value
        Next
        ' Posts back to the current page's Url, not to the form's action attribute
        Return Take(Client.PostAsync(Url, New FormUrlEncodedContent(Values)).Result)
    End Function

    'What __doPostBack(Target, Argument) posts
    Public Function PostBack(ByVal Target As String, ByVal Argument As String) As String
        Return Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Target}, {"__EVENTARGUMENT", Argument}})
    End Function

    'The text of the element with this id, tags removed
    Public Function Text(ByVal Id As String) As String
        Dim Found As Match = Regex.Match(Html, "<(\w+)[^>]*\bid=""" & Id & """[^>]*>(.*?)</\1>", RegexOptions.Singleline)
        ' If no element matches, the empty group gives ""
        Return WebUtility.HtmlDecode(Regex.Replace(Found.Groups(2).Value, "<[^>]*>", "")).Trim()
    End Function
End Class
