<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmPrintSClient" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"><title>Client Listing</title></head>
<body>
<table>
  <tr><td><b>Client Listing</b></td><td>Printed by <asp:Label id="lblUser" runat="server" /></td><td><asp:Label id="lblPrintDate" runat="server" /></td></tr>
  <tr><td>Surname</td><td><asp:Label id="lblSurname" runat="server" /></td><td>Name</td><td><asp:Label id="lblName" runat="server" /></td></tr>
  <tr><td>Applicant NI number</td><td><asp:Label id="lblApplNIN" runat="server" /></td><td>Address</td><td><asp:Label id="lblAddress" runat="server" /></td></tr>
  <tr><td>Postcode</td><td><asp:Label id="lblPostcode" runat="server" /></td><td>Gender</td><td><asp:Label id="lblGender" runat="server" /></td></tr>
  <tr><td>Religion</td><td><asp:Label id="lblReligion" runat="server" /></td><td>Age</td><td><asp:Label id="lblOYThan" runat="server" /> <asp:Label id="lblAge" runat="server" /></td></tr>
  <tr><td>Visited from</td><td><asp:Label id="lblVisitedIni" runat="server" /></td><td>to</td><td><asp:Label id="lblVisitedFin" runat="server" /></td></tr>
  <tr><td>Savings</td><td><asp:Label id="lblMoreLessThan" runat="server" /> <asp:Label id="lblSavingAmount" runat="server" /></td></tr>
  <tr><td>With pension</td><td><asp:Label id="lblWPension" runat="server" /></td><td>With pension credit</td><td><asp:Label id="lblWPensioCredit" runat="server" /></td></tr>
  <tr><td>With occup. pension</td><td><asp:Label id="lblWOP" runat="server" /></td><td>With other income</td><td><asp:Label id="lblWOI" runat="server" /></td></tr>
  <tr><td>With income support</td><td><asp:Label id="lblWIS" runat="server" /></td></tr>
</table>
<asp:DataGrid id="dgResults" runat="server" AutoGenerateColumns="False" BorderWidth="1">
  <HeaderStyle Font-Bold="True" />
  <ItemStyle CssClass="PRINT_GRID_ITEM" />
  <Columns>
    <asp:BoundColumn DataField="SURNAME" HeaderText="Surname" />
    <asp:BoundColumn DataField="NAME" HeaderText="Name" />
    <asp:BoundColumn DataField="APPLIDN" HeaderText="NI number" />
    <asp:BoundColumn DataField="ADDRESS" HeaderText="Address" />
    <asp:BoundColumn DataField="POSTCODE" HeaderText="Postcode" />
    <asp:BoundColumn DataField="GENDER" HeaderText="Gender" />
    <asp:BoundColumn DataField="RELIGION" HeaderText="Religion" />
    <asp:BoundColumn DataField="AGE" HeaderText="Age" />
    <asp:BoundColumn DataField="PENSION" HeaderText="Pension" />
    <asp:BoundColumn DataField="PENSIONCREDIT" HeaderText="Pension credit" />
    <asp:BoundColumn DataField="OCCUPPENSION" HeaderText="Occup. pension" />
    <asp:BoundColumn DataField="OTHERINCOME" HeaderText="Other income" />
    <asp:BoundColumn DataField="INCOMESUPPORT" HeaderText="Income support" />
    <asp:BoundColumn DataField="MOREAMOUNT" />
    <asp:BoundColumn DataField="LESSAMOUNT" />
  </Columns>
</asp:DataGrid>
</body>
</html>
