<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmPrintAllCases" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"><title>Case List</title></head>
<body>
<table>
  <tr><td colspan="6"><b>CAMS - Case List</b></td></tr>
  <tr><td>User</td><td><asp:Label id="lblUser" runat="server" /></td><td>Date</td><td><asp:Label id="lblPrintDate" runat="server" /></td></tr>
  <tr><td>Status</td><td><asp:Label id="lblStatus" runat="server" /></td></tr>
  <tr><td colspan="6"><asp:Label id="lblParameters" runat="server">Parameters</asp:Label></td></tr>
  <tr id="rowParams1" runat="server">
    <td><asp:Label id="lblCaseidLabel" runat="server">Case ID</asp:Label></td><td><asp:Label id="lblCaseID" runat="server" /></td>
    <td><asp:Label id="lblRefNumLabel" runat="server">Ref. Num</asp:Label></td><td><asp:Label id="lblRefNumText" runat="server" /></td>
    <td><asp:Label id="lblGTLabel" runat="server">Grant Type</asp:Label></td><td><asp:Label id="lblGTText" runat="server" /></td></tr>
  <tr id="rowParams2" runat="server">
    <td><asp:Label id="lblSurnameLabel" runat="server">Surname</asp:Label></td><td><asp:Label id="lblSurname" runat="server" /></td>
    <td><asp:Label id="lblAddressLabel" runat="server">Address</asp:Label></td><td><asp:Label id="lblAddress" runat="server" /></td></tr>
  <tr id="rowParams3" runat="server">
    <td><asp:Label id="lblPostcodeLabel" runat="server">Postcode</asp:Label></td><td><asp:Label id="lblPostcode" runat="server" /></td>
    <td><asp:Label id="lblStatusLabel" runat="server">Status</asp:Label></td><td><asp:Label id="lblStatusText" runat="server" /></td></tr>
  <tr id="rowParams4" runat="server">
    <td><asp:Label id="lblGOLabel" runat="server">Grant Office</asp:Label></td><td><asp:Label id="lblGO" runat="server" /></td>
    <td><asp:Label id="lblStageLabel" runat="server">Stage</asp:Label></td><td><asp:Label id="lblStage" runat="server" /></td></tr>
  <tr id="rowParams5" runat="server">
    <td><asp:Label id="lblHALabel" runat="server">HA</asp:Label></td><td><asp:Label id="lblHA" runat="server" /></td>
    <td><asp:Label id="lblTALabel" runat="server">TA</asp:Label></td><td><asp:Label id="lblTA" runat="server" /></td>
    <td><asp:Label id="lblContractorLabel" runat="server">Contractor</asp:Label></td><td><asp:Label id="lblContractor" runat="server" /></td></tr>
</table>
<asp:DataGrid id="dgResults" runat="server" AutoGenerateColumns="False" CssClass="PRINT_GRID_ITEM" BorderWidth="1">
  <Columns>
    <asp:BoundColumn DataField="caseid" HeaderText="Case ID" />
    <asp:BoundColumn DataField="surname" HeaderText="Surname" />
    <asp:BoundColumn DataField="name" HeaderText="Name" />
    <asp:BoundColumn DataField="address" HeaderText="Address" />
    <asp:BoundColumn DataField="postcode" HeaderText="Postcode" />
    <asp:BoundColumn DataField="status" HeaderText="Status" />
    <asp:BoundColumn DataField="stage" HeaderText="Stage" />
    <asp:BoundColumn DataField="granttypeid" HeaderText="Grant Type" />
    <asp:BoundColumn DataField="grantoffice" HeaderText="Grant Office" />
    <asp:BoundColumn DataField="haname" HeaderText="HA" />
    <asp:BoundColumn DataField="taname" HeaderText="TA" />
    <asp:BoundColumn DataField="contractor" HeaderText="Contractor" />
  </Columns>
</asp:DataGrid>
</body>
</html>
