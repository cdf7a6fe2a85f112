''' <summary>
''' Takes a license request form and passes its trimmed values to a licensing component, then shows
''' a confirmation page. Submit_Click creates the component and passes fifteen values in a fixed
''' positional order. On Error Resume Next stops exceptions, so success or failure is read from Err
''' after the call. If the call fails, the error description appears in SubmitErrorText and the
''' filled-in form remains for another try. If it succeeds, the browser is sent to
''' LicenseRequestCreated.aspx.
''' </summary>
Public Class NewLicense
    Inherits System.Web.UI.Page
    Protected WithEvents LicenseAgreementValidator As System.Web.UI.WebControls.CompareValidator
    Protected WithEvents LicenseeName As System.Web.UI.WebControls.TextBox
    Protected WithEvents HompageValidator As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Homepage As System.Web.UI.WebControls.TextBox
    Protected WithEvents LicenseAgreementChoice As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents CompanyNameValidator As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents State As System.Web.UI.WebControls.TextBox
    Protected WithEvents CompanyName As System.Web.UI.WebControls.TextBox
    Protected WithEvents LicenseNameValidator As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Address1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Address2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents City As System.Web.UI.WebControls.TextBox
    Protected WithEvents Zip As System.Web.UI.WebControls.TextBox
    Protected WithEvents CountryValidator As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents SubmitErrorText As System.Web.UI.WebControls.Label
    Protected WithEvents Country As System.Web.UI.WebControls.TextBox
    Protected WithEvents AdministratorName As System.Web.UI.WebControls.TextBox
    Protected WithEvents AdminEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents Submit As System.Web.UI.WebControls.Button
    Protected WithEvents AdminPhone As System.Web.UI.WebControls.TextBox
    Protected WithEvents TechContact As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents TechName As System.Web.UI.WebControls.TextBox
    Protected WithEvents TechEmailValidator As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents TechPhone As System.Web.UI.WebControls.TextBox
    Protected WithEvents TechEmail As System.Web.UI.WebControls.TextBox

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

    ''' <summary>
    ''' Nothing is prepared on load; all work happens when Submit is clicked.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

    Private Sub Submit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Submit.Click
        ' Typed as Licensing2 but created from Licensing2Class, so calls go through the Licensing2
        ' members.
        Dim LicensingService As SSFLicensing.Licensing2
        'Turn off ASP error message
        On Error Resume Next

        LicensingService = New SSFLicensing.Licensing2Class

        ' All fifteen arguments are strings passed by position, so swapping two fields would not
        ' be caught by the compiler. Each is trimmed, e.g. "  Boston " is sent as "Boston".
        LicensingService.RequestLicense(Trim(LicenseeName.Text), Trim(Me.Homepage.Text), Trim(Me.CompanyName.Text), Trim(Me.Address1.Text), Trim(Me.Address2.Text), Trim(Me.City.Text), Trim(Me.State.Text), Trim(Me.Zip.Text), Trim(Me.Country.Text), Trim(Me.AdministratorName.Text), Trim(Me.AdminPhone.Text), Trim(Me.AdminEmail.Text), Trim(Me.TechName.Text), Trim(Me.TechPhone.Text), Trim(Me.TechEmail.Text))
        ' A nonzero Err.Number here means either the creation or the request failed.
        If Err.Number <> 0 Then
            Me.SubmitErrorText.Text = Err.Description
        Else
            ' Reached only when no error was recorded.
            Response.Redirect("LicenseRequestCreated.aspx")
        End If

    End Sub

End Class
