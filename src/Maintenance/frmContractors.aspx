<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmContractors" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/Menu.ascx" %>
<%@ Register TagPrefix="pac" Namespace="PACNET.WebControls" Assembly="PACNET" %>
<html>
<head><title>CAMS - Contractors</title><link rel="stylesheet" href="../cams.css">
<script language="javascript">
function fnSubmit(ev) { var f = document.forms[0]; f.hdEvent.value = ev; f.submit(); }
function fnSelRow(i) { document.forms[0].hdRowId.value = i; fnSubmit('selrow'); }
function fnDelete() { var f = document.forms[0]; if (f.hdAction.value != 'U') return; f.hdAction.value = 'D'; fnSubmit('save'); }
function fnSetContractor(id) {
  var o = window.opener;
  if (o && !o.closed) {
    var f = o.document.forms[0];
    var b = o.document.getElementById('hdbtnOpenContratorID');
    f.hdTemp.value = id;
    f.hdEvent.value = (b && b.value.toUpperCase().indexOf('SL21') >= 0) ? 'updcontrol_SL21_Contractor' : 'updcontrol_EST_Contractor';
    f.submit();
  }
  window.close();
}
</script>
</head>
<body>
<form id="frmContractors" method="post" runat="server" onsubmit="this.hdEvent.value='';">
<input type="hidden" id="hdEvent" runat="server"><input type="hidden" id="hdAction" runat="server">
<input type="hidden" id="hdRowId" runat="server"><input type="hidden" id="hdItemID" runat="server">
<table width="100%"><tr>
<td id="colCamsMenu" runat="server" valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
  <span class="PAGE_TITLE">Contractors</span>
  <table>
    <tr><td>Company name</td><td><asp:TextBox id="txtCompanyName" runat="server" MaxLength="100" /></td>
        <td>Contact name</td><td><asp:TextBox id="txtContactName" runat="server" MaxLength="100" /></td></tr>
    <tr><td>Address</td><td colspan="3"><asp:TextBox id="txtAddress" runat="server" MaxLength="200" Width="400" /></td></tr>
    <tr><td>Postcode</td><td><asp:TextBox id="txtPostcode" runat="server" MaxLength="10" /></td>
        <td>Preferred location</td><td><asp:DropDownList id="ddlPreLocation" runat="server" /></td></tr>
    <tr><td>Telephone</td><td><asp:TextBox id="txtTelephone" runat="server" MaxLength="20" /></td>
        <td>Mobile</td><td><asp:TextBox id="txtMobile" runat="server" MaxLength="20" /></td></tr>
    <tr><td>Fax</td><td><asp:TextBox id="txtFax" runat="server" MaxLength="20" /></td>
        <td>Email</td><td><asp:TextBox id="txtEmail" runat="server" MaxLength="100" /></td></tr>
    <tr><td>Warranty</td><td><asp:DropDownList id="ddlWarranty" runat="server" /></td>
        <td>Value of work</td><td><asp:Label id="lblSymbol" runat="server" /><asp:TextBox id="txtValueWork" runat="server" MaxLength="13" /></td></tr>
    <tr><td>VAT registered</td><td><asp:CheckBox id="chkVatRegistered" runat="server" /></td>
        <td>VAT number</td><td><asp:TextBox id="txtVATNumber" runat="server" MaxLength="20" /></td></tr>
  </table>
  <asp:Button id="btnAdd" runat="server" Text="Add" UseSubmitBehavior="False" OnClientClick="fnSubmit('add');return false;" />
  <input type="button" value="Save" onclick="fnSubmit('save')">
  <input type="button" value="Delete" onclick="fnDelete()">
  <input type="button" value="Cancel" onclick="fnSubmit('cancel')">
  <br><br>
  Records per page <asp:TextBox id="txtRecordsPerPage" runat="server" Columns="4" /> <asp:ImageButton id="imgBtnRefresh" runat="server" ImageUrl="../images/view.gif" AlternateText="Refresh" />
  <asp:Panel id="pnlResults" runat="server">
    Records: <asp:Label id="lblTotalRecords" runat="server" /> Pages: <asp:Label id="lblTotalPages" runat="server" />
    <pac:PagingBar id="PagingBar1" runat="server" />
    <asp:DataGrid id="dgResults" runat="server" AutoGenerateColumns="False" AllowPaging="False" Width="100%">
      <ItemStyle CssClass="PAGE_GRID_ITEM" /><AlternatingItemStyle CssClass="PAGE_GRID_ALTERNATING" />
      <Columns>
        <asp:BoundColumn />
        <asp:BoundColumn DataField="CONTRACTORID" HeaderText="ID" />
        <asp:BoundColumn DataField="COMPANYNAME" HeaderText="Company" />
        <asp:BoundColumn DataField="CONTACTNAME" HeaderText="Contact" />
        <asp:BoundColumn DataField="TELEPHONE" HeaderText="Telephone" />
        <asp:BoundColumn DataField="LOCATIONDESC" HeaderText="Location" />
        <asp:BoundColumn DataField="VATREG" HeaderText="VAT" />
        <asp:BoundColumn HeaderText="Value of work" />
        <asp:BoundColumn Visible="False" />
      </Columns>
    </asp:DataGrid>
  </asp:Panel>
  <asp:Panel id="pnlNoResults" runat="server" Visible="False">
    <asp:Label id="lblMsgNoResults" runat="server">No contractors found.</asp:Label>
  </asp:Panel>
</td></tr></table>
</form>
</body>
</html>
