<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmPrintQSummary" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>td { font-family: Verdana, Arial; font-size: 10px; }</style></head>
<body>
<form id="frmPrintQSummary" method="post" runat="server">
<table>
  <tr><td colspan="2"><b>Quarterly Summary</b></td></tr>
  <tr><td>User</td><td><asp:Label id="lblUser" runat="server" /></td></tr>
  <tr><td>Printed</td><td><asp:Label id="lblPrintDate" runat="server" /></td></tr>
  <tr><td>Years</td><td><asp:Label id="lblYears" runat="server" /></td></tr>
  <tr><td>Quarter</td><td><asp:Label id="lblQuarter" runat="server" /></td></tr>
</table><br>
<table border="1">
  <tr><td></td><td><b>Q1</b></td><td><b>Q2</b></td><td><b>Q3</b></td><td><b>Q4</b></td></tr>
  <tr><td colspan="5"><b>Cases</b></td></tr>
  <asp:Repeater id="rpTableA" runat="server"><ItemTemplate><tr><td><%# DataBinder.Eval(Container.DataItem, "description") %></td><td><asp:Label id="lblTableAQ1" runat="server" Visible="False" /></td><td><asp:Label id="lblTableAQ2" runat="server" Visible="False" /></td><td><asp:Label id="lblTableAQ3" runat="server" Visible="False" /></td><td><asp:Label id="lblTableAQ4" runat="server" Visible="False" /></td></tr></ItemTemplate></asp:Repeater>
  <tr><td colspan="5"><b>Technical work</b></td></tr>
  <asp:Repeater id="rpTableB" runat="server"><ItemTemplate><tr><td><%# DataBinder.Eval(Container.DataItem, "description") %></td><td><asp:Label id="lblTableBQ1" runat="server" Visible="False" /></td><td><asp:Label id="lblTableBQ2" runat="server" Visible="False" /></td><td><asp:Label id="lblTableBQ3" runat="server" Visible="False" /></td><td><asp:Label id="lblTableBQ4" runat="server" Visible="False" /></td></tr></ItemTemplate></asp:Repeater>
  <tr><td colspan="5"><b>Completions: over cost and grant</b></td></tr>
  <asp:Repeater id="rpGCDetails" runat="server"><ItemTemplate><tr><td><%# DataBinder.Eval(Container.DataItem, "description") %></td><td><asp:Label id="lblGCDQ1" runat="server" Visible="False" /></td><td><asp:Label id="lblGCDQ2" runat="server" Visible="False" /></td><td><asp:Label id="lblGCDQ3" runat="server" Visible="False" /></td><td><asp:Label id="lblGCDQ4" runat="server" Visible="False" /></td></tr></ItemTemplate></asp:Repeater>
  <tr><td>Over cost as % of grant</td><td><asp:Label id="lblTotalCostQ1" runat="server" Visible="False" /></td><td><asp:Label id="lblTotalCostQ2" runat="server" Visible="False" /></td><td><asp:Label id="lblTotalCostQ3" runat="server" Visible="False" /></td><td><asp:Label id="lblTotalCostQ4" runat="server" Visible="False" /></td></tr>
  <tr><td colspan="5"><b>Approvals by grant type</b></td></tr>
  <asp:Repeater id="rpGrantTypes" runat="server"><ItemTemplate><tr><td><%# DataBinder.Eval(Container.DataItem, "description") %></td><td><asp:Label id="lblGTQ1" runat="server" Visible="False" /></td><td><asp:Label id="lblGTQ2" runat="server" Visible="False" /></td><td><asp:Label id="lblGTQ3" runat="server" Visible="False" /></td><td><asp:Label id="lblGTQ4" runat="server" Visible="False" /></td></tr></ItemTemplate></asp:Repeater>
  <tr><td colspan="5"><b>Visits made by their target</b></td></tr>
  <asp:Repeater id="rpPerVisitsComp" runat="server"><ItemTemplate><tr><td><%# DataBinder.Eval(Container.DataItem, "description") %></td><td><asp:Label id="lblPVCQ1" runat="server" Visible="False" /></td><td><asp:Label id="lblPVCQ2" runat="server" Visible="False" /></td><td><asp:Label id="lblPVCQ3" runat="server" Visible="False" /></td><td><asp:Label id="lblPVCQ4" runat="server" Visible="False" /></td></tr></ItemTemplate></asp:Repeater>
</table>
</form>
</body>
</html>
