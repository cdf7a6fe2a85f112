<%@ Page Inherits="SSFPublic.UsageReport" %>
<html>
<head><title>Usage Report</title></head>
<body>
<h1>Usage Report</h1>
<form id="Form1" method="post" runat="server">
<asp:Calendar id="Calendar" runat="server" /><br>
<asp:Label id="WeekStarting" runat="server" /><br>
<asp:Label id="TotalUsers" runat="server" /><br>
<asp:Label id="NewUsers" runat="server" /><br>
<asp:Label id="DeletedUsers" runat="server" /><br>
<asp:Label id="AverageFavorites" runat="server" /><br>
<asp:Table id="Table1" runat="server" BorderWidth="2">
<asp:TableRow><asp:TableCell>Date</asp:TableCell><asp:TableCell>Method</asp:TableCell><asp:TableCell>Client Errors</asp:TableCell><asp:TableCell>Server Errors</asp:TableCell><asp:TableCell>Successes</asp:TableCell></asp:TableRow>
</asp:Table>
<asp:Label id="Status" runat="server" ForeColor="Red" />
</form>
<p><a href="Default.aspx">Menu</a></p>
</body>
</html>
