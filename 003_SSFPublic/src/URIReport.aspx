<%@ Page Inherits="SSFPublic.URIReport" %>
<html>
<head><title>URI Report</title></head>
<body>
<h1>URI Report</h1>
<form id="Form1" method="post" runat="server">
<asp:Calendar id="Calendar" runat="server" /><br>
<asp:Label id="WeekBeginning" runat="server" /><br>
<asp:Table id="Table1" runat="server" BorderWidth="2">
<asp:TableRow><asp:TableCell>URI</asp:TableCell><asp:TableCell>New Users</asp:TableCell><asp:TableCell>Total Users</asp:TableCell></asp:TableRow>
</asp:Table>
<asp:DataGrid id="ReportDetail" runat="server" />
<asp:Label id="Status" runat="server" ForeColor="Red" />
</form>
<p><a href="Default.aspx">Menu</a></p>
</body>
</html>
