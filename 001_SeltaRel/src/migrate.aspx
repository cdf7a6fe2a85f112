<%@ Page Inherits="SeltaRel.migrate" %>
<%@ Register TagPrefix="SeltaRel" TagName="Banner" Src="SeltaRelBanner.ascx" %>
<%@ Register TagPrefix="SeltaRel" TagName="BaseMenu" Src="SeltaRelBaseMenu.ascx" %>
<%@ Register TagPrefix="SeltaRel" TagName="Footer" Src="SeltaRelFooter.ascx" %>
<%@ Register TagPrefix="Favorites" Namespace="FavoritesServerControl" Assembly="FavoritesServerControl" %>
<html>
<head><title>Migrate Phase I Favorites</title></head>
<body>
<form id="Form1" method="post" runat="server">
<SeltaRel:Banner id="Banner" runat="server" />
<table width="100%">
<tr>
<td valign="top"><SeltaRel:BaseMenu id="LeftMenu" runat="server" /></td>
<td valign="top">
<h2>Migrate Phase I Favorites</h2>
Phase I user name: <asp:TextBox id="P1Username" runat="server" /><br>
Phase I password: <input type="password" id="P1Password" runat="server"><br>
<asp:Button id="SubmitMigrate" runat="server" Text="Migrate" /><br>
<asp:Label id="ErrorMessage" runat="server" ForeColor="Red" />
</td>
<td valign="top"><Favorites:FavoritesServerControl id="FavoritesServerControl1" runat="server" /></td>
</tr>
</table>
<SeltaRel:Footer id="Footer" runat="server" />
</form>
</body>
</html>
