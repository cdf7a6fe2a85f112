Imports System.Collections.Generic
Imports Xunit

'migrate.aspx: a Phase I account's tree recreated under the signed-in person's account
<Collection("System")>
Public Class MigrateTests
    Private Const Page As String = SystemFixture.SeltaRel & "migrate.aspx"

    Private Shared Sub Migrate(ByVal Browser As Browser)
        Browser.Get(Page)
        Browser.Post(New Dictionary(Of String, String) From {{"P1Username", "phaseone"}, {"P1Password", "secret"}, {"SubmitMigrate", "Migrate"}})
        Assert.Equal("", Browser.Text("ErrorMessage"))
    End Sub

    <Fact>
    Public Sub PhaseITreeAppearsUnderItsRootFolder()
        Dim Browser As Browser = FavoritesTests.SignedIn("migrator")
        Migrate(Browser)
        Assert.Matches("CatSpan\d+""[^>]*>Phase I Root Category</span>[\s\S]*>Example</a>[\s\S]*>News</span>[\s\S]*>Example News</a>" &
                       "[\s\S]*>Technology</span>[\s\S]*>Example Tech</a>[\s\S]*>Example Gadgets</a>", Browser.Html)
    End Sub

    <Fact>
    Public Sub MigratingAgainPrefixesTheTakenFolderName()
        Dim Browser As Browser = FavoritesTests.SignedIn("remigrator")
        Migrate(Browser)
        Migrate(Browser)
        Assert.Contains(">Phase I Root Category</span>", Browser.Html)
        Assert.Contains(">_Phase I Root Category</span>", Browser.Html)
    End Sub

    <Fact>
    Public Sub SignedOutIsAskedToSignIn()
        Dim Browser As New Browser
        Browser.Get(Page)
        Browser.Post(New Dictionary(Of String, String) From {{"P1Username", "phaseone"}, {"SubmitMigrate", "Migrate"}})
        Assert.Equal("You must be signed in with .NET Passport before migrating Favorites.", Browser.Text("ErrorMessage"))
    End Sub
End Class
