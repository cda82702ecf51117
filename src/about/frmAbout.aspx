<%@ Page Language="VB" %>
<html>
<head><title>About CAMS</title><link rel="stylesheet" href="../cams.css"></head>
<body>
<p class="PAGE_TITLE"><%= System.Configuration.ConfigurationManager.AppSettings("AppName") %></p>
<p class="PAGE_CONTROL_TEXT">Case Management System, version <%= System.Configuration.ConfigurationManager.AppSettings("AppVersion") %></p>
<a href="javascript:window.close();">Close</a>
</body>
</html>
