<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmAllCases" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/Menu.ascx" %>
<%@ Register TagPrefix="pac" Namespace="PACNET.WebControls" Assembly="PACNET" %>
<html>
<head><title>CAMS - All Cases</title><link rel="stylesheet" href="../cams.css">
<script language="javascript">
function fnSelRow(i){ var f = document.forms[0]; f.hdEvent.value = 'selrow'; f.hdRowId.value = i; f.submit(); }
function fnOpen(){ var f = document.forms[0]; f.hdEvent.value = 'openclient'; f.submit(); }
function fnPrint(){ window.open('frmPrintAllCases.aspx'); }
</script></head>
<body>
<form id="frmAllCases" method="post" runat="server">
<table width="100%"><tr>
<td valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
  <span class="PAGE_TITLE">All Cases</span>
  <table>
    <tr><td>Case ID</td><td><asp:TextBox id="txtCaseID" runat="server" MaxLength="10" /></td>
        <td>Status</td><td><asp:DropDownList id="ddlStatus" runat="server" /></td></tr>
    <tr><td>Ref. Num</td><td><asp:TextBox id="txtRefNum" runat="server" MaxLength="20" /> <asp:CheckBox id="chkSimRefNum" runat="server" Text="Sim." /></td>
        <td>Grant Office</td><td><asp:DropDownList id="ddlGO" runat="server" /></td></tr>
    <tr><td>Grant Type</td><td><asp:DropDownList id="ddlGrantType" runat="server" /> <asp:CheckBox id="chkSimGrantType" runat="server" Text="Sim." /></td>
        <td>Stage</td><td><asp:DropDownList id="ddlStage" runat="server" /></td></tr>
    <tr><td>Surname</td><td><asp:TextBox id="txtSurname" runat="server" MaxLength="50" /></td>
        <td>HA</td><td><asp:DropDownList id="ddlHA" runat="server" /></td></tr>
    <tr><td>Address</td><td><asp:TextBox id="txtAddress" runat="server" MaxLength="200" /></td>
        <td>TA</td><td><asp:DropDownList id="ddlTA" runat="server" /></td></tr>
    <tr><td>Postcode</td><td><asp:TextBox id="txtPostcode" runat="server" MaxLength="10" /></td>
        <td>Contractor</td><td><asp:DropDownList id="ddlContractor" runat="server" /></td></tr>
  </table>
  <asp:Button id="btnSearch" runat="server" Text="Search" />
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
