<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmReminders" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/Menu.ascx" %>
<html>
<head><title>CAMS - Thresholds Reminders</title><link rel="stylesheet" href="../cams.css">
<script language="javascript">
function fnPost(ev) { var f = document.forms[0]; f.hdEvent.value = ev; f.submit(); }
function fnSelRow_GTT(i) { document.forms[0].hdRowId_GTT.value = i; fnPost('selrow_GTT'); }
function fnSelRow_RS(i) { document.forms[0].hdRowId_RS.value = i; fnPost('selrow_RS'); }
</script>
</head>
<body>
<form id="frmReminders" method="post" runat="server">
<input type="hidden" id="hdEvent" runat="server" />
<input type="hidden" id="hdRowId_GTT" runat="server" /><input type="hidden" id="hdItemID_GTT" runat="server" />
<input type="hidden" id="hdRowId_RS" runat="server" /><input type="hidden" id="hdItemID_RS" runat="server" />
<table width="100%"><tr>
<td valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
  <span class="PAGE_TITLE">Grant Type Thresholds</span>
  <asp:DataGrid id="dgGTT" runat="server" AutoGenerateColumns="False" CellPadding="3">
    <ItemStyle CssClass="PAGE_GRID_ITEM" /><AlternatingItemStyle CssClass="PAGE_GRID_ALTERNATING" />
    <Columns>
      <asp:BoundColumn />
      <asp:BoundColumn DataField="granttypeid" HeaderText="Grant Type" />
      <asp:TemplateColumn HeaderText="Threshold (months)"><ItemTemplate><asp:Label id="lblTHm" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="description" HeaderText="Description" />
    </Columns>
  </asp:DataGrid>
  <asp:Label id="lblMsgGTT" runat="server" CssClass="PAGE_ERROR_MSG" Visible="False">No grant types found.</asp:Label><br>
  <asp:Label id="lblThresholdGTT" runat="server">Threshold (months)</asp:Label>
  <asp:TextBox id="txtThresholdM" runat="server" CssClass="PAGE_CONTROL_TEXT" MaxLength="3" Columns="4" />
  <input type="button" id="btnRefreshGTT" runat="server" value="Refresh" onclick="fnPost('update_GTT')" /><br><br>
  <span class="PAGE_TITLE">Reminder Settings</span>
  <asp:DataGrid id="dgRS" runat="server" AutoGenerateColumns="False" CellPadding="3">
    <ItemStyle CssClass="PAGE_GRID_ITEM" /><AlternatingItemStyle CssClass="PAGE_GRID_ALTERNATING" />
    <Columns>
      <asp:BoundColumn />
      <asp:BoundColumn DataField="reminderid" HeaderText="Id" />
      <asp:BoundColumn DataField="description" HeaderText="Reminder" />
      <asp:TemplateColumn HeaderText="Threshold (weeks)"><ItemTemplate><asp:Label id="lblTHw" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="TTTRBRT (weeks)"><ItemTemplate><asp:Label id="lblTTTRBRTw" runat="server" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:Label id="lblMsgRS" runat="server" CssClass="PAGE_ERROR_MSG" Visible="False">No reminder settings found.</asp:Label>
  <asp:Label id="lblFooterRS" runat="server">The application and completion thresholds are the grant type thresholds.</asp:Label><br>
  <asp:Label id="lblThresholdRS" runat="server">Threshold (weeks)</asp:Label>
  <asp:TextBox id="txtThresholdW" runat="server" CssClass="PAGE_CONTROL_TEXT" MaxLength="3" Columns="4" />
  <asp:Label id="lblTTTRBRT" runat="server">TTTRBRT (weeks)</asp:Label>
  <asp:TextBox id="txtTTTRBRT" runat="server" CssClass="PAGE_CONTROL_TEXT" MaxLength="3" Columns="4" />
  <input type="button" id="btnRefreshRS" runat="server" value="Refresh" onclick="fnPost('update_RS')" /><br><br>
  <asp:Button id="btnSave" runat="server" Text="Save" />
  <asp:Button id="btnCancel" runat="server" Text="Cancel" />
</td></tr></table>
</form>
</body>
</html>
