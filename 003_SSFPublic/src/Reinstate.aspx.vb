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

Public Class Reinstate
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
    ''' The first request needs both LicenseName and LicensePassword in session. A missing name
    ''' redirects at once, ending the request, so the password is checked only after the name
    ''' passes. Both paths record Reinstate.aspx as the return page.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If IsPostBack = False Then
            If Session("LicenseName") Is Nothing Then
                Session("LogonReturnPage") = "Reinstate.aspx"
                Response.Redirect("Logon.aspx")
            End If
            If Session("LicensePassword") Is Nothing Then
                Session("LogonReturnPage") = "Reinstate.aspx"
                Response.Redirect("Logon.aspx")
            End If
        End If
    End Sub

    ''' <summary>
    ''' With On Error Resume Next, any error from creating the licensing object or from
    ''' RequestReinstatement is left in Err instead of being thrown. Err.Number then picks the
    ''' outcome: 0 gives the green confirmation, 1018 goes back to logon, and anything else gives a
    ''' red message.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        Dim LicensingObject As SSFLicensing.Licensing2
        ' The object is created through COM Interop and used through its Licensing2 interface.
        LicensingObject = New SSFLicensing.Licensing2Class
        ' Name and password come straight from session, where Page_Load required them on the first
        ' request.
        LicensingObject.RequestReinstatement(Session("LicenseName"), Session("LicensePassword"))
        If Err.Number = 0 Then
            ErrorDescription.Text = "Your request to be reinstated has been submitted.  You will receive email when your request has been processed."
            ErrorDescription.ForeColor = Color.Green
        ElseIf Err.Number = 1018 Then
            Session("LogonReturnPage") = "Reinstate.aspx"
            Response.Redirect("Logon.aspx")
        Else
            ErrorDescription.Text = "Could not reinstate your account."
            ErrorDescription.ForeColor = Color.Red
        End If
    End Sub
End Class
