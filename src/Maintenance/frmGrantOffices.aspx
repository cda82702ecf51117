<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmGrantOffices" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/Menu.ascx" %>
<%@ Register TagPrefix="pac" Namespace="PACNET.WebControls" Assembly="PACNET" %>
<html>
<head><title>CAMS - Grant Offices</title><link rel="stylesheet" href="../cams.css">
<script language="javascript">
function fnSubmit(ev) { var f = document.forms[0]; f.hdEvent.value = ev; f.submit(); }
function fnSelRow(i) { document.forms[0].hdRowId.value = i; fnSubmit('selrow'); }
function fnDelete() { var f = document.forms[0]; if (f.hdAction.value != 'U') return; f.hdAction.value = 'D'; fnSubmit('save'); }
</script>
</head>
<body>
<form id="frmGrantOffices" method="post" runat="server" onsubmit="this.hdEvent.value='';">
<input type="hidden" id="hdEvent" runat="server"><input type="hidden" id="hdAction" runat="server">
<input type="hidden" id="hdRowId" runat="server">
<table width="100%"><tr>
<td valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
  <span class="PAGE_TITLE">Grant Offices</span>
  <table>
    <tr><td>Grant office</td><td><asp:TextBox id="txtGrantOffice" runat="server" MaxLength="100" Width="300" /></td></tr>
    <tr><td>Abbreviation</td><td><asp:TextBox id="txtAbbrev" runat="server" MaxLength="10" />
        <asp:Label id="lblValAbbrev" runat="server" CssClass="PAGE_ERROR_MSG" Visible="False" /></td></tr>
    <tr><td>Address</td><td><asp:TextBox id="txtAddress" runat="server" MaxLength="200" Width="400" /></td></tr>
    <tr><td>Postcode</td><td><asp:TextBox id="txtPostcode" runat="server" MaxLength="10" /></td></tr>
    <tr><td valign="top">Housing Advisors</td><td><asp:Panel id="pnlHA" runat="server">
      <asp:DataList id="dlHA" runat="server" RepeatColumns="3">
        <ItemTemplate><asp:CheckBox id="chkHA" runat="server" /><input type="hidden" id="hdHAID" runat="server"></ItemTemplate>
      </asp:DataList>
      <asp:Label id="lblMsgHA" runat="server" Visible="False" /></asp:Panel></td></tr>
    <tr><td valign="top">Technical Advisors</td><td><asp:Panel id="pnlTA" runat="server">
      <asp:DataList id="dlTA" runat="server" RepeatColumns="3">
        <ItemTemplate><asp:CheckBox id="chkTA" runat="server" /><input type="hidden" id="hdTAID" runat="server"></ItemTemplate>
      </asp:DataList>
      <asp:Label id="lblMsgTA" runat="server" Visible="False" /></asp:Panel></td></tr>
  </table>
  <input type="button" value="Add" onclick="fnSubmit('add')">
  <input type="button" value="Save" onclick="fnSubmit('save')">
  <asp:Button id="btnDelete" runat="server" Text="Delete" UseSubmitBehavior="False" OnClientClick="fnDelete();return false;" />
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
        <asp:BoundColumn DataField="NAME" HeaderText="Grant office" />
        <asp:BoundColumn DataField="GRANTOFFICEID" HeaderText="Abbreviation" />
        <asp:BoundColumn DataField="POSTCODE" HeaderText="Postcode" />
      </Columns>
    </asp:DataGrid>
  </asp:Panel>
  <asp:Panel id="pnlNoResults" runat="server" Visible="False">
    <asp:Label id="lblMsgNoResults" runat="server">No grant offices found.</asp:Label>
  </asp:Panel>
</td></tr></table>
</form>
</body>
</html>
