<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmImport" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/Menu.ascx" %>
<html>
<head><title>CAMS - Import</title><link rel="stylesheet" href="../cams.css"></head>
<body>
<form id="frmImport" method="post" enctype="multipart/form-data" runat="server">
<table width="100%"><tr>
<td valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
  <span class="PAGE_TITLE">Import Cases</span>
  <table>
    <tr><td class="PAGE_CONTROL_TEXT">Excel file (.xls)</td><td><input type="file" id="fileField" runat="server" size="50"></td></tr>
    <tr><td></td><td><asp:Button id="btnImport" runat="server" Text="Import" /> <asp:Button id="btnCancel" runat="server" Text="Cancel" /></td></tr>
  </table>
  <asp:Label id="lblMsgImport" runat="server" CssClass="PAGE_ERROR_MSG" /><br>
  <asp:TextBox id="txtLog" runat="server" TextMode="MultiLine" ReadOnly="True" Rows="20" Columns="90" />
</td></tr></table>
</form>
</body>
</html>
