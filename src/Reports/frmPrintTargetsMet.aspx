<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmPrintTargetsMet" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>td { font-family: Verdana, Arial; font-size: 10px; } .CELL_BORDER_ALL { border: 1px solid #000000; }</style></head>
<body>
<form id="frmPrintTargetsMet" method="post" runat="server">
<table>
  <tr><td colspan="2"><b>Targets Met/Not Met</b></td></tr>
  <tr><td>User</td><td><asp:Label id="lblUser" runat="server" /></td></tr>
  <tr><td>Printed</td><td><asp:Label id="lblPrintDate" runat="server" /></td></tr>
  <tr><td>Years</td><td><asp:Label id="lblYears" runat="server" /></td></tr>
  <tr><td>Quarter</td><td><asp:Label id="lblQuarter" runat="server" /></td></tr>
</table>
<br><b>Application targets</b>
<asp:DataGrid id="dgApp" runat="server" AutoGenerateColumns="False" GridLines="Both" BorderColor="Black" BorderWidth="1">
  <Columns>
    <asp:BoundColumn DataField="granttype" HeaderText="Grant Type" />
    <asp:BoundColumn DataField="cases" HeaderText="Cases" />
    <asp:BoundColumn DataField="met" HeaderText="Met" />
    <asp:BoundColumn DataField="notmet" HeaderText="Not Met" />
    <asp:BoundColumn DataField="casesontarget" HeaderText="Cases on Target" />
  </Columns>
</asp:DataGrid>
<br><b>Completion targets</b>
<asp:DataGrid id="dgCOMP" runat="server" AutoGenerateColumns="False" GridLines="Both" BorderColor="Black" BorderWidth="1">
  <Columns>
    <asp:BoundColumn DataField="granttype" HeaderText="Grant Type" />
    <asp:BoundColumn DataField="cases" HeaderText="Cases" />
    <asp:BoundColumn DataField="met" HeaderText="Met" />
    <asp:BoundColumn DataField="notmet" HeaderText="Not Met" />
    <asp:BoundColumn DataField="casesontarget" HeaderText="Cases on Target" />
  </Columns>
</asp:DataGrid>
</form>
</body>
</html>
