<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmHome" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="Menu.ascx" %>
<html>
<head><title>CAMS - Home</title><link rel="stylesheet" href="cams.css"></head>
<body>
<form id="frmHome" method="post" runat="server">
<table width="100%"><tr>
<td valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
  <asp:Panel id="pnlCaseSumm" runat="server">
    <asp:Label id="lblTitleCS" runat="server" CssClass="PAGE_TITLE">Case Summary</asp:Label>
    <table>
      <tr><td><asp:Image id="Image1" runat="server" ImageUrl="images/status_n.gif" /> Normal</td><td><asp:Label id="lblTotNormal" runat="server" /></td></tr>
      <tr><td><asp:Image id="Image2" runat="server" ImageUrl="images/status_a.gif" /> Attention</td><td><asp:Label id="lblTotAtt" runat="server" /></td></tr>
      <tr><td><asp:Image id="Image3" runat="server" ImageUrl="images/status_ia.gif" /> Immediate Attention</td><td><asp:Label id="lblTotImAtt" runat="server" /></td></tr>
      <tr><td><asp:Image id="Image4" runat="server" ImageUrl="images/status_cl.gif" /> Closed</td><td><asp:Label id="lblTotClosed" runat="server" /></td></tr>
      <tr><td><asp:Image id="Image5" runat="server" ImageUrl="images/status_ca.gif" /> Cancelled</td><td><asp:Label id="lblTotCanc" runat="server" /></td></tr>
    </table>
  </asp:Panel>
  <asp:Label id="lblTitleMyWC" runat="server" CssClass="PAGE_TITLE">My Working Cases</asp:Label>
  <asp:Panel id="pnlMyWorkingCases" runat="server">
    <table>
      <tr><td><asp:Image id="Image6" runat="server" ImageUrl="images/status_n.gif" /> Normal</td><td><asp:Label id="lblAGNormal" runat="server" /></td></tr>
      <tr><td><asp:Image id="Image7" runat="server" ImageUrl="images/status_a.gif" /> Attention</td><td><asp:Label id="lblAGAtt" runat="server" /></td></tr>
      <tr><td><asp:Image id="Image8" runat="server" ImageUrl="images/status_ia.gif" /> Immediate Attention</td><td><asp:Label id="lblAGImAtt" runat="server" /></td></tr>
    </table>
  </asp:Panel>
  <asp:Button id="btnSCases" runat="server" Text="Search Cases" /><br>
  <asp:Label id="lblMessage" runat="server" />
</td></tr></table>
</form>
</body>
</html>
