' Shows a signed-in Passport user's favorites, fetched from a remote SOAP account service, as an
' indented tree of folders and links, and lets the user add, rename, delete, move and copy them.
' Requests arrive two ways: script postbacks with "&"-separated arguments go to
' RaisePostBackEvent, and form posts carrying a FavoritesServerControlCommand field go to
' LoadPostData. Both call one wrapper per operation and then rebind. Each wrapper first calls
' InitKeyAndProxy, which gets a licensee key cached in Application state and builds the account
' proxy with key and Passport headers; on fault 1002 the wrapper clears the key and calls itself
' again. DataBind keeps the fetched root Category in view state for Render, while cookies hold the
' read-only mode and which folders are collapsed.
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.Security
Imports System.Xml.Serialization
Imports FavoritesServerControl.com.seltarel.www
Imports FavoritesServerControl.com.seltarel.www1
Imports System.Drawing

''' <summary>
''' The tag prefix comes from the page's registration. ASP.NET routes form fields to LoadPostData
''' when the posted form holds a field named by this control's UniqueID, and the add-user form in
''' Render writes such a field.
''' </summary>
<DefaultProperty("Text"), _
ToolboxData("<{0}:FavoritesServerControl runat=server></{0}:FavoritesServerControl>")> _
Public Class FavoritesServerControl
    Inherits WebControls.WebControl
    Implements IPostBackEventHandler, IPostBackDataHandler

    Public Event CalledWithNoUser()

    Private Const NO_FAVORITES As String = "<font color='red'>Favorites Unavailable</font>"
    ''' <summary>
    ''' Root-relative folder for images and client script. ImagePath and RegisterClientScript both
    ''' build on it, so those files must be served from this path.
    ''' </summary>
    Private Const SUPPORTING_FILES_PATH As String = "/aspnet_client/FavoritesServerControl/2_0_0_0/"
    ''' <summary>
    ''' Per-request copy of the application-wide key, filled by GetLicenseKey.
    ''' </summary>
    Private LicenseKey As String
    ''' <summary>
    ''' Lives on the control instance, so it starts False on every request. It blocks a second logon
    ''' after ClearLicenseKey, which ends the retry recursion.
    ''' </summary>
    Private LoggedOn As Boolean
    ''' <summary>
    ''' Created lazily by InitProxy and set to Nothing by ClearLicenseKey, so the next InitProxy
    ''' rebuilds it with headers holding the new key.
    ''' </summary>
    Private AccountProxy As Account2

    ''' <summary>
    ''' Set when the service reports fault 1005 or AddUser fails. Render then shows the e-mail form
    ''' instead of the toolbar and tree.
    ''' </summary>
    Private PromptToAddUser As Boolean = False
    ''' <summary>
    ''' Status text for this request only. Each wrapper resets it to Nothing before calling the
    ''' service. Render shows it in a grey row, or under the add-user prompt.
    ''' </summary>
    Private DisplayStatus As String

    ''' <summary>
    ''' Set by Render before any tree rows are drawn. RenderFavorite and RenderCategory read
    ''' _BackColor, so they give correct colours only when called from within Render.
    ''' </summary>
    Friend _BackColor As String
    Friend _BorderColor As String

    ''' <summary>
    ''' Set in OnLoad, and also in LoadPostData, because post data is loaded before OnLoad runs.
    ''' </summary>
    Private Passport As PassportIdentity

    ''' <summary>
    ''' Absolute URL of the current request, built in OnLoad. It is the return address passed to
    ''' LoginUser.
    ''' </summary>
    Private ThisUrl As String

    ''' <summary>
    ''' Each nesting level widens a transparent spacer image by this many pixels; depth 3 gives a
    ''' 30-pixel spacer.
    ''' </summary>
    Private Const PIXEL_INDENT As Integer = 10

    ''' <summary>
    ''' Kept in view state so a postback that does not rebind can still render the tree without
    ''' calling the service. The Category graph must be serializable for view state to save it.
    ''' </summary>
    Private Property RootCategory() As Category
        Get
            Return CType(ViewState(UniqueName("RootCategory")), Category)
        End Get
        Set(ByVal Value As Category)
            ViewState(UniqueName("RootCategory")) = Value
        End Set
    End Property

    Private Property FavoritesListXML() As String
        Get
            Return CType(ViewState(UniqueName("FavoritesListXML")), String)
        End Get
        Set(ByVal Value As String)
            ' Nothing and "" both remove the key, so the getter returns Nothing for either and an
            ' empty string is never stored.
            If Value Is Nothing Then
                ViewState.Remove(UniqueName("FavoritesListXML"))
            ElseIf Value = "" Then
                ViewState.Remove(UniqueName("FavoritesListXML"))
            Else
                ViewState(UniqueName("FavoritesListXML")) = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' A browser deletes a cookie only when it receives the cookie again with an expiry that has
    ''' passed, so a copy is sent back expiring now.
    ''' </summary>
    Private Sub RemoveCookie(ByVal Name As String)
        ' Without this check, a name the browser never sent would create a new, already expired
        ' cookie.
        If Not page.Request.Cookies(Name) Is Nothing Then
            Dim Cookie As New HttpCookie(Name, _
                Page.Request.Cookies(Name).Value)
            Cookie.Path = String.Empty 'don't append the server control's name to the cookie path
            Cookie.Expires = Now()
            Page.Response.SetCookie(Cookie)
            ' Also drops it from the request collection, so IsReadOnly and RenderCategory, which
            ' read Request.Cookies later in the same request, see it gone.
            Page.Request.Cookies.Remove(Name)
        End If
    End Sub

    ''' <summary>
    ''' Writes a session cookie (no Expires) to the response and mirrors the value into the request
    ''' collection, so reads later in this request already see the new value.
    ''' </summary>
    Private Sub SetCookie(ByVal Name As String, ByVal Value As String)
        Dim Cookie As New HttpCookie(Name, Value)
        Cookie.Path = String.Empty
        Page.Response.SetCookie(Cookie)
        If Not Page.Request.Cookies(Name) Is Nothing Then
            ' Updates an existing request cookie in place; adding a second cookie with the same
            ' name would leave two entries.
            Page.Request.Cookies(Name).Value = Value
        Else
            Page.Request.Cookies.Add(Cookie)
        End If
    End Sub

    ''' <summary>
    ''' The mode lives in a cookie, not in view state, so it persists across pages. A missing cookie
    ''' means read-only, so only False is ever stored. A value CBool cannot parse falls into Catch
    ''' and also yields True. Example: a cookie holding "False" gives False, which is organize mode.
    ''' </summary>
    <DefaultValue(True)> _
    Public Property IsReadOnly() As Boolean
        Get
            Try
                If Page.Request.Cookies("FavoritesServerControl_IsReadOnly") Is Nothing Then
                    Return True
                Else
                    Return CBool(Page.Request.Cookies("FavoritesServerControl_IsReadOnly").Value)
                End If
            Catch
                Return True
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' Read-only is the default, so True is stored by deleting the cookie.
            If Value Then
                Me.RemoveCookie("FavoritesServerControl_IsReadOnly")
            Else
                SetCookie("FavoritesServerControl_IsReadOnly", CStr(Value))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Removing the shared key makes the next GetLicenseKey log on again. The proxy is dropped
    ''' because its header still carries the old key.
    ''' </summary>
    Private Sub ClearLicenseKey()
        Page.Application.Remove("FavoritesServerControl_LicenseKey")
        AccountProxy = Nothing
    End Sub

    ''' <summary>
    ''' Returns True when a key is cached in Application state. Otherwise it logs on with the
    ''' licensee name and password from appSettings, caches the key, and returns whether that
    ''' worked. Failures are written to the event log and never thrown.
    ''' </summary>
    Private Function GetLicenseKey() As Boolean
        LicenseKey = CType(Page.Application("FavoritesServerControl_LicenseKey"), String)
        If Not LicenseKey Is Nothing Then
            Return True
        End If
        'logs on at most once a request, so that a key the service refuses again ends the retries
        If LoggedOn Then
            Return False
        End If
        LoggedOn = True
        ' The lock is held across logon and storage. Both catches return normally, so UnLock below
        ' always runs.
        Page.Application.Lock()

        Dim LogonProxy As New Logon
        LogonProxy.Url = ConfigurationSettings.AppSettings("FavoritesServiceLogonServiceUrl")

        Try
            Dim LicenseeName As String = ConfigurationSettings.AppSettings("FavoritesServiceLicenseeName")
            Dim LicenseePassword As String = ConfigurationSettings.AppSettings("FavoritesServiceLicenseePassword")
            LicenseKey = LogonProxy.Logon(LicenseeName, LicenseePassword)
            Page.Application("FavoritesServerControl_LicenseKey") = LicenseKey
            GetLicenseKey = True
        Catch e As SoapException
            'Is it a FavoritesFault?
            GetLicenseKey = False
            ' A fault without a detail element carries no service code, so its text and SOAP code
            ' name are logged. With detail, the detail text, which holds the code, is logged.
            If e.Detail Is Nothing Then
                WriteEvent("Logon Failed:" & e.ToString() & ":" & e.Code.Name & ":Non-Standard Fault", e)
            Else
                WriteEvent("Logon Failed:FavoritesFaultCode:" & e.Detail.InnerText, e)
            End If
        Catch e As Exception
            GetLicenseKey = False
            WriteEvent("Logon Failed:" & e.ToString() & ":" & e.Message, e)
        End Try
        Page.Application.UnLock()
    End Function

    ''' <summary>
    ''' SOAP faults whose detail number lies strictly between 1000 and 1999 return here unlogged, so
    ''' a message the caller set stays visible. Example: 1012 is dropped silently, while 2004 is
    ''' logged. Err.Description is the text Visual Basic records for the exception last caught.
    ''' </summary>
    Private Sub ReportError(ByRef e As Exception)
        If e.GetType().FullName = "System.Web.Services.Protocols.SoapException" Then
            Dim ErrorNumber As Integer = FavoritesError(CType(e, SoapException))
            If ErrorNumber > 1000 And ErrorNumber < 1999 Then
                Exit Sub
            End If
        End If
        ' Only a request from the loopback address gets the raw error text in place of the
        ' caller's message, so remote browsers keep the friendly text.
        If Page.Request.ServerVariables("REMOTE_ADDR") = "127.0.0.1" Then
            DisplayStatus = Err.Description
        End If
        WriteEvent(Err.Description, e)
    End Sub

    ''' <summary>
    ''' Creates the "Favorites" source in the Application log the first time one is needed, then
    ''' writes the message and the exception's stack trace joined by ":" as an error entry.
    ''' </summary>
    Private Sub WriteEvent(ByVal Message As String, ByVal e As Exception)
        Dim EventLog As New EventLog
        If Not EventLog.SourceExists("Favorites") Then
            EventLog.CreateEventSource("Favorites", "Application")
        End If
        EventLog.Source = "Favorites"
        EventLog.Log = "Application"
        EventLog.WriteEntry(Message & ":" & e.StackTrace, EventLogEntryType.Error)
    End Sub

    ''' <summary>
    ''' Turns the fault detail text into the service's error number; "1002" gives 1002. Missing or
    ''' non-numeric detail maps to FavoritesException.Success, which matches no Case in the callers
    ''' and so falls through to ReportError.
    ''' </summary>
    Private Function FavoritesError(ByVal e As SoapException) As Integer
        If e.Detail Is Nothing Then
            Return FavoritesException.Success
        ElseIf IsNumeric(e.Detail.InnerText) Then
            Return CInt(e.Detail.InnerText)
        Else
            Return FavoritesException.Success
        End If
    End Function

    ''' <summary>
    ''' Builds the proxy only when none exists. The key header is read from Application state, not
    ''' from the LicenseKey field, and the Passport name is the user ID header. Any exception while
    ''' building makes it return False.
    ''' </summary>
    Private Function InitProxy() As Boolean
        Dim KeyHeaderValue As LicenseeKeyHeader
        Dim PassportHeaderValue As PassportIDHeader
        InitProxy = True
        If AccountProxy Is Nothing Then
            Try
                AccountProxy = New Account2
                AccountProxy.Url = ConfigurationSettings.AppSettings("FavoritesServiceAccountServiceUrl")
                KeyHeaderValue = New LicenseeKeyHeader
                KeyHeaderValue.licenseeKey = Page.Application("FavoritesServerControl_LicenseKey")
                AccountProxy.LicenseeKeyHeaderValue = KeyHeaderValue
                PassportHeaderValue = New PassportIDHeader
                PassportHeaderValue.passportID = Passport.Name
                AccountProxy.PassportIDHeaderValue = PassportHeaderValue
            Catch
                Return False
            End Try
        End If
        Return InitProxy
    End Function

    ''' <summary>
    ''' A collapsed folder is marked by the presence of its cookie, since RenderCategory draws
    ''' children only when the cookie is missing. Absent or "True" becomes "False" (collapsed);
    ''' "False" is removed (expanded). Example: the first click on folder 7 collapses it, and the
    ''' second click expands it.
    ''' </summary>
    Private Sub FlipCat(ByVal FlipCatID As Long)
        Dim CookieName As String
        CookieName = UniqueName("_CatExpanded_" & CStr(FlipCatID))
        If Page.Request.Cookies(CookieName) Is Nothing Then
            SetCookie(CookieName, CStr(false))
        Else
            If CBool(Page.Request.Cookies(CookieName).Value) Then
                SetCookie(CookieName, CStr(false))
            Else
                RemoveCookie(CookieName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The argument is split on "&amp;"; piece 0 names the command and the rest are its parameters.
    ''' </summary>
    Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        Dim ArgumentBag As String()
        ArgumentBag = Split(eventArgument, "&")
        Select Case ArgumentBag(0)
            Case "FlipCat"
                FlipCat(ArgumentBag(1))
            Case "AddToFavorites"
                Dim title As String

                title = ArgumentBag(1)
                ' The title comes from document.title unescaped, so an "&" in it splits it
                ' further. Pieces 1 to n-2 are rejoined with spaces and the last piece is always
                ' the URL. Example: "AddToFavorites&News & Views&http%3A..." gives four pieces,
                ' and the title is "News " & " " & " Views".
                If ArgumentBag.Length > 3 Then
                    Dim i As Long
                    For i = 2 To ArgumentBag.Length - 2
                        title &= " " & ArgumentBag(i)
                    Next
                End If
                ' Unauthenticated users are sent to Passport sign-in, returning to ThisUrl.
                If Not Passport.IsAuthenticated Then
                    Passport.LoginUser(ThisUrl, 14400, True, Nothing, 1033, Context.Request.ServerVariables("SERVER_NAME"), 0, False, Nothing)
                End If
                ' UnescapeDataString reverses the EscapeDataString done in Render. Category 0 is
                ' passed as the target.
                AddFavorite(title, Uri.UnescapeDataString(ArgumentBag(ArgumentBag.Length - 1)), 0)
                DataBind()
            Case "OrganizeFavorites"
                ' Only a signed-in user can switch to edit mode; others are sent to sign-in first.
                If Not Passport.IsAuthenticated Then
                    Passport.LoginUser(ThisUrl, 0, True, Nothing, 1033, Context.Request.ServerVariables("SERVER_NAME"), 0, False, Nothing)
                Else
                    IsReadOnly = False
                End If
            Case "ShowFavorites"
                IsReadOnly = True
            Case "DeleteFavorite"
                ' CLng throws on a non-numeric ID, and nothing here catches it.
                DeleteFavorite(CLng(ArgumentBag(1)))
                DataBind()
            Case "DeleteCategory"
                DeleteCategory(CLng(ArgumentBag(1)))
                DataBind()
        End Select
    End Sub

    ''' <summary>
    ''' The UniqueID prefix keeps view state keys, cookies and element IDs of two instances on one
    ''' page apart. Example: with UniqueID "Fav1", folder 7's cookie is
    ''' "Fav1_FavoritesServerControl__CatExpanded_7".
    ''' </summary>
    Friend Function UniqueName(ByRef input As String) As String
        Return UniqueID & "_FavoritesServerControl_" & input
    End Function

    ''' <summary>
    ''' Acts only when the form carries FavoritesServerControlCommand, as posted by the add-user
    ''' form and the client script's edit forms. Returning True asks ASP.NET to call
    ''' RaisePostDataChangedEvent, which is empty. An unknown command returns False without
    ''' rebinding.
    ''' </summary>
    Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As System.Collections.Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
        Dim Action As Object

        If (Not postCollection("FavoritesServerControlCommand") Is Nothing) Then
            ' Post data is processed before OnLoad, so the identity may not be set yet.
            If Passport Is Nothing Then
                Passport = CType(Page.User.Identity, PassportIdentity)
            End If
            Select Case postCollection("FavoritesServerControlCommand")
                Case "RenameFavorite"
                    RenameFavorite(CLng(postCollection("FavoriteID")), postCollection("NewFavoriteName"))
                Case "RenameCategory"
                    RenameCategory(CLng(postCollection("CategoryID")), postCollection("NewCategoryName"))
                Case "AddCategory"
                    AddCategory(CLng(postCollection("ParentID")), postCollection("NewFavoritesCategoryName"))
                Case "AddFavorite"
                    AddFavorite(postCollection("FriendlyName"), postCollection("FavoritesNewURI"), CLng(postCollection("ParentID")))
                Case "MoveFavorite"
                    MoveFavorite(CInt(postCollection("FavID")), CInt(postCollection("CatID")))
                Case "CopyFavorite"
                    CopyFavorite(CInt(postCollection("FavID")), CInt(postCollection("CatID")))
                ' On success it replays the action GetFavorites or AddFavorite saved when the
                ' service reported fault 1005. "GetFavorites" needs nothing beyond the rebind
                ' below. The saved entries are removed, so a later AddUser does not repeat the
                ' action.
                Case "AddUser"
                    If AddUser(postCollection("Email")) Then
                        Action = ViewState("AddUserAction")
                        Select Case Action
                            Case "GetFavorites"
                            Case "AddFavorite"
                                ' These values were put in view state by AddFavorite in an earlier
                                ' request, when it first hit fault 1005.
                                AddFavorite(CType(ViewState("AddFavoriteFriendlyName"), String), CType(ViewState("AddFavoriteURI"), String), CType(ViewState("AddFavoriteCategoryID"), Long))
                                ViewState.Remove("AddFavoriteFriendlyName")
                                ViewState.Remove("AddFavoriteURI")
                                ViewState.Remove("AddFavoriteCategoryID")
                            Case "OrganizeFavorites"
                                IsReadOnly = False
                        End Select
                        ViewState.Remove("AddUserAction")
                        DataBind()
                    Else
                        ' Keeps the prompt up, with the status shown under it, so the user can
                        ' retry.
                        PromptToAddUser = True
                        DisplayStatus = "Could not validate Passport Email Address."
                    End If
            Case Else
                Return False
            End Select
            ' Runs for every handled command, so the tree shows the change in this response. A
            ' successful AddUser binds twice.
            DataBind()
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Registers the Passport name with the given e-mail address. It returns True only when the
    ''' call does not throw; fault 1002 refreshes the key and tries again.
    ''' </summary>
    Private Function AddUser(ByVal EmailAddress As String) As Boolean
        AddUser = False
        InitKeyAndProxy()
        Try
            AccountProxy.AddUser(Passport.Name, EmailAddress)
            AddUser = True
        Catch e As SoapException
            Dim ErrorNumber As Integer = FavoritesError(e)
            Select Case ErrorNumber
                Case 1002
                    ClearLicenseKey()
                    AddUser = AddUser(EmailAddress)
                Case Else
                    ReportError(e)
            End Select
        Catch e As Exception
            ReportError(e)
        End Try
    End Function

    ''' <summary>
    ''' True only when a key is available and the proxy either already exists or could be built.
    ''' </summary>
    Private Function InitKeyAndProxy() As Boolean
        InitKeyAndProxy = False
        If GetLicenseKey() Then
            If AccountProxy Is Nothing Then
                If InitProxy() Then
                    InitKeyAndProxy = True
                End If
            Else
                InitKeyAndProxy = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing on any failure, so DataBind stores Nothing and Render draws no tree.
    ''' </summary>
    Private Function GetFavorites() As Category
        GetFavorites = Nothing
        ' After fault 1002 clears the key, the recursive call lands here; GetLicenseKey refuses a
        ' second logon in the same request, so the recursion ends with this message.
        If Not InitKeyAndProxy() Then
            DisplayStatus = "Favorites are Unavailable"
            Exit Function
        End If
        Try
            Return AccountProxy.GetFavorites()
        Catch e As SoapException
            Select Case FavoritesError(e)
                Case 1002
                    ClearLicenseKey()
                    Return GetFavorites()
                ' The service does not know this Passport user. The action is recorded so
                ' LoadPostData can replay it once AddUser succeeds.
                Case 1005
                    ViewState("AddUserAction") = "GetFavorites"
                    PromptToAddUser = True
                Case Else
                    ReportError(e)
            End Select
        Catch e As Exception
            ReportError(e)
        End Try
    End Function

    ''' <summary>
    ''' The same pattern is used by every edit wrapper below. It clears the status, ensures key and
    ''' proxy, and calls the service. On fault 1002 it drops the key and calls itself. Known codes
    ''' get a user message, and ReportError then logs or suppresses the fault by its number.
    ''' </summary>
    Private Sub DeleteFavorite(ByVal FavID As Long)
        DisplayStatus = Nothing
        InitKeyAndProxy()
        Try
            AccountProxy.DeleteFavorite(FavID)
        Catch e As SoapException
            Select Case FavoritesError(e)
                Case 1002
                    ClearLicenseKey()
                    DeleteFavorite(FavID)
                    ' Returns so the fault that started the retry is not reported after the retry
                    ' has handled the work.
                    Exit Sub
                Case 1009
                    DisplayStatus = "The indicated Favorite does not exist."
                Case 2008
                    DisplayStatus = "Could not delete one of the Favorites."
            End Select
            ' For codes between 1000 and 1999, ReportError returns silently and the message above
            ' stays. A code such as 2008 is logged, and on local requests its text replaces the
            ' message.
            ReportError(e)
        Catch e As Exception
            ReportError(e)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a folder by ID, with the same retry and reporting pattern as DeleteFavorite.
    ''' </summary>
    Private Sub DeleteCategory(ByVal CatID As Long)
        DisplayStatus = Nothing
        InitKeyAndProxy()
        Try
            AccountProxy.DeleteCategory(CatID)
        Catch e As SoapException
            Select Case FavoritesError(e)
                Case 1002
                    ClearLicenseKey()
                    DeleteCategory(CatID)
                    Exit Sub
                Case 2008
                    DisplayStatus = "Could not delete one of the Favorites."
                Case 2009
                    DisplayStatus = "Could not delete the Category."
            End Select
            ReportError(e)
        Catch e As Exception
            ReportError(e)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a link under CategoryID, which is 0 when it comes from the toolbar. On fault 1005 the
    ''' arguments are saved to view state for replay after AddUser.
    ''' </summary>
    Private Function AddFavorite(ByVal FriendlyName As String, ByVal URI As String, ByVal CategoryID As Long)
        DisplayStatus = Nothing
        InitKeyAndProxy()
        Try
            AccountProxy.AddFavorite(FriendlyName, URI, CategoryID)
        Catch e As SoapException
            Select Case FavoritesError(e)
                Case 1002
                    ClearLicenseKey()
                    AddFavorite(FriendlyName, URI, CategoryID)
                    Exit Function
                Case 1005
                    ViewState("AddUserAction") = "AddFavorite"
                    ViewState("AddFavoriteFriendlyName") = FriendlyName
                    ViewState("AddFavoriteURI") = URI
                    ViewState("AddFavoriteCategoryID") = CategoryID
                    PromptToAddUser = True
                    ' Returns before ReportError, so this expected case is neither logged nor
                    ' shown as an error.
                    Exit Function
                Case 1010
                    DisplayStatus = "The Friendly Name of the favorite must be at least one character long."
                Case 1011
                    DisplayStatus = "The URL is not in a valid format."
                Case 1012
                    DisplayStatus = "The category for this favorite does not exist."
                Case 1013
                    DisplayStatus = "There is already a favorite with that name in this category."
                Case 1015
                    DisplayStatus = "The friendly name for the favorite is too long."
                Case 2004
                    DisplayStatus = "The favorite could not be added due to a failure on the server."
            End Select
            ReportError(e)
        Catch e As Exception
            ReportError(e)
        End Try
    End Function

    ''' <summary>
    ''' Copies a favorite into another folder; the error codes match those of MoveFavorite.
    ''' </summary>
    Private Sub CopyFavorite(ByVal FavID As Long, ByVal CatID As Long)
        DisplayStatus = Nothing
        InitKeyAndProxy()
        Try
            AccountProxy.CopyFavoriteToNewCategory(FavID, CatID)
        Catch e As SoapException
            Select Case FavoritesError(e)
                Case 1002
                    ClearLicenseKey()
                    CopyFavorite(FavID, CatID)
                    Exit Sub
                Case 1009
                    DisplayStatus = "The favorite does not exist."
                Case 1012
                    DisplayStatus = "The destination category does not exist."
                Case 1013
                    DisplayStatus = "There is already a favorite with that name in this parent category."
                Case 2013
                    DisplayStatus = "The favorite could not created due to a failure on the server."
            End Select
            ReportError(e)
        Catch e As Exception
            ReportError(e)
        End Try
    End Sub

    ''' <summary>
    ''' Moves a favorite into another folder. The client script posts this when an icon is dragged
    ''' onto a folder row.
    ''' </summary>
    Private Sub MoveFavorite(ByVal FavID As Long, ByVal CatID As Long)
        DisplayStatus = Nothing
        InitKeyAndProxy()
        Try
            AccountProxy.MoveFavorite(FavID, CatID)
        Catch e As SoapException
            Select Case FavoritesError(e)
                Case 1002
                    ClearLicenseKey()
                    MoveFavorite(FavID, CatID)
                    Exit Sub
                Case 1009
                    DisplayStatus = "The favorite does not exist."
                Case 1012
                    DisplayStatus = "The destination category does not exist."
                Case 1013
                    DisplayStatus = "There is already a favorite with that name in this parent category."
                Case 2013
                    DisplayStatus = "The favorite could not moved due to a failure on the server."
            End Select
            ReportError(e)
        Catch e As Exception
            ReportError(e)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a subfolder of ParentID. The duplicate-name case uses the named FavoritesException
    ''' constant instead of a literal.
    ''' </summary>
    Private Sub AddCategory(ByVal ParentID As Long, ByVal CatName As String)
        DisplayStatus = Nothing
        InitKeyAndProxy()
        Try
            AccountProxy.AddCategory(ParentID, CatName)
        Catch e As SoapException
            Select Case FavoritesError(e)
                Case 1002
                    ClearLicenseKey()
                    AddCategory(ParentID, CatName)
                    Exit Sub
                Case 1012
                    DisplayStatus = "The Parent Category does not exist."
                Case FavoritesException.ObjectAlreadyExists
                    DisplayStatus = "There is already a category with that name in this parent category."
                Case 1016
                    DisplayStatus = "The category name cannot be empty"
                Case 1017
                    DisplayStatus = "The friendly name for the category is too long."
                Case 2005
                    DisplayStatus = "The category could not be added due to a failure on the server."
            End Select
            ReportError(e)
        Catch e As Exception
            ReportError(e)
        End Try
    End Sub

    ''' <summary>
    ''' Renames a folder, with the same retry and reporting pattern as AddCategory.
    ''' </summary>
    Private Sub RenameCategory(ByVal ID As Long, ByVal NewName As String)
        DisplayStatus = Nothing
        InitKeyAndProxy()
        Try
            AccountProxy.RenameCategory(ID, NewName)
        Catch e As SoapException
            Select Case FavoritesError(e)
                Case 1002
                    'used the wrong licensee key...try to get another one.
                    ClearLicenseKey()
                    RenameCategory(ID, NewName)
                    Exit Sub
                Case 1012
                    DisplayStatus = "The Category does not exist."
                Case FavoritesException.ObjectAlreadyExists
                    DisplayStatus = "There is already a category with that name in this parent category."
                Case 1016
                    DisplayStatus = "The category name cannot be empty"
                Case 1017
                    DisplayStatus = "The friendly name for the category is too long."
                Case 2012
                    DisplayStatus = "The category could not be renamed due to a failure on the server."
            End Select
            ReportError(e)
        Catch e As Exception
            ReportError(e)
        End Try
    End Sub

    ''' <summary>
    ''' Renames a favorite. The codes follow AddFavorite, except that 1005 gets no replay.
    ''' </summary>
    Private Sub RenameFavorite(ByVal ID As Long, ByVal NewName As String)
        DisplayStatus = Nothing
        InitKeyAndProxy()
        Try
            AccountProxy.RenameFavorite(ID, NewName)
        Catch e As SoapException
            Select Case FavoritesError(e)
                Case 1002
                    'used the wrong licensee key...try to get another one.
                    ClearLicenseKey()
                    RenameFavorite(ID, NewName)
                    Exit Sub
                Case 1009
                    DisplayStatus = "The Favorite does not exist."
                Case 1010
                    DisplayStatus = "The friendly name for the favorite must have at least one character."
                Case 1013
                    DisplayStatus = "There is already a favorite with that name in this category."
                Case 1015
                    DisplayStatus = "The frielndly name for the favorite is too long."
                Case 2004
                    DisplayStatus = "The favorite could not be renamed due to a failure on the server."
            End Select
            ReportError(e)
        Catch e As Exception
            ReportError(e)
        End Try
    End Sub

    ''' <summary>
    ''' Masking with &amp;HFFFFFF drops the alpha byte, and Hex drops leading zeros, so the loop
    ''' pads back to six digits. Example: Navy has ARGB &amp;HFF000080, which masks to &amp;H80,
    ''' gives "80", pads to "000080" and returns "#000080".
    ''' </summary>
    Public Function RGBtoHTMLColor(ByVal Color As System.Drawing.Color) As String
        RGBtoHTMLColor = Hex(Color.ToArgb() And &HFFFFFF)
        While RGBtoHTMLColor.Length < 6
            RGBtoHTMLColor = "0" & RGBtoHTMLColor
        End While
        RGBtoHTMLColor = "#" & RGBtoHTMLColor
    End Function

    ''' <summary>
    ''' Writes an outer bordered table holding an inner table with a caption row. Below it comes
    ''' either the add-user form or the toolbar, status and folder tree. Passport must already be
    ''' set by OnLoad, since it is read without a check.
    ''' </summary>
    Protected Overloads Overrides Sub Render(ByVal writer As HtmlTextWriter)
        'Start general window element; represents a rounded box with a title 
        'bar and two inner columns for status bar and 
        'text display.
        If BorderColor.Equals(Color.Empty) Then
            ' Color.Empty means the property was never set, so a fixed default colour is used.
            _BorderColor = "#6699cc"
        Else
            _BorderColor = RGBtoHTMLColor(BorderColor)
        End If

        writer.AddAttribute(HtmlTextWriterAttribute.Border, "2")
        writer.AddAttribute(HtmlTextWriterAttribute.Cellspacing, "0")
        writer.AddAttribute(HtmlTextWriterAttribute.Cellpadding, "0")
        writer.AddAttribute(HtmlTextWriterAttribute.Bordercolor, _BorderColor)
        writer.AddAttribute(HtmlTextWriterAttribute.Align, "right")
        writer.RenderBeginTag(HtmlTextWriterTag.Table)

        writer.AddAttribute(HtmlTextWriterAttribute.Valign, "middle")
        writer.RenderBeginTag(HtmlTextWriterTag.Tr)

        writer.AddAttribute(HtmlTextWriterAttribute.Align, "left")
        writer.AddAttribute(HtmlTextWriterAttribute.Valign, "middle")
        writer.RenderBeginTag(HtmlTextWriterTag.Td)

        writer.AddAttribute(HtmlTextWriterAttribute.Width, "100%")
        writer.AddAttribute(HtmlTextWriterAttribute.Border, "0")
        writer.AddAttribute(HtmlTextWriterAttribute.Cellspacing, "0")
        writer.AddAttribute(HtmlTextWriterAttribute.Cellpadding, "0")
        writer.RenderBeginTag(HtmlTextWriterTag.Table)

        writer.RenderBeginTag(HtmlTextWriterTag.Tr)
        'Render Window Caption Bar
        writer.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        writer.AddAttribute(HtmlTextWriterAttribute.Bgcolor, _BorderColor)
        writer.AddAttribute(HtmlTextWriterAttribute.Colspan, "2")
        writer.AddStyleAttribute(HtmlTextWriterStyle.Color, "white")
        writer.AddStyleAttribute(HtmlTextWriterStyle.FontFamily, "Verdana, Arial, Helvetica, sans-serif")
        writer.AddStyleAttribute(HtmlTextWriterStyle.FontSize, "xsmall")

        writer.RenderBeginTag(HtmlTextWriterTag.Td)
        'Render Window Icon
        writer.AddAttribute(HtmlTextWriterAttribute.Src, ImagePath("doc_window.jpg"))
        writer.AddAttribute(HtmlTextWriterAttribute.Width, "37")
        writer.AddAttribute(HtmlTextWriterAttribute.Height, "19")
        writer.AddAttribute("hspace", "5")
        writer.RenderBeginTag(HtmlTextWriterTag.Img)
        writer.RenderEndTag()
        ' The caption names the user only when signed in and not being prompted, trying the
        ' nickname, then the first name, then a generic label. The name is HTML-encoded.
        If Passport.IsAuthenticated And Not PromptToAddUser Then
            Dim UserName As String = "Favorites for "
            If Passport("Nickname") Is Nothing Or Passport("Nickname") = "" Then
                If Passport("FirstName") Is Nothing Or Passport("FirstName") = "" Then
                    UserName &= "Passport User"
                Else
                    UserName &= Passport("FirstName")
                End If
            Else
                UserName &= Passport("Nickname")
            End If

            writer.Write(HttpUtility.HtmlEncode(UserName))
        End If
        writer.RenderEndTag()
        writer.RenderEndTag()

        'Render Status Column
        writer.RenderBeginTag(HtmlTextWriterTag.Tr)
        If BackColor.Equals(Color.Empty) Then
            _BackColor = "#f1f1f1"
        Else
            _BackColor = RGBtoHTMLColor(BackColor)
        End If
        writer.AddAttribute(HtmlTextWriterAttribute.Bgcolor, _BackColor)
        writer.AddAttribute(HtmlTextWriterAttribute.Colspan, "2")
        writer.AddAttribute(HtmlTextWriterAttribute.Valign, "middle")
        writer.RenderBeginTag(HtmlTextWriterTag.Td)
        ' The e-mail form posts back with the command field set to AddUser. The extra hidden field
        ' named UniqueID is what makes ASP.NET send the post to this control's LoadPostData.
        If PromptToAddUser Then
            writer.Write("Please validate your Microsoft® .NET Passport email address for the Favorites Service.")
            If Not DisplayStatus Is Nothing Then
                writer.Write("<br>" & DisplayStatus)
            End If
            writer.RenderEndTag()
            writer.RenderEndTag()
            writer.RenderBeginTag(HtmlTextWriterTag.Tr)
            writer.AddAttribute(HtmlTextWriterAttribute.Bgcolor, _BackColor)
            writer.AddAttribute(HtmlTextWriterAttribute.Align, "center")
            writer.RenderBeginTag(HtmlTextWriterTag.Td)

            writer.AddAttribute(HtmlTextWriterAttribute.Type, "text")
            writer.AddAttribute(HtmlTextWriterAttribute.Name, "Email")
            ' Prefills the box with the profile's preferred address when Passport has one.
            If Not Passport("PreferredEmail") Is Nothing Then
                writer.AddAttribute(HtmlTextWriterAttribute.Value, Passport("PreferredEmail"))
            End If
            writer.RenderBeginTag(HtmlTextWriterTag.Input)
            writer.RenderEndTag()
            writer.AddAttribute(HtmlTextWriterAttribute.Name, "FavoritesServerControlCommand")
            writer.AddAttribute(HtmlTextWriterAttribute.Value, "AddUser")
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "Hidden")
            writer.RenderBeginTag(HtmlTextWriterTag.Input)
            writer.RenderEndTag()
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            writer.AddAttribute(HtmlTextWriterAttribute.Value, "FavoritesServerControl")
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "Hidden")
            writer.RenderBeginTag(HtmlTextWriterTag.Input)
            writer.RenderEndTag()


            writer.RenderEndTag()
            writer.RenderEndTag()
            writer.RenderBeginTag(HtmlTextWriterTag.Tr)
            writer.AddAttribute(HtmlTextWriterAttribute.Bgcolor, _BackColor)
            writer.AddAttribute(HtmlTextWriterAttribute.Align, "center")
            writer.RenderBeginTag(HtmlTextWriterTag.Td)
            writer.RenderBeginTag(HtmlTextWriterTag.I)
            writer.Write("The Favorites Service will only use your email address to validate your .NET Passport.  It will not be stored or used in any other fashion.")
            writer.RenderEndTag()
            writer.RenderEndTag()
            writer.RenderEndTag()

        Else

            'Render Toolbar
            'Add Favorites Button
            writer.AddAttribute(HtmlTextWriterAttribute.Src, ImagePath("addfavorites.jpg"))
            writer.AddAttribute(HtmlTextWriterAttribute.Width, "16")
            writer.AddAttribute(HtmlTextWriterAttribute.Height, "16")
            writer.AddAttribute("vspace", "5")
            writer.AddAttribute("hspace", "10")
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()

            writer.AddStyleAttribute(HtmlTextWriterStyle.FontFamily, "Verdana, Arial, Helvetica, sans-serif")
            writer.AddStyleAttribute(HtmlTextWriterStyle.FontSize, "xsmall")
            Try
                'the address goes escaped, so that it holds no quote or ampersand; %25 because the
                'browser unescapes a javascript: link once before it runs it
                writer.AddAttribute(HtmlTextWriterAttribute.Href, _
                    "javascript:__doPostBack('" & UniqueID & _
                    "', 'AddToFavorites&' + document.title + '&" & _
                    Replace(Uri.EscapeDataString(Page.Request.Url.AbsoluteUri), "%", "%25") & "')")
            Catch e As Exception
                ' Falls back to a fixed external address if the request URL cannot be read.
                writer.AddAttribute(HtmlTextWriterAttribute.Href, "http://msdn.microsoft.com")
            End Try
            writer.RenderBeginTag(HtmlTextWriterTag.A)
            writer.Write("Add To Favorites")
            writer.RenderEndTag()
            writer.RenderEndTag()
            writer.RenderEndTag()

            writer.RenderBeginTag(HtmlTextWriterTag.Tr)
            writer.AddAttribute(HtmlTextWriterAttribute.Bgcolor, _BackColor)
            writer.AddAttribute(HtmlTextWriterAttribute.Valign, "middle")
            writer.AddAttribute(HtmlTextWriterAttribute.Colspan, "2")
            writer.RenderBeginTag(HtmlTextWriterTag.Td)
            'OrganizeFavoritesButton/ShowFavoritesButton
            If IsReadOnly Then
                writer.AddAttribute(HtmlTextWriterAttribute.Src, ImagePath("organizefavorites.jpg"))
            Else
                writer.AddAttribute(HtmlTextWriterAttribute.Src, ImagePath("showfavorites.jpg"))
            End If
            writer.AddAttribute(HtmlTextWriterAttribute.Width, "16")
            writer.AddAttribute(HtmlTextWriterAttribute.Height, "16")
            writer.AddAttribute("vspace", "5")
            writer.AddAttribute("hspace", "10")
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()
            writer.AddStyleAttribute(HtmlTextWriterStyle.FontFamily, "Verdana, Arial, Helvetica, sans-serif")
            writer.AddStyleAttribute(HtmlTextWriterStyle.FontSize, "xsmall")
            If IsReadOnly Then
                writer.AddAttribute(HtmlTextWriterAttribute.Href, "javascript:" & Page.GetPostBackEventReference(Me, "OrganizeFavorites"))
            Else
                writer.AddAttribute(HtmlTextWriterAttribute.Href, "javascript:" & Page.GetPostBackEventReference(Me, "ShowFavorites"))
            End If
            writer.RenderBeginTag(HtmlTextWriterTag.A)
            If IsReadOnly Then
                writer.Write("Organize Favorites")
            Else
                writer.Write("Show Favorites")
            End If
            writer.RenderEndTag()
            writer.RenderEndTag()
            writer.RenderEndTag()

            ' The status row is drawn only when there is non-empty text.
            If Not DisplayStatus Is Nothing AndAlso DisplayStatus <> String.Empty Then
                writer.RenderBeginTag(HtmlTextWriterTag.Tr)
                writer.AddAttribute(HtmlTextWriterAttribute.Colspan, "2")
                writer.AddAttribute(HtmlTextWriterAttribute.Bgcolor, "#c0c0c0")
                writer.RenderBeginTag(HtmlTextWriterTag.Td)
                writer.Write(DisplayStatus)
                writer.RenderEndTag()
                writer.RenderEndTag()
            End If


            ' Render Favorites Column

            If Not RootCategory Is Nothing Then
                RenderCategory(writer, RootCategory, 0)
            End If
        End If
        ' Closes the inner table and the outer cell, row and table opened at the top. Every branch
        ' above has already closed its own rows.
        writer.RenderEndTag()
        writer.RenderEndTag()
        writer.RenderEndTag()
        writer.RenderEndTag()
    End Sub

    ''' <summary>
    ''' Clears child view state, then fetches the favorites from the service into view state through
    ''' RootCategory. OnLoad calls it on first load, and the postback handlers call it after each
    ''' change.
    ''' </summary>
    Public Overrides Sub DataBind()
        MyBase.OnDataBinding(EventArgs.Empty)

        If (Me.HasChildViewState) Then
            Me.ClearChildViewState()
        End If

        RootCategory = GetFavorites()

        'Enable ViewState Tracking
        If Not Me.IsTrackingViewState Then
            Me.TrackViewState()
        End If
    End Sub

    ''' <summary>
    ''' Example: "folder.gif" becomes SUPPORTING_FILES_PATH &amp; "images/folder.gif".
    ''' </summary>
    Friend Function ImagePath(ByVal ImageFile As String) As String
        Return SUPPORTING_FILES_PATH & "images/" & ImageFile
    End Function

    ''' <summary>
    ''' LoadPostData does all the work itself, so there is no change event to raise.
    ''' </summary>
    Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent

    End Sub

    ''' <summary>
    ''' Page.User.Identity must be a PassportIdentity; CType throws for any other identity type.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Passport = CType(Page.User.Identity, PassportIdentity)

        'Build the url for any passport login request
        ThisUrl = "http"
        ' The scheme follows the connection, so the sign-in return address matches how the page
        ' was reached.
        If Context.Request.IsSecureConnection Then
            ThisUrl = ThisUrl & "s"
        End If
        ThisUrl = ThisUrl & "://" & Context.Request.ServerVariables("SERVER_NAME") & Context.Request.RawUrl

        ' Binds only on a first request. Postbacks reuse the tree saved in view state unless a
        ' handler rebinds.
        If Not Page.IsPostBack Then
            If Passport.IsAuthenticated Then
                DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Script must be registered before rendering, so it is done in PreRender.
    ''' </summary>
    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        MyBase.OnPreRender(e)
        RegisterClientScript()
    End Sub

    Private Const _ClientScriptKey As String = "FavoritesServerControlClientScript"

    ''' <summary>
    ''' The key registers the block once per page, even with several instances. The rendered
    ''' handlers call StartRename, StartNewCat, StartNewFavorite, StartRenameCat, HandleDrag,
    ''' HandleDrop and CancelDefault by name, so they depend on this script file loading.
    ''' </summary>
    Private Sub RegisterClientScript()
        If Not Page.IsClientScriptBlockRegistered(_ClientScriptKey) Then
            Page.RegisterClientScriptBlock(_ClientScriptKey, "<span id='inputHolder'></span><script language=""javascript"" src=""" & SUPPORTING_FILES_PATH & "script/FavoritesServerControl.js""></script>")
        End If
    End Sub



    ''' <summary>
    ''' Drops every character with code 32 or below, then lowercases before testing the scheme, so
    ''' spaces, tabs or line breaks inside the scheme name do not change the result. Example: "JAVA
    ''' SCRIPT:x" compacts to "javascript:x" and returns "#". Any other value is returned unchanged,
    ''' not compacted.
    ''' </summary>
    Private Function LinkTarget(ByVal URI As String) As String
        If URI Is Nothing Then
            Return URI
        End If
        Dim Compact As New System.Text.StringBuilder
        Dim Ch As Char
        For Each Ch In URI
            If AscW(Ch) > 32 Then
                Compact.Append(Ch)
            End If
        Next
        Dim Lowered As String = Compact.ToString().ToLower()
        If Lowered.StartsWith("javascript:") Or Lowered.StartsWith("vbscript:") Or Lowered.StartsWith("data:") Then
            Return "#"
        End If
        Return URI
    End Function

    ''' <summary>
    ''' Writes one row. The spacer is depth times PIXEL_INDENT pixels wide, and the link opens in a
    ''' new window. In edit mode the icon carries FavID and the drag handlers, and a second cell
    ''' holds the delete and rename buttons.
    ''' </summary>
    Private Sub RenderFavorite(ByVal writer As HtmlTextWriter, ByVal Favorite As Favorite, ByVal depth As Long)
        writer.AddAttribute(HtmlTextWriterAttribute.Title, "Favorite")
        writer.RenderBeginTag(HtmlTextWriterTag.Tr)
        writer.AddAttribute(HtmlTextWriterAttribute.Bgcolor, _BackColor)
        writer.RenderBeginTag(HtmlTextWriterTag.Td)

        writer.AddAttribute(HtmlTextWriterAttribute.Src, ImagePath("1ptrans.gif"))
        writer.AddAttribute(HtmlTextWriterAttribute.Height, "1")
        writer.AddAttribute(HtmlTextWriterAttribute.Width, CStr(depth * PIXEL_INDENT))
        writer.RenderBeginTag(HtmlTextWriterTag.Img)
        writer.RenderEndTag()

        writer.AddAttribute(HtmlTextWriterAttribute.Src, ImagePath("html.gif"))
        writer.AddAttribute("hspace", "5")
        writer.AddAttribute(HtmlTextWriterAttribute.Align, "absmiddle")
        If Not IsReadOnly Then
            writer.AddAttribute("FavID", CStr(Favorite.FavID))
            writer.AddAttribute(HtmlTextWriterAttribute.Title, "drag icon to move favorite, ctrl+drag to copy favorite")
            writer.AddAttribute("onmouseover", "this.style.cursor='hand'")
            writer.AddAttribute("ondragstart", "HandleDrag()")
            writer.AddAttribute("ondragend", "javascript:gsInFavCtrlDrag = false")
        End If
        writer.RenderBeginTag(HtmlTextWriterTag.Img)
        writer.RenderEndTag()

        ' The anchor name is built with UniqueName so StartRename can find this anchor by the same
        ' name.
        writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueName("_FavAnchor_" & CStr(Favorite.FavID)))
        writer.AddAttribute(HtmlTextWriterAttribute.Target, "_blank")
        writer.AddAttribute(HtmlTextWriterAttribute.Href, LinkTarget(Favorite.FavURI))
        writer.RenderBeginTag(HtmlTextWriterTag.A)
        writer.Write(HttpUtility.HtmlEncode(Favorite.FavName))
        writer.RenderEndTag()
        writer.RenderEndTag()

        'Render Action buttons
        If Not IsReadOnly Then
            writer.AddAttribute(HtmlTextWriterAttribute.Align, "right")
            writer.AddAttribute(HtmlTextWriterAttribute.Bgcolor, _BackColor)
            writer.RenderBeginTag(HtmlTextWriterTag.Td)
            writer.AddAttribute(HtmlTextWriterAttribute.Src, ImagePath("icon_delete16.gif"))
            writer.AddAttribute(HtmlTextWriterAttribute.Title, "Click to delete this favorite.")
            writer.AddAttribute("hspace", "5")
            writer.AddAttribute("onmouseover", "this.style.cursor='hand'")
            ' Posts "DeleteFavorite&<id>", which RaisePostBackEvent splits and passes to
            ' DeleteFavorite.
            writer.AddAttribute(HtmlTextWriterAttribute.Onclick, Page.GetPostBackEventReference(Me, "DeleteFavorite&" & Favorite.FavID))
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()

            writer.AddAttribute(HtmlTextWriterAttribute.Src, ImagePath("icon_rename16.gif"))
            writer.AddAttribute(HtmlTextWriterAttribute.Title, "Click to rename this favorite.")
            writer.AddAttribute("hspace", "5")
            writer.AddAttribute("onmouseover", "this.style.cursor='hand'")
            writer.AddAttribute(HtmlTextWriterAttribute.Onclick, "StartRename('" & UniqueName("_FavAnchor_" & CStr(Favorite.FavID)) & "', '" & UniqueID & "', '" & CStr(Favorite.FavID) & "')")
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()
            writer.RenderEndTag()
        End If
        writer.RenderEndTag()
    End Sub


    ''' <summary>
    ''' Writes the folder row, plus, in edit mode, its action buttons and an empty span row. It then
    ''' recurses: when the folder is expanded, its favorites and then its subfolders are drawn one
    ''' level deeper.
    ''' </summary>
    Private Sub RenderCategory(ByVal writer As HtmlTextWriter, ByVal Category As Category, ByVal Depth As Long)
        writer.RenderBeginTag(HtmlTextWriterTag.Tr)
        ' CatID goes on the row, the spacer, the icon and the name span, so a drop on any of them
        ' can tell HandleDrop the target folder.
        writer.AddAttribute("CatID", CStr(Category.CatID))
        If Not IsReadOnly Then
            writer.AddAttribute("ondragenter", "CancelDefault()")
            writer.AddAttribute("ondragover", "CancelDefault()")
            writer.AddAttribute("ondrop", "HandleDrop('" & UniqueID & "')")
        End If

        writer.AddAttribute(HtmlTextWriterAttribute.Bgcolor, _BackColor)
        writer.RenderBeginTag(HtmlTextWriterTag.Td)
        writer.AddAttribute("CatID", CStr(Category.CatID))
        writer.AddAttribute(HtmlTextWriterAttribute.Src, ImagePath("1ptrans.gif"))
        writer.AddAttribute(HtmlTextWriterAttribute.Height, "1")
        writer.AddAttribute(HtmlTextWriterAttribute.Width, CStr(Depth * PIXEL_INDENT))
        writer.RenderBeginTag(HtmlTextWriterTag.Img)
        writer.RenderEndTag()

        ' No cookie means expanded, matching the toggle rules in FlipCat.
        If Page.Request.Cookies(UniqueName("_CatExpanded_" & CStr(Category.CatID))) Is Nothing Then
            writer.AddAttribute(HtmlTextWriterAttribute.Src, ImagePath("folderopen.gif"))
            writer.AddAttribute(HtmlTextWriterAttribute.Title, "Click to collapse the contents of this folder")
        Else
            writer.AddAttribute(HtmlTextWriterAttribute.Src, ImagePath("folder.gif"))
            writer.AddAttribute(HtmlTextWriterAttribute.Title, "Click to expand the contents of this folder")
        End If
        writer.AddAttribute("CatID", CStr(Category.CatID))
        writer.AddAttribute("hspace", "5")
        writer.AddAttribute(HtmlTextWriterAttribute.Align, "absmiddle")
        writer.AddAttribute("onmouseover", "this.style.cursor='hand'")
        writer.AddAttribute(HtmlTextWriterAttribute.Id, UniqueID & "Cat" & CStr(Category.CatID))
        ' Clicking the folder icon posts "FlipCat&<id>" back, and the response redraws the folder
        ' open or closed.
        writer.AddAttribute(HtmlTextWriterAttribute.Onclick, "javascript:" & Page.GetPostBackEventReference(Me, "FlipCat&" & CStr(Category.CatID)))
        writer.RenderBeginTag(HtmlTextWriterTag.Img)
        writer.RenderEndTag()

        writer.AddAttribute("CatID", CStr(Category.CatID))
        writer.AddAttribute(HtmlTextWriterAttribute.Id, UniqueName("CatSpan" & CStr(Category.CatID)))
        writer.RenderBeginTag(HtmlTextWriterTag.Span)

        writer.Write(HttpUtility.HtmlEncode(Category.CatName))

        writer.RenderEndTag()
        writer.RenderEndTag()

        If Not IsReadOnly Then


            writer.AddAttribute(HtmlTextWriterAttribute.Bgcolor, _BackColor)
            writer.RenderBeginTag(HtmlTextWriterTag.Td)
            writer.AddAttribute(HtmlTextWriterAttribute.Src, ImagePath("addfolder.gif"))
            writer.AddAttribute(HtmlTextWriterAttribute.Title, "Click to create a new folder")
            writer.AddAttribute("hspace", "5")
            writer.AddAttribute("onmouseover", "this.style.cursor='hand'")
            writer.AddAttribute(HtmlTextWriterAttribute.Onclick, "StartNewCat('" & UniqueName("_ExCat_" & CStr(Category.CatID)) & "', '" & CStr(Category.CatID) & "', '" & UniqueID & "')")
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()

            writer.AddAttribute(HtmlTextWriterAttribute.Src, ImagePath("addurl.gif"))
            writer.AddAttribute(HtmlTextWriterAttribute.Title, "Click to add a new Favorite in this folder.")
            writer.AddAttribute("hspace", "5")
            writer.AddAttribute("onmouseover", "this.style.cursor='hand'")
            writer.AddAttribute(HtmlTextWriterAttribute.Onclick, "StartNewFavorite('" & UniqueName("_ExCat_" & CStr(Category.CatID)) & "', '" & CStr(Category.CatID) & "', '" & UniqueID & "')")
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()



            writer.AddAttribute(HtmlTextWriterAttribute.Src, ImagePath("icon_delete16.gif"))
            writer.AddAttribute(HtmlTextWriterAttribute.Title, "Click to delete this folder.")
            writer.AddAttribute("hspace", "5")
            writer.AddAttribute("onmouseover", "this.style.cursor='hand'")
            writer.AddAttribute(HtmlTextWriterAttribute.Onclick, Page.GetPostBackEventReference(Me, "DeleteCategory&" & Category.CatID))
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()

            writer.AddAttribute(HtmlTextWriterAttribute.Src, ImagePath("icon_rename16.gif"))
            writer.AddAttribute(HtmlTextWriterAttribute.Title, "Click to rename this folder.")
            writer.AddAttribute("hspace", "5")
            writer.AddAttribute("onmouseover", "this.style.cursor='hand'")
            writer.AddAttribute(HtmlTextWriterAttribute.Onclick, "StartRenameCat('" & UniqueName("CatSpan" & CStr(Category.CatID)) & "', '" & UniqueID & "', '" & CStr(Category.CatID) & "')")
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()

            ' Closes the action cell and the folder row before the extra row.
            writer.RenderEndTag()
            writer.RenderEndTag()

            writer.RenderBeginTag(HtmlTextWriterTag.Tr)
            writer.AddAttribute(HtmlTextWriterAttribute.Bgcolor, _BackColor)
            writer.AddAttribute(HtmlTextWriterAttribute.Colspan, "2")
            writer.RenderBeginTag(HtmlTextWriterTag.Td)

            ' The empty span with ID _ExCat_<id> is where StartNewCat and StartNewFavorite, whose
            ' onclick above passes that ID, expect to place their input.
            writer.AddAttribute(HtmlTextWriterAttribute.Id, UniqueName("_ExCat_" & CStr(Category.CatID)))
            writer.RenderBeginTag(HtmlTextWriterTag.Span)
            writer.RenderEndTag()
            writer.RenderEndTag()
            writer.RenderEndTag()
        Else
            ' In read-only mode there is no action cell, so only the folder row needs closing.
            writer.RenderEndTag()
        End If
        If Page.Request.Cookies(UniqueName("_CatExpanded_" & CStr(Category.CatID))) Is Nothing Then
            If Not Category.Favorites Is Nothing Then
                Dim Favorite As Favorite
                ' Favorites are drawn before subfolders, each one level deeper, so Depth 0 gives
                ' children a 10-pixel indent.
                For Each Favorite In Category.Favorites
                    RenderFavorite(writer, Favorite, Depth + 1)
                Next
            End If
            If Not Category.SubCategory Is Nothing Then
                Dim SubCategory As Category
                For Each SubCategory In Category.SubCategory
                    RenderCategory(writer, SubCategory, Depth + 1)
                Next
            End If
        End If

    End Sub

End Class
