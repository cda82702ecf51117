<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmSClient" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/Menu.ascx" %>
<%@ Register TagPrefix="pac" Namespace="PACNET.WebControls" Assembly="PACNET" %>
<html>
<head><title>CAMS - Search Client</title><link rel="stylesheet" href="../cams.css">
<script language="javascript">
function fnPost(ev) { document.getElementById('hdEvent').value = ev; document.forms[0].submit(); }
function fnSelRow(i) { document.getElementById('hdRowId').value = i; fnPost('selrow'); }
// Pop-up mode: hands the client id to the opener (frmCase), which loads it on "updcontrol_clients".
function fnSetClient(id) {
  var d = window.opener.document;
  d.getElementById('hdTemp').value = id;
  d.getElementById('hdEvent').value = 'updcontrol_clients';
  d.forms[0].submit();
  window.close();
}
</script>
</head>
<body>
<form id="frmSClient" method="post" runat="server">
<table width="100%"><tr>
<td valign="top" width="160" id="colCamsMenu" runat="server"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
<span class="PAGE_TITLE">Search Client</span>
<table cellpadding="2">
  <tr><td>Surname</td><td><asp:TextBox id="txtSurname" runat="server" /></td>
      <td>Name</td><td><asp:TextBox id="txtName" runat="server" /></td></tr>
  <tr><td>Applicant NI number</td><td><asp:TextBox id="txtAppNINumber" runat="server" /></td>
      <td>Address</td><td><asp:TextBox id="txtAddress" runat="server" /></td></tr>
  <tr><td>Postcode</td><td><asp:TextBox id="txtPostcode" runat="server" /></td>
      <td>Gender</td><td><asp:DropDownList id="ddlGender" runat="server" /></td></tr>
  <tr><td>Religion</td><td><asp:DropDownList id="ddlReligion" runat="server" /></td>
      <td>Age</td><td><asp:RadioButton id="rbOlder" runat="server" GroupName="OYThan" Text="Older than" />
      <asp:RadioButton id="rbYounger" runat="server" GroupName="OYThan" Text="Younger than" />
      <asp:TextBox id="txtAppAge" runat="server" MaxLength="3" Columns="3" /></td></tr>
  <tr><td>Visited from</td><td><asp:TextBox id="txtFchVisitedIni" runat="server" MaxLength="10" /> (dd/mm/yyyy)</td>
      <td>to</td><td><asp:TextBox id="txtFchVisitedFin" runat="server" MaxLength="10" /></td></tr>
  <tr><td>With</td><td colspan="3"><asp:CheckBox id="chkWPension" runat="server" Text="Pension" />
      <asp:CheckBox id="chkWPensionCredit" runat="server" Text="Pension credit" />
      <asp:CheckBox id="chkWOccupPension" runat="server" Text="Occupational pension" />
      <asp:CheckBox id="chkWOtherIncome" runat="server" Text="Other income" />
      <asp:CheckBox id="chkWIncomeSupport" runat="server" Text="Income support" /></td></tr>
  <tr><td>Savings</td><td colspan="3"><asp:RadioButton id="rbMore" runat="server" GroupName="Saving" Text="More than" />
      <asp:RadioButton id="rbLess" runat="server" GroupName="Saving" Text="Less than" />
      <asp:Label id="lblSymbol" runat="server" /><asp:TextBox id="txtMoreLessThan" runat="server" MaxLength="12" /></td></tr>
</table>
<asp:Button id="btnSearch" runat="server" Text="Search" />
<input type="button" id="btnOpen" runat="server" value="Open" onclick="fnPost('openclient')">
<input type="button" id="btnPrint" runat="server" value="Print" onclick="window.open('frmPrintSClients.aspx')">
<input type="button" id="btnCancel" runat="server" value="Cancel" onclick="fnPost('cancel')">
<asp:Panel id="pnlResults" runat="server">
  <asp:DataGrid id="dgResults" runat="server" AutoGenerateColumns="False" Width="100%" CellPadding="2">
    <HeaderStyle Font-Bold="True" />
    <ItemStyle CssClass="PAGE_GRID_ITEM" />
    <AlternatingItemStyle CssClass="PAGE_GRID_ALTERNATING" />
    <Columns>
      <asp:TemplateColumn Visible="False" />
      <asp:TemplateColumn />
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
  Records: <asp:Label id="lblTotalRecords" runat="server" /> Pages: <asp:Label id="lblTotalPages" runat="server" />
  <pac:PagingBar id="PagingBar1" runat="server" />
  Records per page: <asp:TextBox id="txtRecordsPerPage" runat="server" Columns="4" />
  <asp:ImageButton id="imgBtnRefresh" runat="server" ImageUrl="../images/view.gif" AlternateText="Refresh" />
</asp:Panel>
<asp:Panel id="pnlNoResults" runat="server">
  <asp:Label id="lblMsgNoResults" runat="server" CssClass="PAGE_ERROR_MSG">No clients found</asp:Label>
</asp:Panel>
<input type="hidden" id="hdEvent" runat="server">
<input type="hidden" id="hdRowId" runat="server">
<input type="hidden" id="hdItemID" runat="server">
</td></tr></table>
</form>
</body>
</html>
