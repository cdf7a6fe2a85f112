<%@ Control Inherits="SeltaRel.SeltaRelBaseMenu" %>
<%@ Register TagPrefix="SeltaRel" TagName="SignInBanner" Src="SeltaRelSignInBanner.ascx" %>
<SeltaRel:SignInBanner id="SignIn" runat="server" />
<a href="Default.aspx">Home</a><br>
<a href="migrate.aspx">Migrate Phase I Favorites</a>
