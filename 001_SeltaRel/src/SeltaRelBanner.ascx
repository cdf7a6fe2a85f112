<%@ Control Inherits="SeltaRel.SeltaRelBanner" %>
<h1>SeltaRel</h1>
