' Drives the SeltaRel home page and its favorites control end to end. SignedIn follows the sign-in
' link from the home page and answers the first-use e-mail prompt. Later steps act on the control
' through Browser postbacks, or through Command, which posts the control's command form. CatID and
' FavID read folder and favorite ids back out of the rendered HTML so that later steps can name
' those items. Each test signs in under a member name that no other test here uses.
Imports System.Collections.Generic
Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

'SeltaRel's home page, the Passport stand-in and the favorites control, on the Favorites service stand-in
<Collection("System")>
Public Class FavoritesTests
    ''' <summary>
    ''' SystemFixture.SeltaRel is joined to the page name with no separator, so it carries its own
    ''' trailing slash. The checks on "/Default.aspx" show that the home page sits at the root of
    ''' that site.
    ''' </summary>
    Public Const Home As String = SystemFixture.SeltaRel & "Default.aspx"
    ''' <summary>
    ''' This id is the target of each PostBack and is also a posted field in Command.
    ''' </summary>
    Public Const Control As String = "FavoritesServerControl1"

    'Signs a new person in through the logo's link and answers the e-mail prompt of the first use
    Public Shared Function SignedIn(ByVal Member As String, Optional ByVal Email As String = "someone@example.com") As Browser
        Dim Page As New Browser
        Page.Get(Home)
        ' Takes the first href containing PassportSignIn, undoes the page's HTML escaping, and
        ' resolves it against the current URL. If there is no such link, the capture is empty and
        ' the Get just reloads the current page, so the later assertions are what fail.
        Page.Get(New Uri(Page.Url, WebUtility.HtmlDecode(Regex.Match(Page.Html, "href=""([^""]*PassportSignIn[^""]*)""").Groups(1).Value)).ToString())
        ' The nickname is made as "Nick " plus the member name. That is why the home test looks
        ' for "Favorites for Nick home".
        Page.Post(New Dictionary(Of String, String) From {{"MemberName", Member}, {"Nickname", "Nick " & Member}, {"PreferredEmail", Email}})
        Assert.Equal("/Default.aspx", Page.Url.AbsolutePath)
        Assert.Contains("Please validate your Microsoft® .NET Passport email address", Page.Html)
        ' An empty post accepts the prompt with the PreferredEmail given above.
        ' FirstUseAsksForAValidEmailAddress shows that a malformed address makes this same step
        ' fail validation.
        Page.Post(New Dictionary(Of String, String))
        Return Page
    End Function

    Public Shared Function Command(ByVal Page As Browser, ByVal Name As String, ByVal ParamArray Fields() As String) As String
        Dim Values As New Dictionary(Of String, String) From {{"FavoritesServerControlCommand", Name}, {Control, "FavoritesServerControl"}}
        ' Fields are read as name/value pairs. For example, "CategoryID", "7", "NewCategoryName",
        ' "Office" posts two fields. An odd count makes Fields(i + 1) run past the array and
        ' throw. A repeated name keeps its last value.
        For i As Integer = 0 To Fields.Length - 1 Step 2
            Values(Fields(i)) = Fields(i + 1)
        Next
        Return Page.Post(Values)
    End Function

    ''' <summary>
    ''' Finds the digits of the anchor id ending _FavAnchor_ whose link text is exactly Name, which
    ''' Regex.Escape keeps literal. Only the first match in the page counts, so a copied favorite
    ''' yields the id that comes first. With no match, the result is "", which the tests use to
    ''' check that an item is gone.
    ''' </summary>
    Public Shared Function FavID(ByVal Page As Browser, ByVal Name As String) As String
        Return Regex.Match(Page.Html, "_FavAnchor_(\d+)""[^>]*>" & Regex.Escape(Name) & "</a>").Groups(1).Value
    End Function

    ''' <summary>
    ''' Works like FavID, but on folder spans. The root folder is the span labelled Favorites.
    ''' </summary>
    Public Shared Function CatID(ByVal Page As Browser, ByVal Name As String) As String
        Return Regex.Match(Page.Html, "CatSpan(\d+)""[^>]*>" & Regex.Escape(Name) & "</span>").Groups(1).Value
    End Function

    ''' <summary>
    ''' Organize mode is the state that the Command-based tests start from.
    ''' </summary>
    Public Shared Function Organized(ByVal Member As String) As Browser
        Organized = SignedIn(Member)
        Organized.PostBack(Control, "OrganizeFavorites")
    End Function

    <Fact>
    Public Sub HomePageShowsItsPartsAndThePersonsFavorites()
        Dim Page As New Browser
        Page.Get(Home)
        Assert.Contains("<h1>SeltaRel</h1>", Page.Html)
        Assert.Contains(">Sign In</a>", Page.Html)
        Assert.Contains("href=""migrate.aspx""", Page.Html)
        Assert.Contains("<small>SeltaRel</small>", Page.Html)
        Assert.Contains("Add To Favorites", Page.Html)
        Assert.DoesNotContain("Favorites for", Page.Html)

        Page = SignedIn("home")
        Assert.Contains("Favorites for Nick home", Page.Html)
        Assert.NotEqual("", CatID(Page, "Favorites"))
    End Sub

    <Fact>
    Public Sub SignInAndOutThroughTheLogoAndTheControl()
        Dim Page As Browser = SignedIn("signer")
        Assert.Contains(">Sign Out</a>", Page.Html)
        Page.Get(New Uri(Page.Url, WebUtility.HtmlDecode(Regex.Match(Page.Html, "href=""([^""]*signout=1[^""]*)""").Groups(1).Value)).ToString())
        Assert.Equal("/Default.aspx", Page.Url.AbsolutePath)
        Assert.Contains(">Sign In</a>", Page.Html)
        Assert.DoesNotContain("Favorites for", Page.Html)

        ' After each redirect the browser is left on the sign-in form, which has no control, so
        ' Home is reloaded before the next PostBack.
        For Each Argument In {"OrganizeFavorites", "AddToFavorites&SeltaRel Home&" & Home}
            Page.Get(Home)
            Page.PostBack(Control, Argument)
            Assert.Equal("/PassportSignIn.axd", Page.Url.AbsolutePath)
            Assert.Contains("name=""MemberName""", Page.Html)
        Next
    End Sub

    <Fact>
    Public Sub FirstUseAsksForAValidEmailAddress()
        Dim Page As New Browser
        Page.Get(SystemFixture.SeltaRel & "PassportSignIn.axd?ru=" & Uri.EscapeDataString(Home))
        Page.Post(New Dictionary(Of String, String) From {{"MemberName", "newbie"}, {"Nickname", "Newbie"}, {"PreferredEmail", "not-an-address"}})
        Page.Post(New Dictionary(Of String, String))
        Assert.Contains("Could not validate Passport Email Address.", Page.Html)
        Assert.DoesNotContain("Favorites for", Page.Html)
        Page.Post(New Dictionary(Of String, String) From {{"Email", "newbie@example.com"}})
        Assert.Contains("Favorites for Newbie", Page.Html)
        Assert.DoesNotContain("Please validate", Page.Html)
    End Sub

    <Fact>
    Public Sub AddToFavoritesPutsThePageInTheRootFolder()
        Dim Page As Browser = SignedIn("adder")
        Page.PostBack(Control, "AddToFavorites&SeltaRel&Home&" & Home)
        Assert.Contains("href=""" & Home & """>SeltaRel Home</a>", Page.Html)
        Page.Get(Home)
        Assert.Contains(">SeltaRel Home</a>", Page.Html)

        'the link hands on an address with a quote and ampersands whole, once the browser has unescaped it
        Dim Address As String = Home & "?q=O'Brien&page=2"
        Page.Get(Address)
        ' The Add link is a javascript: href. It is HTML-decoded and then percent-decoded, as a
        ' browser does before running it.
        Dim Link As String = Uri.UnescapeDataString(WebUtility.HtmlDecode(Regex.Match(Page.Html, "href=""javascript:([^""]*AddToFavorites[^""]*)""").Groups(1).Value))
        ' The address is the quoted literal after "+ '&" at the end of the script. A raw quote
        ' from O'Brien would end [^']* early and fail the match, so success shows the page escaped
        ' it; on failure, Link is shown as the message.
        Dim Literal As Match = Regex.Match(Link, "\+ '&([^']*)'\)$")
        Assert.True(Literal.Success, Link)
        Page.PostBack(Control, "AddToFavorites&Quoted&" & Literal.Groups(1).Value)
        ' The stored href must give back Address exactly, including the quote and both query
        ' parts.
        Assert.Equal(Address, WebUtility.HtmlDecode(Regex.Match(Page.Html, "href=""([^""]*)"">Quoted</a>").Groups(1).Value))
    End Sub

    <Fact>
    Public Sub FolderIconCollapsesAndExpandsTheFolder()
        Dim Page As Browser = SignedIn("flipper")
        Page.PostBack(Control, "AddToFavorites&Inside&http://inside.example/")
        Dim Root As String = CatID(Page, "Favorites")
        ' FlipCat toggles the folder. The first postback closes the root, hiding Inside and
        ' showing the closed icon; the second reopens it.
        Page.PostBack(Control, "FlipCat&" & Root)
        Assert.DoesNotContain(">Inside</a>", Page.Html)
        Assert.Contains("images/folder.gif", Page.Html)
        Page.PostBack(Control, "FlipCat&" & Root)
        Assert.Contains(">Inside</a>", Page.Html)
        Assert.Contains("images/folderopen.gif", Page.Html)
    End Sub

    <Fact>
    Public Sub OrganizeAndShowSwitchTheMode()
        Dim Page As Browser = Organized("organizer")
        Assert.Contains("Show Favorites", Page.Html)
        Assert.Contains("Click to create a new folder", Page.Html)
        Page.PostBack(Control, "ShowFavorites")
        Assert.Contains("Organize Favorites", Page.Html)
        Assert.DoesNotContain("Click to create a new folder", Page.Html)
    End Sub

    <Fact>
    Public Sub NewFolderNewFavoriteAndRenames()
        Dim Page As Browser = Organized("editor")
        ' AddCategory takes the parent folder's id in ParentID. The new folder's id can only be
        ' read back by its name.
        Command(Page, "AddCategory", "ParentID", CatID(Page, "Favorites"), "NewFavoritesCategoryName", "Work")
        Dim Work As String = CatID(Page, "Work")
        Assert.NotEqual("", Work)
        Command(Page, "AddFavorite", "ParentID", Work, "FriendlyName", "Wiki", "FavoritesNewURI", "http://wiki.example/")
        Command(Page, "RenameFavorite", "FavoriteID", FavID(Page, "Wiki"), "NewFavoriteName", "Team Wiki")
        ' Renaming keeps the id: the span carrying Work's id now reads Office.
        Command(Page, "RenameCategory", "CategoryID", Work, "NewCategoryName", "Office")
        Assert.Equal(Work, CatID(Page, "Office"))
        ' [\s\S]* crosses line breaks, so this only needs Team Wiki's link, with its address,
        ' somewhere after the Office span.
        Assert.Matches("CatSpan" & Work & "[\s\S]*href=""http://wiki.example/"">Team Wiki</a>", Page.Html)
        Assert.DoesNotContain(">Wiki</a>", Page.Html)
    End Sub

    <Fact>
    Public Sub DeleteAFavoriteAndAFolder()
        Dim Page As Browser = Organized("deleter")
        Command(Page, "AddCategory", "ParentID", CatID(Page, "Favorites"), "NewFavoritesCategoryName", "Old")
        Command(Page, "AddFavorite", "ParentID", CatID(Page, "Old"), "FriendlyName", "Inner", "FavoritesNewURI", "http://inner.example/")
        ' Outer is added through AddToFavorites, which puts it in the root, so deleting it leaves
        ' Old and Inner in place.
        Page.PostBack(Control, "AddToFavorites&Outer&http://outer.example/")
        Page.PostBack(Control, "DeleteFavorite&" & FavID(Page, "Outer"))
        Assert.DoesNotContain(">Outer</a>", Page.Html)
        Assert.Contains(">Inner</a>", Page.Html)
        Page.PostBack(Control, "DeleteCategory&" & CatID(Page, "Old"))
        Assert.Equal("", CatID(Page, "Old"))
        Assert.DoesNotContain(">Inner</a>", Page.Html)
    End Sub

    <Fact>
    Public Sub DragMovesAndCtrlDragCopies()
        Dim Page As Browser = Organized("dragger")
        Command(Page, "AddCategory", "ParentID", CatID(Page, "Favorites"), "NewFavoritesCategoryName", "Target")
        Page.PostBack(Control, "AddToFavorites&Moving&http://moving.example/")
        Page.PostBack(Control, "AddToFavorites&Copied&http://copied.example/")
        Dim Target As String = CatID(Page, "Target")
        ' These commands take FavID and CatID, not the FavoriteID and CategoryID field names that
        ' the rename commands use.
        Command(Page, "MoveFavorite", "FavID", FavID(Page, "Moving"), "CatID", Target)
        Command(Page, "CopyFavorite", "FavID", FavID(Page, "Copied"), "CatID", Target)
        'the folder Target is rendered after the root's own favorites, so what follows it lies in Target
        Dim InTarget As String = Page.Html.Substring(Page.Html.IndexOf("CatSpan" & Target))
        Assert.Contains(">Moving</a>", InTarget)
        Assert.Contains(">Copied</a>", InTarget)
        ' These counts cover the whole page. The move leaves one Moving link. The copy leaves
        ' Copied both in the root and in Target.
        Assert.Equal(1, Regex.Matches(Page.Html, ">Moving</a>").Count)
        Assert.Equal(2, Regex.Matches(Page.Html, ">Copied</a>").Count)
    End Sub

    <Fact>
    Public Sub RefusedEditShowsTheControlsMessage()
        Dim Page As Browser = Organized("refused")
        Dim Root As String = CatID(Page, "Favorites")
        ' Each refusal comes back as a page carrying the control's message. The second "Twice"
        ' under the same parent is the duplicate.
        Command(Page, "AddCategory", "ParentID", Root, "NewFavoritesCategoryName", "")
        Assert.Contains("The category name cannot be empty", Page.Html)
        Command(Page, "AddCategory", "ParentID", Root, "NewFavoritesCategoryName", "Twice")
        Command(Page, "AddCategory", "ParentID", Root, "NewFavoritesCategoryName", "Twice")
        Assert.Contains("There is already a category with that name in this parent category.", Page.Html)
        Command(Page, "AddFavorite", "ParentID", Root, "FriendlyName", "Bad", "FavoritesNewURI", "no url")
        Assert.Contains("The URL is not in a valid format.", Page.Html)
    End Sub

    <Fact>
    Public Sub EditAfterTheServiceRestartsLogsOnAgain()
        Dim Page As Browser = Organized("restarter")
        ' The page was put in organize mode before the restart. The new folder found afterwards
        ' shows that an edit made after the restart still goes through.
        SystemFixture.RestartService()
        Command(Page, "AddCategory", "ParentID", CatID(Page, "Favorites"), "NewFavoritesCategoryName", "After Restart")
        Assert.NotEqual("", CatID(Page, "After Restart"))
    End Sub

    <Fact>
    Public Sub JavascriptFavoriteLinksToHash()
        Dim Page As Browser = SignedIn("scripted")
        Page.PostBack(Control, "AddToFavorites&Script&javascript:alert(1)")
        Assert.Contains("href=""#"">Script</a>", Page.Html)
    End Sub
End Class
