<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmPrintWorkbyAreas" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>td { font-family: Verdana, Arial; font-size: 10px; } .CELL_BORDER_ALL { border: 1px solid #000000; }</style></head>
<body>
<form id="frmPrintWorkbyAreas" method="post" runat="server">
<table>
  <tr><td colspan="2"><b>Work by Ind. Areas</b></td></tr>
  <tr><td>User</td><td><asp:Label id="lblUser" runat="server" /></td></tr>
  <tr><td>Printed</td><td><asp:Label id="lblPrintDate" runat="server" /></td></tr>
  <tr><td>Years</td><td><asp:Label id="lblYears" runat="server" /></td></tr>
  <tr><td>Quarter</td><td><asp:Label id="lblQuarter" runat="server" /></td></tr>
</table>
<br><b>Cases added in the period by area and stage</b>
<asp:Literal id="litWorkAreas" runat="server" />
</form>
</body>
</html>
