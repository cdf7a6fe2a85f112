Imports System.Collections.Generic
Imports Xunit

'migrate.aspx: a Phase I account's tree recreated under the signed-in person's account
<Collection("System")>
Public Class MigrateTests
    Private Const Page As String = SystemFixture.SeltaRel & "migrate.aspx"

    Private Shared Sub Submit(ByVal Browser As Browser, ByVal Person As String, ByVal Password As String)
        Browser.Get(Page)
        Browser.Post(New Dictionary(Of String, String) From {{"P1Username", Person}, {"P1Password", Password}, {"SubmitMigrate", "Migrate"}})
    End Sub

    Private Shared Sub Migrate(ByVal Browser As Browser)
        Submit(Browser, "phaseone", "secret")
        Assert.Equal("", Browser.Text("ErrorMessage"))
    End Sub

    <Fact>
    Public Sub PhaseITreeAppearsUnderItsRootFolder()
        Dim Browser As Browser = FavoritesTests.SignedIn("migrator")
        Migrate(Browser)
        ' This is one pattern in page order: the root folder, Example, the News folder and its
        ' favorite, then Technology and its two. It checks the tree's order, not just that each
        ' name is present.
        Assert.Matches("CatSpan\d+""[^>]*>Phase I Root Category</span>[\s\S]*>Example</a>[\s\S]*>News</span>[\s\S]*>Example News</a>" &
                       "[\s\S]*>Technology</span>[\s\S]*>Example Tech</a>[\s\S]*>Example Gadgets</a>", Browser.Html)
    End Sub

    <Fact>
    Public Sub MigratingAgainPrefixesTheTakenFolderName()
        Dim Browser As Browser = FavoritesTests.SignedIn("remigrator")
        Migrate(Browser)
        ' The second run finds the root folder's name taken and gives the new folder a leading
        ' underscore.
        Migrate(Browser)
        Assert.Contains(">Phase I Root Category</span>", Browser.Html)
        Assert.Contains(">_Phase I Root Category</span>", Browser.Html)
    End Sub

    <Fact>
    Public Sub WrongPhaseIPasswordMigratesNothing()
        Dim Browser As Browser = FavoritesTests.SignedIn("intruder")
        Assert.Contains("answered 500", Assert.ThrowsAny(Of Exception)(Sub() Submit(Browser, "phaseone", "wrong")).Message)
        Browser.Get(FavoritesTests.Home)
        Assert.DoesNotContain("Phase I Root Category", Browser.Html)
    End Sub

    <Fact>
    Public Sub FolderThatFailsKeepsItsFavoritesOutOfTheRoot()
        Dim Browser As Browser = FavoritesTests.SignedIn("longnamer")
        ' The migration for longnames shows its error after the root folder has been made. The
        ' favorite Stray must not end up in the root in place of its folder.
        Submit(Browser, "longnames", "secret")
        Assert.Equal("An error occured migrating your Phase I favorites.  Try again later.", Browser.Text("ErrorMessage"))
        Assert.Contains(">Phase I Root Category</span>", Browser.Html)
        Assert.DoesNotContain(">Stray</a>", Browser.Html)
    End Sub

    <Fact>
    Public Sub SignedOutIsAskedToSignIn()
        Dim Browser As New Browser
        Browser.Get(Page)
        ' A signed-out browser gets the sign-in message even though no password is posted.
        Browser.Post(New Dictionary(Of String, String) From {{"P1Username", "phaseone"}, {"SubmitMigrate", "Migrate"}})
        Assert.Equal("You must be signed in with .NET Passport before migrating Favorites.", Browser.Text("ErrorMessage"))
    End Sub
End Class
