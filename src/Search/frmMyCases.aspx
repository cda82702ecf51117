<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmMyCases" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/Menu.ascx" %>
<%@ Register TagPrefix="pac" Namespace="PACNET.WebControls" Assembly="PACNET" %>
<html>
<head><title>CAMS - My Cases</title><link rel="stylesheet" href="../cams.css">
<script language="javascript">
function fnSelRow(i){ var f = document.forms[0]; f.hdEvent.value = 'selrow'; f.hdRowId.value = i; f.submit(); }
function fnOpen(){ var f = document.forms[0]; f.hdEvent.value = 'openclient'; f.submit(); }
function fnPrint(){ window.open('frmPrintAllCases.aspx?filters=no'); }
</script></head>
<body>
<form id="frmMyCases" method="post" runat="server">
<table width="100%"><tr>
<td valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
  <span class="PAGE_TITLE">My Cases</span>
  <br><asp:Label id="lblUser" runat="server" /> - <asp:Label id="lblStatus" runat="server" /><br><br>
  <input type="button" id="btnOpen" runat="server" value="Open" onclick="fnOpen();">
  <input type="button" id="btnPrint" runat="server" value="Print" onclick="fnPrint();">
  <asp:Button id="btnCancel" runat="server" Text="Cancel" /><br><br>
  <asp:Panel id="pnlNoResults" runat="server" Visible="False">
    <asp:Label id="lblMsgNoResults" runat="server" CssClass="PAGE_ERROR_MSG">No cases found.</asp:Label>
  </asp:Panel>
  <asp:Panel id="pnlResults" runat="server">
    Records: <asp:Label id="lblTotalRecords" runat="server" /> Pages: <asp:Label id="lblTotalPages" runat="server" />
    Per page <asp:TextBox id="txtRecordsPerPage" runat="server" Width="40" MaxLength="4" />
    <asp:ImageButton id="imgBtnRefresh" runat="server" ImageUrl="../images/view.gif" AlternateText="Refresh" />
    <asp:DataGrid id="dgResults" runat="server" AutoGenerateColumns="False" Width="100%">
      <ItemStyle CssClass="PAGE_GRID_ITEM" /><AlternatingItemStyle CssClass="PAGE_GRID_ALTERNATING" />
      <Columns>
        <asp:TemplateColumn />
        <asp:BoundColumn DataField="caseid" HeaderText="Case ID" />
        <asp:BoundColumn DataField="surname" HeaderText="Surname" />
        <asp:BoundColumn DataField="name" HeaderText="Name" />
        <asp:BoundColumn DataField="address" HeaderText="Address" />
        <asp:BoundColumn DataField="postcode" HeaderText="Postcode" />
        <asp:BoundColumn DataField="status" HeaderText="Status" />
        <asp:BoundColumn DataField="stage" HeaderText="Stage" />
        <asp:BoundColumn DataField="granttypeid" HeaderText="Grant Type" />
        <asp:BoundColumn DataField="haname" HeaderText="HA" />
        <asp:BoundColumn DataField="taname" HeaderText="TA" />
      </Columns>
    </asp:DataGrid>
    <pac:PagingBar id="PagingBar1" runat="server" />
  </asp:Panel>
  <input type="hidden" id="hdEvent" runat="server">
  <input type="hidden" id="hdRowId" runat="server">
  <input type="hidden" id="hdItemID" runat="server">
</td></tr></table>
</form>
</body>
</html>
