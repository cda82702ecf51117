<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmUsers" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/Menu.ascx" %>
<%@ Register TagPrefix="pac" Namespace="PACNET.WebControls" Assembly="PACNET" %>
<html>
<head><title>CAMS - Users</title><link rel="stylesheet" href="../cams.css">
<script language="javascript">
function fnSubmit(ev) { var f = document.forms[0]; f.hdEvent.value = ev; f.submit(); }
function fnSelRow(i) { document.forms[0].hdRowId.value = i; fnSubmit('selrow'); }
function fnDelete() { var f = document.forms[0]; if (f.hdItemID.value == '') return; f.hdAction.value = 'D'; fnSubmit('save'); }
function chkActNotification_onCheckedChanged() { var f = document.forms[0]; if (f.chkActNotification.checked && Trim(f.txtEmail.value) == '') f.txtEmail.focus(); }
function fnLoad() { var f = document.forms[0]; f.hdEvent.value = ''; if (f.hdPassword.value != '') f.txtPassword.value = f.hdPassword.value; }
</script>
</head>
<body onload="fnLoad()">
<form id="frmUsers" method="post" runat="server">
<input type="hidden" id="hdEvent" runat="server"><input type="hidden" id="hdAction" runat="server">
<input type="hidden" id="hdRowId" runat="server"><input type="hidden" id="hdItemID" runat="server">
<input type="hidden" id="hdPassword" runat="server">
<table width="100%"><tr>
<td valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
  <span class="PAGE_TITLE">Users</span>
  <table>
    <tr><td>Surname</td><td><asp:TextBox id="txtSurname" runat="server" MaxLength="50" /></td>
        <td>Name</td><td><asp:TextBox id="txtName" runat="server" MaxLength="50" /></td></tr>
    <tr><td>Abbreviation</td><td><asp:TextBox id="txtAbbr" runat="server" MaxLength="10" />
          <asp:Label id="lblValAbbrev" runat="server" CssClass="PAGE_ERROR_MSG" /></td>
        <td>Access group</td><td><asp:DropDownList id="ddlAccessGroup" runat="server" /></td></tr>
    <tr><td>Login</td><td><asp:TextBox id="txtLogin" runat="server" MaxLength="30" />
          <asp:Label id="lblValLogin" runat="server" CssClass="PAGE_ERROR_MSG" /></td>
        <td>Password</td><td><asp:TextBox id="txtPassword" runat="server" TextMode="Password" MaxLength="20" /></td></tr>
    <tr><td>Email</td><td><asp:TextBox id="txtEmail" runat="server" MaxLength="100" /></td>
        <td colspan="2"><asp:CheckBox id="chkActNotification" runat="server" Text="Email notification" />
          <asp:CheckBox id="chkAllowInternetCnn" runat="server" Text="Internet connection" /></td></tr>
  </table>
  <input type="button" id="btnAdd" runat="server" value="Add" onclick="fnSubmit('add')">
  <input type="button" id="btnSave" runat="server" value="Save" onclick="fnSubmit('save')">
  <input type="button" id="btnDelete" runat="server" value="Delete" onclick="fnDelete()">
  <input type="button" id="btnCancel" runat="server" value="Cancel" onclick="fnSubmit('cancel')">
  <br><br>
  <asp:Panel id="pnlResults" runat="server">
    Records per page <asp:TextBox id="txtRecordsPerPage" runat="server" Columns="4" />
    <asp:ImageButton id="imgBtnRefresh" runat="server" ImageUrl="../images/check.gif" AlternateText="Refresh" />
    Total records <asp:Label id="lblTotalRecords" runat="server" /> Pages <asp:Label id="lblTotalPages" runat="server" />
    <pac:PagingBar id="PagingBar1" runat="server" />
    <asp:DataGrid id="dgResults" runat="server" AutoGenerateColumns="False" AllowPaging="False" Width="100%"
        ItemStyle-CssClass="PAGE_GRID_ITEM" AlternatingItemStyle-CssClass="PAGE_GRID_ALTERNATING">
      <Columns>
        <asp:TemplateColumn />
        <asp:BoundColumn DataField="userid" Visible="False" />
        <asp:BoundColumn DataField="surname" HeaderText="Surname" />
        <asp:BoundColumn DataField="name" HeaderText="Name" />
        <asp:BoundColumn DataField="abbreviation" HeaderText="Abbrev." />
        <asp:BoundColumn DataField="login" HeaderText="Login" />
        <asp:BoundColumn DataField="accessgroup" HeaderText="Access group" />
        <asp:BoundColumn DataField="email" HeaderText="Email" />
      </Columns>
    </asp:DataGrid>
  </asp:Panel>
  <asp:Panel id="pnlNoResults" runat="server">
    <asp:Label id="lblMsgNoResults" runat="server" CssClass="PAGE_ERROR_MSG">No users found</asp:Label>
  </asp:Panel>
</td></tr></table>
</form>
</body>
</html>
