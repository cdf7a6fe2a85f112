''' <summary>
''' Signs a user on through a remote logon web service and keeps the returned key, along with the
''' name and password, in session state. Page_Load runs without any user input when the session
''' holds a name and password but no key yet, and uses them to fetch the key. Button1_Click uses the
''' name and password typed into the form. Each path that succeeds clears "LogonReturnPage" and
''' redirects to the page it named. Because On Error Resume Next stops exceptions, a failed service
''' call shows its description in ErrorText and the page stays put.
''' </summary>
Public Class Logon
    Inherits System.Web.UI.Page
    Protected WithEvents PasswordValidator1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents NameValidator As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents ErrorText As System.Web.UI.WebControls.Label
    Protected WithEvents Name As System.Web.UI.WebControls.TextBox
    Protected WithEvents Password As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button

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

        ' The silent logon needs all three conditions: no key yet, plus a stored name and
        ' password; otherwise the form is just shown.
        If Session("FavoritesKey") Is Nothing Then
            If Not Session("LicenseName") Is Nothing Then
                If Not Session("LicensePassword") Is Nothing Then

                    'Turn off ASP error message
                    On Error Resume Next
                    Dim LogonService As SSFPublic.localhost1.Logon
                    Dim ReturnPage As String
                    Dim FavoritesKey As String



                    LogonService = New SSFPublic.localhost1.Logon
                    ' The service address is read from the FavoritesServiceLogonServiceUrl app
                    ' setting each time, so it can change without rebuilding.
                    LogonService.Url = System.Configuration.ConfigurationSettings.AppSettings("FavoritesServiceLogonServiceUrl")
                    FavoritesKey = LogonService.Logon(Session("LicenseName"), Session("LicensePassword"))
                    ' Err is the only sign of failure here, since On Error Resume Next lets
                    ' execution carry on past a thrown call.
                    If Err.Number <> 0 Then
                        Me.ErrorText.Text = Err.Description
                    Else
                        Session("FavoritesKey") = FavoritesKey
                        ReturnPage = CStr(Session("LogonReturnPage"))
                        Session.Remove("LogonReturnPage")
                        Response.Redirect(ReturnPage)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        'Turn off ASP error message
        On Error Resume Next

        Dim LogonService As SSFPublic.localhost1.Logon
        Dim ReturnPage As String
        Dim FavoritesKey As String
        ' Only a return to URIReport.aspx or UsageReport.aspx checks the credentials against the
        ' service now; any other return page just stores them.
        If Session("LogonReturnPage") = "URIReport.aspx" Or Session("LogonReturnPage") = "UsageReport.aspx" Then

            LogonService = New SSFPublic.localhost1.Logon
            LogonService.Url = System.Configuration.ConfigurationSettings.AppSettings("FavoritesServiceLogonServiceUrl")
            FavoritesKey = LogonService.Logon(Name.Text, Password.Value)
            If Err.Number <> 0 Then
                Me.ErrorText.Text = Err.Description
            Else
                ' Name and password are saved only after the service accepts them, so Page_Load
                ' can fetch a key with them later.
                Session("LicenseName") = Name.Text
                Session("LicensePassword") = Password.Value
                Session("FavoritesKey") = FavoritesKey
                ReturnPage = CStr(Session("LogonReturnPage"))
                Session.Remove("LogonReturnPage")
                Response.Redirect(ReturnPage)
            End If
        Else
            ' Credentials are stored unchecked and no key is set, leaving Page_Load to fetch one
            ' if this page loads again.
            Session("LicenseName") = Name.Text
            Session("LicensePassword") = Password.Value
            ReturnPage = CStr(Session("LogonReturnPage"))
            ' Default.aspx is the fallback when no return page was recorded.
            If ReturnPage Is Nothing Then ReturnPage = "Default.aspx"
            Session.Remove("LogonReturnPage")
            Response.Redirect(ReturnPage)
        End If
    End Sub
End Class
