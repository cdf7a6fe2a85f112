<%@ Control Inherits="SeltaRel.SeltaRelFooter" %>
<hr>
<small>SeltaRel</small>
