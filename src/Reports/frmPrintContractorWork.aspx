<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmPrintContractorWork" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>td { font-family: Verdana, Arial; font-size: 10px; } .CELL_BORDER_ALL { border: 1px solid #000000; }</style></head>
<body>
<form id="frmPrintContractorWork" method="post" runat="server">
<table>
  <tr><td colspan="2"><b>Stage Analysis</b></td></tr>
  <tr><td>User</td><td><asp:Label id="lblUser" runat="server" /></td></tr>
  <tr><td>Printed</td><td><asp:Label id="lblPrintDate" runat="server" /></td></tr>
  <tr><td>Contractor</td><td><asp:Label id="lblContractor" runat="server" /></td></tr>
</table><br>
<asp:Repeater id="rpWorkloadPerStage" runat="server">
  <HeaderTemplate><table border="1"><tr><td><b>Stage</b></td><td><b>Cases</b></td></tr></HeaderTemplate>
  <ItemTemplate><tr><td><%# DataBinder.Eval(Container.DataItem, "stage") %></td><td><%# DataBinder.Eval(Container.DataItem, "cases") %></td></tr></ItemTemplate>
  <FooterTemplate></table></FooterTemplate>
</asp:Repeater>
</form>
</body>
</html>
