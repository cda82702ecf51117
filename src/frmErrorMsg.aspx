<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmErrorMsg" %>
<html>
<head><title>CAMS - Error</title><link rel="stylesheet" href="cams.css"></head>
<body>
<p class="PAGE_ERROR_MSG">An unexpected error has occurred. Please try again or contact your IT support.</p>
<a href="javascript:history.back();">Back</a>
</body>
</html>
