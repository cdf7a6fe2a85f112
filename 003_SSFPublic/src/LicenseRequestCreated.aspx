<%@ Page Inherits="SSFPublic.LicenseRequestCreated" %>
<html>
<head><title>License Request Created</title></head>
<body>
<h1>License Request Created</h1>
<p>Your license request has been submitted.  You will receive email when it has been processed.</p>
<p><a href="Default.aspx">Menu</a></p>
</body>
</html>
