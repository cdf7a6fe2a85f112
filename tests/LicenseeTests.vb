Imports System.Collections.Generic
Imports System.IO
Imports Xunit

'SSFPublic's licence pages, backed by the SSFLicensing stand-in
<Collection("System")>
Public Class LicenseeTests
    Private Const Site As String = SystemFixture.SSFPublic

    ''' <summary>
    ''' Button1 is the Log On button. Callers check Page.Url to see where the logon led.
    ''' </summary>
    Public Shared Function LogOn(ByVal Page As Browser, ByVal Name As String, ByVal Password As String) As String
        Return Page.Post(New Dictionary(Of String, String) From {{"Name", Name}, {"Password", Password}, {"Button1", "Log On"}})
    End Function

    <Fact>
    Public Sub MenuListsEveryPage()
        Dim Html As String = New Browser().Get(Site & "Default.aspx")
        For Each Page In {"NewLicense", "Logon", "Change", "Renew", "Reinstate", "UsageReport", "URIReport"}
            Assert.Contains("href=""" & Page & ".aspx""", Html)
        Next
    End Sub

    <Fact>
    Public Sub NewLicenseIsRecordedAndItsNameRefusedAgain()
        Dim Form As New Dictionary(Of String, String) From {{"LicenseeName", "Newcomer"}, {"Homepage", "http://newcomer.example/"},
            {"CompanyName", "Newcomer Inc"}, {"Country", "USA"}, {"TechName", "Tina"}, {"TechEmail", "tina@newcomer.example"},
            {"LicenseAgreementChoice", "Agree"}, {"Submit", "Submit"}}
        Dim Page As New Browser
        Page.Get(Site & "NewLicense.aspx")
        Page.Post(Form)
        Assert.EndsWith("/LicenseRequestCreated.aspx", Page.Url.AbsolutePath)
        Assert.Contains("name=""Newcomer"" status=""Pending""", File.ReadAllText(Path.Combine(SystemFixture.Scratch, "licensees.xml")))

        Page.Get(Site & "NewLicense.aspx")
        Page.Post(Form)
        Assert.EndsWith("/NewLicense.aspx", Page.Url.AbsolutePath)
        Assert.Contains("Newcomer is already in use", Page.Text("SubmitErrorText"))
    End Sub

    <Theory>
    <InlineData("Change.aspx")>
    <InlineData("Renew.aspx")>
    <InlineData("Reinstate.aspx")>
    Public Sub LogonReturnsToThePageThatAsked(ByVal Asking As String)
        Dim Page As New Browser
        Page.Get(Site & Asking)
        Assert.EndsWith("/Logon.aspx", Page.Url.AbsolutePath)
        LogOn(Page, "SeltaRel", "seltarel-pass")
        Assert.EndsWith("/" & Asking, Page.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub ChangeShowsAndSavesTheContactData()
        Dim Page As New Browser
        Page.Get(Site & "Change.aspx")
        LogOn(Page, "SeltaRel", "seltarel-pass")
        Assert.Contains("value=""Ada Admin""", Page.Html)
        Assert.Equal("SeltaRel", Page.Text("LicenseeName"))
        'a browser posts the form in the charset that the page names
        Assert.Contains("charset=utf-8", Page.ContentType)
        Page.Post(New Dictionary(Of String, String) From {{"City", "Zürich"}, {"Submit", "Save"}})
        Assert.Contains("successfully been saved", Page.Text("SuccessString"))
        Page.Get(Site & "Change.aspx")
        Assert.Contains("value=""Zürich""", Page.Html)
        Assert.Contains("value=""Ada Admin""", Page.Html)

        'a back office out of reach shows its error and offers no save over the record
        Dim Data As String = Path.Combine(SystemFixture.Scratch, "licensees.xml")
        File.Move(Data, Data & ".away")
        Try
            Page.Get(Site & "Change.aspx")
        Finally
            File.Move(Data & ".away", Data)
        End Try
        Assert.NotEqual("", Page.Text("SubmitErrorText"))
        Assert.Matches("<input(?=[^>]*name=""Submit"")[^>]*disabled", Page.Html)
    End Sub

    <Theory>
    <InlineData("Change.aspx")>
    <InlineData("Renew.aspx")>
    <InlineData("Reinstate.aspx")>
    Public Sub WrongPasswordReturnsToLogon(ByVal Asking As String)
        Dim Page As New Browser
        Page.Get(Site & Asking)
        LogOn(Page, "SeltaRel", "wrong")
        ' Renew and Reinstate show their page after any logon. The wrong password only sends them
        ' to Logon.aspx once Request is posted.
        If Asking <> "Change.aspx" Then
            Assert.EndsWith("/" & Asking, Page.Url.AbsolutePath)
            Page.Post(New Dictionary(Of String, String) From {{"Button1", "Request"}})
        End If
        Assert.EndsWith("/Logon.aspx", Page.Url.AbsolutePath)
    End Sub

    <Theory>
    <InlineData("Renew.aspx", "renewed has been submitted")>
    <InlineData("Reinstate.aspx", "reinstated has been submitted")>
    Public Sub RequestGetsTheGreenAnswer(ByVal Asking As String, ByVal Answer As String)
        Dim Page As New Browser
        Page.Get(Site & Asking)
        LogOn(Page, "SeltaRel", "seltarel-pass")
        Page.Post(New Dictionary(Of String, String) From {{"Button1", "Request"}})
        Assert.Contains(Answer, Page.Text("ErrorDescription"))
        Assert.Contains("color:Green", Page.Html)
    End Sub
End Class
