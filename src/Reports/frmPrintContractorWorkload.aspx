<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmPrintContractorWorkload" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>td { font-family: Verdana, Arial; font-size: 10px; } .CELL_BORDER_ALL { border: 1px solid #000000; }</style></head>
<body>
<form id="frmPrintContractorWorkload" method="post" runat="server">
<table>
  <tr><td colspan="2"><b>Contractor Workload</b></td></tr>
  <tr><td>User</td><td><asp:Label id="lblUser" runat="server" /></td></tr>
  <tr><td>Printed</td><td><asp:Label id="lblPrintDate" runat="server" /></td></tr>
</table><br>
<asp:DataGrid id="dgContractors" runat="server" AutoGenerateColumns="False" GridLines="Both" BorderColor="Black" BorderWidth="1">
  <Columns>
    <asp:BoundColumn DataField="companyname" HeaderText="Contractor" />
    <asp:BoundColumn DataField="sl21" HeaderText="SL21" />
    <asp:BoundColumn DataField="os" HeaderText="On Site" />
    <asp:BoundColumn DataField="total" HeaderText="% of Total" />
  </Columns>
</asp:DataGrid>
<table>
  <tr><td>Total SL21</td><td><asp:Label id="lblTotSL21" runat="server" /></td></tr>
  <tr><td>Total On Site</td><td><asp:Label id="tblTotOs" runat="server" /></td></tr>
</table>
</form>
</body>
</html>
