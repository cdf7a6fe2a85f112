<%@ Page Inherits="SSFPublic.Reinstate" %>
<html>
<head><title>License Reinstatement</title></head>
<body>
<h1>License Reinstatement</h1>
<form id="Form1" method="post" runat="server">
<p>Request to have your license reinstated.</p>
<asp:Button id="Button1" runat="server" Text="Request Reinstatement" /><br>
<asp:Label id="ErrorDescription" runat="server" />
</form>
<p><a href="Default.aspx">Menu</a></p>
</body>
</html>
