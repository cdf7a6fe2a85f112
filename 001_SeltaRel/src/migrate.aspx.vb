Imports System.Web.Security
Imports System.Xml
Imports System.Web.Services.Protocols

Imports FavoritesServerControl

Public Class migrate
    Inherits System.Web.UI.Page

    Protected WithEvents P1Username As System.Web.UI.WebControls.TextBox

    Protected WithEvents ErrorMessage As System.Web.UI.WebControls.Label
    Protected WithEvents SubmitMigrate As System.Web.UI.WebControls.Button
    Protected WithEvents P1Password As System.Web.UI.HtmlControls.HtmlInputText
    Protected FavoritesServerControl1 As FavoritesServerControl.FavoritesServerControl


    Private LicenseKey As String
    ''' <summary>
    ''' Created in SubmitMigrate_Click and used by every recursive CreateCategory call, so it must
    ''' be set before the first one.
    ''' </summary>
    Private Phase2Account As localhost.Account2
    ''' <summary>
    ''' Header objects are filled in SubmitMigrate_Click and attached to the proxy at the start of
    ''' each CreateCategory call.
    ''' </summary>
    Private UserHeader As New localhost.PassportIDHeader()
    Private LicenseKeyHeader As New localhost.LicenseeKeyHeader

    Private Const MISCONFIGURED_MESSAGE As String = "This web site is not configured for performing Phase I Favorites migration.  An administrator must configure the FavoritesServicePhaseILicenseeName, FavoritesServicePhaseILicenseePassword, FavoritesServicePhaseILogonServiceUrl, and FavoritesServicePhaseIAccountServiceUrl application settings in Web.Config."


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub SubmitMigrate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SubmitMigrate.Click

        Dim phaseILogonService As com.seltarel.wwwold.Logon
        Dim phaseIAccount As com.seltarel.wwwold1.Account


        Dim PassportIdent As PassportIdentity = CType(Page.User.Identity, PassportIdentity)

        ' Migrated items are stored under the current Passport ID, so an anonymous request stops
        ' here with a message.
        If (PassportIdent.IsAuthenticated = False) Then
            ErrorMessage.Text = "You must be signed in with .NET Passport before migrating Favorites."
            Exit Sub
        End If

        'get the license key for phase I
        Dim LicenseeName As String = System.Configuration.ConfigurationSettings.AppSettings.Item("FavoritesServicePhaseILicenseeName")
        Dim LicenseePassword As String = System.Configuration.ConfigurationSettings.AppSettings.Item("FavoritesServicePhaseILicenseePassword")
        phaseILogonService = New com.seltarel.wwwold.Logon
        Dim phaseILogonUrl As String = System.Configuration.ConfigurationSettings.AppSettings.Item("FavoritesServicePhaseILogonServiceUrl")

        ' Each setting must be present and non-empty; otherwise the page shows the configuration
        ' message and nothing is called.
        If (LicenseeName Is Nothing Or LicenseeName = String.Empty Or LicenseePassword Is Nothing Or LicenseePassword = String.Empty Or phaseILogonUrl Is Nothing Or phaseILogonUrl = String.Empty) Then
            ErrorMessage.Text = MISCONFIGURED_MESSAGE
            Exit Sub
        End If

        phaseILogonService.Url = phaseILogonUrl
        LicenseKey = phaseILogonService.LicenseKeyLogon(LicenseeName, LicenseePassword)

        '---------------------------
        '- Get the Phase I Favorites
        '--------------------------
        phaseIAccount = New com.seltarel.wwwold1.Account
        Dim phaseIAccountUrl As String = System.Configuration.ConfigurationSettings.AppSettings.Item("FavoritesServicePhaseIAccountServiceUrl")

        If (phaseIAccountUrl Is Nothing Or phaseIAccountUrl = String.Empty) Then
            ErrorMessage.Text = MISCONFIGURED_MESSAGE
            Exit Sub
        End If

        phaseIAccount.Url = phaseIAccountUrl
        Dim PhaseIFavoritesAsXml As String = phaseIAccount.GetFavorites(LicenseKey, P1Username.Text, P1Password.Value)

        Dim phaseIXml As New XmlDocument
        ' Clearing the resolver keeps LoadXml from fetching external DTDs or entities that the
        ' returned document references.
        phaseIXml.XmlResolver = Nothing
        phaseIXml.LoadXml(PhaseIFavoritesAsXml)

        '------------------------------------------------------------
        '- Log on the Favorites Component again to obtain the license
        '- key for our web site license
        '------------------------------------------------------------
        Dim phaseIILogonService As New FavoritesServerControl.com.seltarel.www.Logon
        phaseIILogonService.Url = System.Configuration.ConfigurationSettings.AppSettings.Item("FavoritesServiceLogonServiceUrl")
        LicenseKey = phaseIILogonService.Logon(System.Configuration.ConfigurationSettings.AppSettings.Item("FavoritesServiceLicenseeName"), System.Configuration.ConfigurationSettings.AppSettings.Item("FavoritesServiceLicenseePassword"))

        '---------------------------
        '- Begin migrating favorites
        '---------------------------
        Phase2Account = New localhost.Account2
        Phase2Account.Url = System.Configuration.ConfigurationSettings.AppSettings.Item("FavoritesServiceAccountServiceUrl")
        ' The Passport user name identifies the Phase II account that receives the migrated items.
        UserHeader.passportID = Page.User.Identity.Name
        LicenseKeyHeader.licenseeKey = LicenseKey



        ' The document must have a Category root element; migration starts there with parent ID 0.
        Dim RootNode As XmlElement = phaseIXml.SelectSingleNode("/Category")

        'begin the recursive adding
        CreateCategory(RootNode, 0)

        ' force the favorites customer account server control to refresh
        Me.FavoritesServerControl1.DataBind()

    End Sub

    Private Sub CreateCategory(ByVal CategoryNode As XmlElement, ByVal ParentID As Int64)
        ' Headers are reassigned on every call, so each recursion level sends the same licensee
        ' key and Passport ID.
        Phase2Account.LicenseeKeyHeaderValue = LicenseKeyHeader
        Phase2Account.PassportIDHeaderValue = UserHeader

        Dim CatName As String = CategoryNode.SelectSingleNode("CatName").InnerText
        ' An empty name is replaced so the category can still be created.
        If (CatName = "") Then
            CatName = "Phase I Root Category"
        End If

        Dim CategoryID As Int64

        ' Retries until the add succeeds; each ObjectAlreadyExists fault adds one leading
        ' underscore, so a clash on Work tries _Work, then __Work. On any other fault the message
        ' is set, and this category's favorites and children are not migrated.
        While (True)
            Try
                ' ParentID is narrowed to Int32 for the call; the returned ID becomes the parent
                ' for this category's favorites and child categories.
                CategoryID = Phase2Account.AddCategory(CType(ParentID, Int32), CatName)
            Catch detailException As SoapException
                If FavoritesError(detailException) = FavoritesException.ObjectAlreadyExists Then
                    ' provide a prefix to this name to avoid duplicate categories
                    CatName = "_" & CatName
                    Continue While
                Else
                    ErrorMessage.Text = "An error occured migrating your Phase I favorites.  Try again later."
                    Exit Sub
                End If
            End Try
            Exit While
        End While

        ' add all this categories favorites
        For Each Favorite As XmlElement In CategoryNode.SelectNodes("Favorite")
            Dim FavName As String = Favorite.SelectSingleNode("FavName").InnerText
            ' Uses the same underscore retry for favorites; on any other fault only this favorite
            ' is skipped and the loop moves on to the next one.
            While (True)
                Try
                    Phase2Account.AddFavorite(FavName, Favorite.SelectSingleNode("FavURI").InnerText, CategoryID)
                    Exit While
                Catch detailException As SoapException
                    If FavoritesError(detailException) = FavoritesException.ObjectAlreadyExists Then
                        ' provide a prefix to this name to avoid duplicate favorites
                        FavName = "_" & FavName
                    Else
                        ErrorMessage.Text = "An error occured migrating your Phase I favorites.  Try again later."
                        Exit While
                    End If
                End Try
            End While
        Next

        ' recursively add all child categories
        Dim ChildCategories As XmlNodeList = CategoryNode.SelectNodes("Category")
        ' Children are created after their parent, because they need its CategoryID as their
        ' parent ID.
        For Each childCat As XmlElement In ChildCategories
            CreateCategory(childCat, CategoryID)
        Next

    End Sub

    ''' <summary>
    ''' Returns the integer in the fault's detail text, e.g. a detail of "5" gives 5. A missing or
    ''' non-numeric detail gives Success, which callers handle as a general error because it is not
    ''' ObjectAlreadyExists.
    ''' </summary>
    Private Function FavoritesError(ByVal e As SoapException) As Integer
        If e.Detail Is Nothing THen
            Return FavoritesException.Success
        Else
            If IsNumeric(e.Detail.InnerText) Then
                Return CInt(e.Detail.InnerText)
            Else
                Return FavoritesException.Success
            End If
        End If
    End Function

End Class
