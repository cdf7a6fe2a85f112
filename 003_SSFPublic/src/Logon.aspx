<%@ Page Inherits="SSFPublic.Logon" %>
<html>
<head><title>Log On</title></head>
<body>
<h1>Log On</h1>
<form id="Form1" method="post" runat="server">
Licensee name: <asp:TextBox id="Name" runat="server" />
<asp:RequiredFieldValidator id="NameValidator" runat="server" ControlToValidate="Name" ErrorMessage="Enter your licensee name." /><br>
Password: <input type="password" id="Password" runat="server">
<asp:RequiredFieldValidator id="PasswordValidator1" runat="server" ControlToValidate="Password" ErrorMessage="Enter your password." /><br>
<asp:Button id="Button1" runat="server" Text="Log On" /><br>
<asp:Label id="ErrorText" runat="server" ForeColor="Red" />
</form>
<p><a href="Default.aspx">Menu</a></p>
</body>
</html>
