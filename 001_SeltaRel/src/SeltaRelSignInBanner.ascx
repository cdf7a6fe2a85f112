<%@ Control Inherits="SeltaRel.SeltaRelSignInBanner" %>
<asp:PlaceHolder id="PlaceHolder1" runat="server" />
