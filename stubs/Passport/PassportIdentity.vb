' Stand-in for the .NET Passport sign-in service, which cannot be had: the identity that SeltaRel
' and the favorites control read. It is built from the stand-in's sign-in cookie, which
' PassportSignIn.axd (PassportSignInHandler) sets; without the cookie the person is signed out.
Imports System.Collections.Specialized
Imports System.Security.Principal

Public Class PassportIdentity
    Implements IIdentity

    Friend Const CookieName As String = "PassportStandIn"
    Private Const SignInPage As String = "/PassportSignIn.axd"
    Private ReadOnly Attributes As NameValueCollection

    Public Sub New(ByVal Cookie As HttpCookie)
        If Cookie Is Nothing Then
            Attributes = New NameValueCollection
        Else
            Attributes = HttpUtility.ParseQueryString(Cookie.Value)
        End If
    End Sub

    Public ReadOnly Property Name() As String Implements IIdentity.Name
        Get
            Return Attributes("MemberName")
        End Get
    End Property

    Public ReadOnly Property IsAuthenticated() As Boolean Implements IIdentity.IsAuthenticated
        Get
            Return Name <> ""
        End Get
    End Property

    Public ReadOnly Property AuthenticationType() As String Implements IIdentity.AuthenticationType
        Get
            Return "Passport"
        End Get
    End Property

    'Nickname, FirstName, PreferredEmail: Nothing when the person did not give it
    Default Public ReadOnly Property Item(ByVal Attribute As String) As String
        Get
            Return Attributes(Attribute)
        End Get
    End Property

    'Sends the browser to the sign-in page, which returns to ReturnUrl
    Public Function LoginUser(ByVal ReturnUrl As String, ByVal TimeWindow As Integer, ByVal ForceLogin As Boolean, ByVal CoBrandArgs As String, ByVal LangID As Integer, ByVal PassportNamespace As String, ByVal KPP As Integer, ByVal UseSecureAuth As Boolean, ByVal ExtraParams As Object) As Integer
        HttpContext.Current.Response.Redirect(SignInUrl(ReturnUrl, False))
        Return 0
    End Function

    'The sign-in link for a signed-out person, the sign-out link for a signed-in one
    Public Function LogoTag2(ByVal ReturnUrl As String, ByVal TimeWindow As Integer, ByVal ForceLogin As Boolean, ByVal CoBrandArgs As String, ByVal LangID As Integer, ByVal Secure As Boolean, ByVal PassportNamespace As String, ByVal KPP As Integer, ByVal UseSecureAuth As Boolean) As String
        Dim Caption As String = "Sign In"
        If IsAuthenticated Then
            Caption = "Sign Out"
        End If
        Return "<a href=""" & HttpUtility.HtmlAttributeEncode(SignInUrl(ReturnUrl, IsAuthenticated)) & """>" & Caption & "</a>"
    End Function

    Private Shared Function SignInUrl(ByVal ReturnUrl As String, ByVal SignOut As Boolean) As String
        SignInUrl = SignInPage & "?ru=" & HttpUtility.UrlEncode(ReturnUrl)
        If SignOut Then
            SignInUrl &= "&signout=1"
        End If
    End Function
End Class

'Puts a PassportIdentity on Context.User for every request
Public Class PassportModule
    Implements IHttpModule

    Public Sub Init(ByVal Application As HttpApplication) Implements IHttpModule.Init
        AddHandler Application.AuthenticateRequest, AddressOf Authenticate
    End Sub

    Private Sub Authenticate(ByVal sender As Object, ByVal e As EventArgs)
        Dim Context As HttpContext = CType(sender, HttpApplication).Context
        Context.User = New GenericPrincipal(New PassportIdentity(Context.Request.Cookies(PassportIdentity.CookieName)), New String() {})
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub
End Class

'The sign-in page: takes a member name, nickname and e-mail, or signs out, then returns to the page that asked
Public Class PassportSignInHandler
    Implements IHttpHandler

    Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal Context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim Request As HttpRequest = Context.Request
        Dim ReturnUrl As String = Request("ru")
        If Request.HttpMethod = "POST" And Request.Form("MemberName") <> "" Then
            Dim Cookie As New HttpCookie(PassportIdentity.CookieName, "MemberName=" & HttpUtility.UrlEncode(Request.Form("MemberName")) & _
                "&Nickname=" & HttpUtility.UrlEncode(Request.Form("Nickname")) & "&PreferredEmail=" & HttpUtility.UrlEncode(Request.Form("PreferredEmail")))
            Context.Response.SetCookie(Cookie)
        ElseIf Request.QueryString("signout") <> "" Then
            Dim Cookie As New HttpCookie(PassportIdentity.CookieName, "")
            Cookie.Expires = DateTime.Now.AddDays(-1)
            Context.Response.SetCookie(Cookie)
        Else
            Context.Response.Write("<html><head><title>Passport Sign In</title></head><body><form method=""post"">" & _
                "<input type=""hidden"" name=""ru"" value=""" & HttpUtility.HtmlAttributeEncode(ReturnUrl) & """>" & _
                "Member name <input name=""MemberName""><br>Nickname <input name=""Nickname""><br>E-mail <input name=""PreferredEmail""><br>" & _
                "<input type=""submit"" value=""Sign In""></form></body></html>")
            Return
        End If
        'the return address may lack this site's port, so only its path is kept
        Dim Target As Uri = Nothing
        If Uri.TryCreate(ReturnUrl, UriKind.Absolute, Target) Then
            Context.Response.Redirect(Target.PathAndQuery)
        Else
            Context.Response.Redirect("/")
        End If
    End Sub
End Class
