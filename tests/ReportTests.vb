' Checks SSFPublic's usage and URI reports after a member's activity made through SeltaRel's pages
' with FavoritesTests' helpers. Report opens a report page, logs on as the SeltaRel licensee, and
' checks that the browser came back to that page. Pick then chooses a day in the report calendar,
' and the assertions read that day's week.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports Xunit

'SSFPublic's logon to the Favorites service and its reports, from calls made through SeltaRel's pages
<Collection("System")>
Public Class ReportTests
    Private Const Site As String = SystemFixture.SSFPublic

    Private Shared Function Report(ByVal Page As String) As Browser
        Report = New Browser
        Report.Get(Site & Page)
        LicenseeTests.LogOn(Report, "SeltaRel", "seltarel-pass")
        Assert.EndsWith("/" & Page, Report.Url.AbsolutePath)
    End Function

    'Picks a day in the report's calendar
    Private Shared Sub Pick(ByVal Page As Browser, ByVal Day As Date)
        ' The ASP.NET Calendar control names a day by its count of days after New Date(2000, 1,
        ' 1). For example, a day ten days after that base is posted as "10".
        Page.PostBack("Calendar", CStr((Day - New Date(2000, 1, 1)).Days))
        Assert.Equal("", Page.Text("Status"))
    End Sub

    <Theory>
    <InlineData("UsageReport.aspx")>
    <InlineData("URIReport.aspx")>
    Public Sub LogonChecksThePasswordWithTheService(ByVal Asking As String)
        Dim Page As New Browser
        Page.Get(Site & Asking)
        LicenseeTests.LogOn(Page, "SeltaRel", "wrong")
        Assert.EndsWith("/Logon.aspx", Page.Url.AbsolutePath)
        Assert.Equal("The licensee name or password is not valid.", Page.Text("ErrorText"))
        Report(Asking)
    End Sub

    <Fact>
    Public Sub UsageReportShowsTheWeeksCalls()
        Dim Person As Browser = FavoritesTests.SignedIn("usage")
        ' Signing in and adding a favorite first gives today's week AddUser, GetFavorites and
        ' AddFavorite calls to count.
        Person.PostBack(FavoritesTests.Control, "AddToFavorites&Usage&http://usage.example/")
        Dim Page As Browser = Report("UsageReport.aspx")
        Pick(Page, Date.Today)
        Assert.Contains("Service Usage Data for the Week Beginning", Page.Text("WeekStarting"))
        Assert.Matches("Total Users: [1-9]", Page.Text("TotalUsers"))
        Assert.Matches("Users Added This Week: [1-9]", Page.Text("NewUsers"))
        Assert.Equal("Users Deleted This Week: 0", Page.Text("DeletedUsers"))
        Assert.Matches("Average Number of Favorites Per User: \d", Page.Text("AverageFavorites"))
        For Each Method In {"AddUser", "GetFavorites", "AddFavorite"}
            Assert.Matches("<td[^>]*>" & Method & "</td><td[^>]*>\d+</td><td[^>]*>0</td><td[^>]*>[1-9]\d*</td>", Page.Html)
        Next

        'the previous month's view of the calendar, then its 5th: weeks before any call
        Page.PostBack("Calendar", Regex.Match(Page.Html, "'Calendar','(V\d+)'").Groups(1).Value)
        ' AddMonths(-1) goes back a month, and AddDays(5 - Day) moves to that month's 5th. For
        ' example, the 20th gives the 5th of the month before. Where AddMonths clamps, as on the
        ' 31st after a 30-day month, the result is the 4th.
        Pick(Page, Date.Today.AddMonths(-1).AddDays(5 - Date.Today.Day))
        Assert.Equal("Total Users: 0", Page.Text("TotalUsers"))
        Assert.Equal("Users Added This Week: 0", Page.Text("NewUsers"))
        Assert.Equal("Average Number of Favorites Per User: 0", Page.Text("AverageFavorites"))
        Assert.DoesNotContain("GetFavorites", Page.Html)
    End Sub

    <Fact>
    Public Sub URIReportShowsEachURIHeld()
        Dim Person As Browser = FavoritesTests.SignedIn("uris")
        Person.PostBack(FavoritesTests.Control, "OrganizeFavorites")
        ' "0" is passed as the root folder's id directly instead of being read with CatID. The
        ' address holds quotes and angle brackets.
        FavoritesTests.Command(Person, "AddFavorite", "ParentID", "0", "FriendlyName", "Odd", "FavoritesNewURI", "http://uris.example/?q=""<1>""")
        Dim Page As Browser = Report("URIReport.aspx")
        Pick(Page, Date.Today)
        Assert.Contains("URI Report for the Week Beginning", Page.Text("WeekBeginning"))
        ' The report must show the address HTML-encoded in a single cell, followed by two cells
        ' that each hold 1.
        Assert.Matches("<td[^>]*>http://uris.example/\?q=&quot;&lt;1&gt;&quot;</td><td[^>]*>1</td><td[^>]*>1</td>", Page.Html)
    End Sub
End Class
