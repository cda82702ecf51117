<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmPrintGTByAreas" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>td { font-family: Verdana, Arial; font-size: 10px; } .CELL_BORDER_ALL { border: 1px solid #000000; }</style></head>
<body>
<form id="frmPrintGTByAreas" method="post" runat="server">
<table>
  <tr><td colspan="2"><b>Grant Type by Ind. Areas</b></td></tr>
  <tr><td>User</td><td><asp:Label id="lblUser" runat="server" /></td></tr>
  <tr><td>Printed</td><td><asp:Label id="lblPrintDate" runat="server" /></td></tr>
  <tr><td>Years</td><td><asp:Label id="lblYears" runat="server" /></td></tr>
  <tr><td>Quarter</td><td><asp:Label id="lblQuarter" runat="server" /></td></tr>
</table>
<br><b>Workload (open cases)</b>
<asp:Literal id="litSummWorkload" runat="server" />
<br><b>SL21 issued in the period</b>
<asp:Literal id="litGTSL21" runat="server" />
<br><b>On site in the period</b>
<asp:Literal id="litGTOnsite" runat="server" />
<br><b>Completed on site in the period</b>
<asp:Literal id="litGTCompOnsite" runat="server" />
</form>
</body>
</html>
