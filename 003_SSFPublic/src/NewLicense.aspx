<%@ Page Inherits="SSFPublic.NewLicense" %>
<html>
<head><title>Request a New License</title></head>
<body>
<h1>Request a New License</h1>
<form id="Form1" method="post" runat="server">
Licensee name: <asp:TextBox id="LicenseeName" runat="server" />
<asp:RequiredFieldValidator id="LicenseNameValidator" runat="server" ControlToValidate="LicenseeName" ErrorMessage="Enter a licensee name." /><br>
Home page: <asp:TextBox id="Homepage" runat="server" />
<asp:RequiredFieldValidator id="HompageValidator" runat="server" ControlToValidate="Homepage" ErrorMessage="Enter your home page." /><br>
Company name: <asp:TextBox id="CompanyName" runat="server" />
<asp:RequiredFieldValidator id="CompanyNameValidator" runat="server" ControlToValidate="CompanyName" ErrorMessage="Enter your company name." /><br>
Address: <asp:TextBox id="Address1" runat="server" /><br>
Address: <asp:TextBox id="Address2" runat="server" /><br>
City: <asp:TextBox id="City" runat="server" /><br>
State: <asp:TextBox id="State" runat="server" /><br>
Zip: <asp:TextBox id="Zip" runat="server" /><br>
Country: <asp:TextBox id="Country" runat="server" />
<asp:RequiredFieldValidator id="CountryValidator" runat="server" ControlToValidate="Country" ErrorMessage="Enter your country." /><br>
Administrator name: <asp:TextBox id="AdministratorName" runat="server" /><br>
Administrator phone: <asp:TextBox id="AdminPhone" runat="server" /><br>
Administrator email: <asp:TextBox id="AdminEmail" runat="server" /><br>
Technical contact name: <asp:TextBox id="TechName" runat="server" />
<asp:RequiredFieldValidator id="TechContact" runat="server" ControlToValidate="TechName" ErrorMessage="Enter a technical contact." /><br>
Technical contact phone: <asp:TextBox id="TechPhone" runat="server" /><br>
Technical contact email: <asp:TextBox id="TechEmail" runat="server" />
<asp:RequiredFieldValidator id="TechEmailValidator" runat="server" ControlToValidate="TechEmail" ErrorMessage="Enter the technical contact's email." /><br>
<asp:RadioButtonList id="LicenseAgreementChoice" runat="server">
<asp:ListItem Value="Agree">I agree to the license agreement</asp:ListItem>
<asp:ListItem Value="Disagree" Selected="True">I do not agree</asp:ListItem>
</asp:RadioButtonList>
<asp:CompareValidator id="LicenseAgreementValidator" runat="server" ControlToValidate="LicenseAgreementChoice" ValueToCompare="Agree" Operator="Equal" ErrorMessage="You must agree to the license agreement." /><br>
<asp:Button id="Submit" runat="server" Text="Submit" /><br>
<asp:Label id="SubmitErrorText" runat="server" ForeColor="Red" />
</form>
<p><a href="Default.aspx">Menu</a></p>
</body>
</html>
