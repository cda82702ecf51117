<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmContractorStage" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/Menu.ascx" %>
<html>
<head><title>CAMS - Stage Analysis</title><link rel="stylesheet" href="../cams.css"><script language="javascript" src="reports.js"></script></head>
<body>
<form id="frmContractorStage" method="post" runat="server">
<table width="100%"><tr>
<td valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
  <span class="PAGE_TITLE">Stage Analysis</span>
  <table><tr><td>Contractor</td><td><asp:DropDownList id="ddlContractor" runat="server" /></td></tr></table>
  <input type="button" id="btnExport" runat="server" value="Export" onclick="fnExportContractor()">
  <asp:Button id="btnCancel" runat="server" Text="Cancel" />
</td></tr></table>
</form>
</body>
</html>
