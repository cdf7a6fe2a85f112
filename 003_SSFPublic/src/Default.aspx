<%@ Page Inherits="SSFPublic._Default" %>
<html>
<head><title>Favorites Service Licensees</title></head>
<body>
<h1>Favorites Service Licensees</h1>
<ul>
<li><a href="NewLicense.aspx">Request a new license</a></li>
<li><a href="Logon.aspx">Log on</a></li>
<li><a href="Change.aspx">Change your contact information</a></li>
<li><a href="Renew.aspx">Renew your license</a></li>
<li><a href="Reinstate.aspx">Reinstate your license</a></li>
<li><a href="UsageReport.aspx">Usage report</a></li>
<li><a href="URIReport.aspx">URI report</a></li>
</ul>
</body>
</html>
