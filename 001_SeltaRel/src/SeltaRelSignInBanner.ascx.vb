' Renders a one-cell table holding the Passport sign-in or sign-out logo for the current request,
' and re-raises logon and logoff notifications as the control's own events. Page_Load must run
' before Render, because it stores the Passport identity and builds the return URL that Render
' passes to the logo call.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security


Public MustInherit Class SeltaRelSignInBanner
    Inherits System.Web.UI.UserControl
    Public Event LogonCompleted(ByVal Username As String)
    Public Event LogoffCompleted()
    Protected WithEvents PlaceHolder1 As System.Web.UI.WebControls.PlaceHolder
    Private Passport As PassportIdentity
    Private ThisUrl As String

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
        ' The cast throws if the page user's identity is not a PassportIdentity, so this control
        ' needs Passport authentication on the site.
        Passport = CType(Page.User.Identity, PassportIdentity)

        ThisUrl = "http"
        If Context.Request.IsSecureConnection Then
            ThisUrl = ThisUrl & "s"
        End If
        ThisUrl = ThisUrl & "://" & Context.Request.ServerVariables("SERVER_NAME") & Context.Request.ServerVariables("SCRIPT_NAME")

    End Sub

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        writer.AddAttribute(System.Web.UI.HtmlTextWriterAttribute.Border, "0")
        writer.AddAttribute(System.Web.UI.HtmlTextWriterAttribute.Cellpadding, "10")
        writer.RenderBeginTag(HtmlTextWriterTag.Table)
        writer.RenderBeginTag(HtmlTextWriterTag.Tr)
        writer.RenderBeginTag(HtmlTextWriterTag.Td)
        ' Passes the URL built in Page_Load as the return address and 60 * 240 = 14400 as the time
        ' window; the secure flag follows the current connection.
        writer.Write(Passport.LogoTag2(ThisUrl, 60 * 240, False, Nothing, 1033, Context.Request.IsSecureConnection, Context.Request.ServerVariables("SERVER_NAME"), 0, False))
        writer.RenderEndTag()
        writer.RenderEndTag()
        writer.RenderEndTag()
    End Sub

    ''' <summary>
    ''' Forwards a logon notification to LogonCompleted subscribers with the user name unchanged.
    ''' </summary>
    Private Sub SignIn_LogonCompleted(ByVal Username As String)
        RaiseEvent LogonCompleted(Username)
    End Sub

    Private Sub SignIn_LogoffCompleted()
        RaiseEvent LogoffCompleted()
    End Sub
End Class
