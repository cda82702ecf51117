<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmProfessionals" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/Menu.ascx" %>
<%@ Register TagPrefix="pac" Namespace="PACNET.WebControls" Assembly="PACNET" %>
<html>
<head><title>CAMS - Professionals</title><link rel="stylesheet" href="../cams.css">
<script language="javascript">
function fnSubmit(ev) { var f = document.forms[0]; f.hdEvent.value = ev; f.submit(); }
function fnSelRow(i) { document.forms[0].hdRowId.value = i; fnSubmit('selrow'); }
function fnDelete() { var f = document.forms[0]; if (f.hdAction.value != 'U') return; f.hdAction.value = 'D'; fnSubmit('save'); }
function fnSetProfessional(id) {
  var o = window.opener;
  if (o && !o.closed) {
    var f = o.document.forms[0];
    f.hdTemp.value = id;
    f.hdEvent.value = o.document.getElementById('ddlArch_Arch') ? 'updcontrol_ddlArch_Arch' : 'updcontrol';
    f.submit();
  }
  window.close();
}
</script>
</head>
<body>
<form id="frmProfessionals" method="post" runat="server" onsubmit="this.hdEvent.value='';">
<input type="hidden" id="hdEvent" runat="server"><input type="hidden" id="hdAction" runat="server">
<input type="hidden" id="hdRowId" runat="server"><input type="hidden" id="hdItemID" runat="server">
<table width="100%"><tr>
<td id="colCamsMenu" runat="server" valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
  <span class="PAGE_TITLE">Professionals</span>
  <table>
    <tr><td>Surname</td><td><asp:TextBox id="txtSurname" runat="server" MaxLength="50" /></td>
        <td>Name</td><td><asp:TextBox id="txtName" runat="server" MaxLength="50" /></td></tr>
    <tr><td>Profession</td><td><asp:DropDownList id="ddlProfession" runat="server" /></td>
        <td>Postcode</td><td><asp:TextBox id="txtPostcode" runat="server" MaxLength="10" /></td></tr>
    <tr><td>Address</td><td colspan="3"><asp:TextBox id="txtAddress" runat="server" MaxLength="200" Width="400" /></td></tr>
    <tr><td>Telephone</td><td><asp:TextBox id="txtTelephone" runat="server" MaxLength="20" /></td>
        <td>Mobile</td><td><asp:TextBox id="txtMobile" runat="server" MaxLength="20" /></td></tr>
    <tr><td>Email</td><td colspan="3"><asp:TextBox id="txtEmail" runat="server" MaxLength="100" Width="400" /></td></tr>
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
        <asp:BoundColumn DataField="PROFESSIONALID" HeaderText="ID" />
        <asp:BoundColumn DataField="SURNAME" HeaderText="Surname" />
        <asp:BoundColumn DataField="NAME" HeaderText="Name" />
        <asp:BoundColumn DataField="PROFESSIONDESC" HeaderText="Profession" />
        <asp:BoundColumn DataField="TELEPHONE" HeaderText="Telephone" />
        <asp:BoundColumn DataField="EMAIL" HeaderText="Email" />
        <asp:BoundColumn Visible="False" />
      </Columns>
    </asp:DataGrid>
  </asp:Panel>
  <asp:Panel id="pnlNoResults" runat="server" Visible="False">
    <asp:Label id="lblMsgNoResults" runat="server">No professionals found.</asp:Label>
  </asp:Panel>
</td></tr></table>
</form>
</body>
</html>
