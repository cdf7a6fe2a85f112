<%@ Page Inherits="SSFPublic.Renew" %>
<html>
<head><title>License Renewal</title></head>
<body>
<h1>License Renewal</h1>
<form id="Form1" method="post" runat="server">
<p>Request to have your license renewed.</p>
<asp:Button id="Button1" runat="server" Text="Request Renewal" /><br>
<asp:Label id="ErrorDescription" runat="server" />
</form>
<p><a href="Default.aspx">Menu</a></p>
</body>
</html>
