''' <summary>
''' Shows the logged-on licensee's contact record in editable text boxes and saves the edits back.
''' On the first request, Page_Load checks that the session holds both a licence name and a
''' password. If either is missing, it stores this page under LogonReturnPage and redirects to
''' Logon.aspx. Otherwise it fetches the record through Licensing2 into a LicenseeData2 and copies
''' each field into its box. On postback the boxes keep the posted values, and Submit_Click sends
''' them, trimmed, with the same session credentials to RequestChange, then shows either the error
''' description or a success message.
''' </summary>
Public Class Change
Inherits System.Web.UI.Page

    Protected WithEvents HompageValidator As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents LicenseeName As System.Web.UI.WebControls.Label
    Protected WithEvents State As System.Web.UI.WebControls.TextBox
    Protected WithEvents Homepage As System.Web.UI.WebControls.TextBox
    Protected WithEvents CompanyNameValidator As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents CompanyName As System.Web.UI.WebControls.TextBox
    Protected WithEvents Address1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Address2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents City As System.Web.UI.WebControls.TextBox
    Protected WithEvents Zip As System.Web.UI.WebControls.TextBox
    Protected WithEvents CountryValidator As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Country As System.Web.UI.WebControls.TextBox
    Protected WithEvents AdministratorName As System.Web.UI.WebControls.TextBox
    Protected WithEvents AdminEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents AdminPhone As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' TechContact is a validator, not a text box; the technical contact's name is held in
    ''' TechName.
    ''' </summary>
    Protected WithEvents TechContact As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents TechName As System.Web.UI.WebControls.TextBox
    Protected WithEvents TechEmailValidator As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents TechEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents SubmitErrorText As System.Web.UI.WebControls.Label
    Protected WithEvents TechPhone As System.Web.UI.WebControls.TextBox
    Protected WithEvents Submit As System.Web.UI.WebControls.Button
    Protected WithEvents SuccessString As System.Web.UI.WebControls.Label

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
        'Put user code to initialize the page here
        Dim lD As SSFLicensing.LicenseeData2
        Dim cLic As SSFLicensing.Licensing2

        ' The boxes are filled only on the first request, because refilling them on a postback
        ' would overwrite the user's edits before Submit_Click reads them.
        If Not IsPostBack Then
            'Ensure user has logged on.  Otherwise redirect to logon screen
            If IsNothing(Session.Item("LicenseName")) Then
                ' Response.Redirect with one argument ends the current response, so the lookup
                ' below does not run for a visitor without a session name.
                Session.Item("LogonReturnPage") = "Change.aspx"
                Response.Redirect("Logon.aspx")
            End If

            ' Both the name and the password must be in the session, because every Licensing2 call
            ' on this page passes the pair.
            If IsNothing(Session.Item("LicensePassword")) Then
                Session.Item("LogonReturnPage") = "Change.aspx"
                Response.Redirect("Logon.aspx")
            End If

            'Get License Info
            On Error Resume Next
            cLic = New SSFLicensing.Licensing2
            lD = New SSFLicensing.LicenseeData2
            ' GetLicenseeInfo returns the record by filling lD, its third argument, rather than
            ' through a return value.
            cLic.GetLicenseeInfo(Session.Item("LicenseName"), Session.Item("LicensePassword"), lD)
            ' Error number 1018 from GetLicenseeInfo is the one case this page treats as a
            ' rejected logon; it sends the user back to logon with the same return page. Any other
            ' error is shown, and no save is offered over the record that could not be read.
            If Err.Number = 1018 Then
                Session.Item("LogonReturnPage") = "Change.aspx"
                Response.Redirect("Logon.aspx")
            ElseIf Err.Number <> 0 Then
                SubmitErrorText.Text = Err.Description
                Submit.Enabled = False
            End If
            ' The heading shows the name held in the session, not a field of the fetched record.
            LicenseeName.Text = Session.Item("LicenseName")
            Homepage.Text = lD.URI
            CompanyName.Text = lD.companyName
            Address1.Text = lD.companyAddress1
            Address2.Text = lD.companyAddress2
            City.Text = lD.city
            State.Text = lD.state
            Zip.Text = lD.zip
            Country.Text = lD.country
            AdministratorName.Text = lD.adminName
            AdminEmail.Text = lD.adminEmail
            AdminPhone.Text = lD.adminPhone
            TechName.Text = lD.techName
            TechEmail.Text = lD.techEmail
            TechPhone.Text = lD.techPhone
        End If
    End Sub

    Private Sub Submit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Submit.Click
        Dim cLic As SSFLicensing.Licensing2
        cLic = New SSFLicensing.Licensing2
        'Place user code here
        'Calls a method in the Licensing2 object to save changes to
        'Licensee contact info
        On Error Resume Next
        ' Arguments are positional, and the order differs from the boxes' order in Page_Load:
        ' admin phone comes before admin email, and tech phone before tech email. Trim removes
        ' outer spaces, and an empty box is sent as an empty string.
        cLic.RequestChange(Session.Item("LicenseName"), Session.Item("LicensePassword"), _
                            Trim(Homepage.Text), _
                            Trim(CompanyName.Text), _
                            Trim(Address1.Text), _
                            Trim(Address2.Text), _
                            Trim(City.Text), _
                            Trim(State.Text), _
                            Trim(Zip.Text), _
                            Trim(Country.Text), _
                            Trim(AdministratorName.Text), _
                            Trim(AdminPhone.Text), _
                            Trim(AdminEmail.Text), _
                            Trim(TechName.Text), _
                            Trim(TechPhone.Text), _
                            Trim(TechEmail.Text))
        ' On Error Resume Next leaves any error raised by RequestChange in Err, so a nonzero
        ' number here means the save failed, and the server's description is shown to the user as
        ' it is.
        If Err.Number <> 0 Then 'Error has occured
            SubmitErrorText.Text = Err.Description
        Else
            SuccessString.Text = "Changes to your License Information have successfully been saved.  " & _
                                "You may make further changes or choose another option from the menu."
        End If
    End Sub


End Class
