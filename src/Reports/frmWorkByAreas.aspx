<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmWorkByAreas" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/Menu.ascx" %>
<html>
<head><title>CAMS - Work by Ind. Areas</title><link rel="stylesheet" href="../cams.css"><script language="javascript" src="reports.js"></script></head>
<body>
<form id="frmWorkByAreas" method="post" runat="server">
<table width="100%"><tr>
<td valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
  <span class="PAGE_TITLE">Work by Ind. Areas</span>
  <table>
    <tr><td>Years</td><td><asp:TextBox id="txtYearIni" runat="server" MaxLength="4" Columns="4" /> - <asp:TextBox id="txtYearEnd" runat="server" MaxLength="4" Columns="4" /></td></tr>
    <tr><td>Quarter</td><td><asp:DropDownList id="ddlQuarter" runat="server" /></td></tr>
  </table>
  <input type="button" id="btnExport" runat="server" value="Export" onclick="fnExport('frmPrintWorkbyAreas.aspx')">
  <asp:Button id="btnCancel" runat="server" Text="Cancel" />
</td></tr></table>
</form>
</body>
</html>
