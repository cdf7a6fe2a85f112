#Region " Namespace Imports "
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls


#End Region

Public Class Renew
    Inherits System.Web.UI.Page

#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents ErrorDescription As System.Web.UI.WebControls.Label
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Both a name and a password must be in session on the first request. Redirect ends the
    ''' request, so the password check runs only when a name is present. Either failure sends the
    ''' user to logon with Renew.aspx as the return page.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If IsPostBack = False Then
            If Session("LicenseName") Is Nothing Then
                Session("LogonReturnPage") = "Renew.aspx"
                Response.Redirect("Logon.aspx")
            End If
            If Session("LicensePassword") Is Nothing Then
                Session("LogonReturnPage") = "Renew.aspx"
                Response.Redirect("Logon.aspx")
            End If
        End If
    End Sub

    ''' <summary>
    ''' On Error Resume Next lets a failure in creating the licensing COM object or in
    ''' RequestRenewal fall through to the Err.Number checks. Zero shows the green confirmation.
    ''' 1018 stores the return page and redirects to logon. Any other number shows the red message.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        Dim LicensingObject As SSFLicensing.Licensing2
        ' New on the interop class creates the COM object, and the call then goes through its
        ' Licensing2 interface.
        LicensingObject = New SSFLicensing.Licensing2Class
        ' The session values are passed untyped, exactly as Logon stored them.
        LicensingObject.RequestRenewal(Session("LicenseName"), Session("LicensePassword"))
        If Err.Number = 0 Then
            ErrorDescription.Text = "Your request to have your license renewed has been submitted.  You will receive email notification when the request has been processed."
            ErrorDescription.ForeColor = Color.Green
        ElseIf Err.Number = 1018 Then
            Session("LogonReturnPage") = "Renew.aspx"
            Response.Redirect("Logon.aspx")
        Else
            ErrorDescription.Text = "Could not reinstate your account."
            ErrorDescription.ForeColor = Color.Red
        End If
    End Sub
End Class
