<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmCase" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/Menu.ascx" %>
<html>
<head><title>CAMS - Case</title><link rel="stylesheet" href="../cams.css">
<script language="javascript">
function $(id) { return document.getElementById(id); }
function fnPost(evt) { $('hdEvent').value = evt; $('frmCase').submit(); }
function fnSave() { fnPost('save'); }
function fnDelete() { if (confirm('Delete this case?')) { $('hdAction').value = 'D'; fnPost('save'); } }
function fnCancel() { fnPost('cancel'); }
function fnBringClient() { fnPost('bring_client'); }
function fnSelRow(i) { $('hdRowId').value = i; fnPost('selrow'); }
function fnNum(id) { var n = parseFloat($(id).value); return isNaN(n) ? 0 : n; }
// pop-ups (client search, professionals, contractors) put the chosen id in hdTemp and post their updcontrol event
function fnPopup(page, query) { window.open(page + '?event=popup' + (query || ''), 'popup', 'width=800,height=600,scrollbars=yes,resizable=yes'); }
function fnOpenContractors(btn) { $('hdbtnOpenContratorID').value = btn; fnPopup('../Maintenance/frmContractors.aspx'); }
// calendar and erase images sit next to the date box of the same name (imgX_Cal / imgX_Era -> txtX)
function fnDateBox(img) { return $(img.id.replace(/^img/, 'txt').replace(/_(Cal|Era)$/, '')); }
function fnCal(img) {
  var box = fnDateBox(img), d = new Date();
  var today = ('0' + d.getDate()).slice(-2) + '/' + ('0' + (d.getMonth() + 1)).slice(-2) + '/' + d.getFullYear();
  var v = prompt('Date (dd/mm/yyyy)', box.value != '' ? box.value : today);
  if (v == null) return;
  var m = /^(\d{2})\/(\d{2})\/(\d{4})$/.exec(v), d = m && new Date(m[3], m[2] - 1, m[1]);
  if (v == '' || (d && d.getMonth() == m[2] - 1 && d.getDate() == m[1])) box.value = v; else alert('The date must be dd/mm/yyyy');
}
function fnEra(img) { fnDateBox(img).value = ''; }
function fnChkVisit_Sim_Checked() {
  var on = $('chkVisit_Sim').checked;
  $('ddlVisit_GT_Sim').disabled = !on; $('txtVisit_RefNum_Sim').disabled = !on;
  if (!on) { $('ddlVisit_GT_Sim').selectedIndex = 0; $('txtVisit_RefNum_Sim').value = ''; $('txtWC_SGrantType').value = ''; }
}
function fnGrantTypeOnChange() {
  var gt = $('ddlVisit_GT').value;
  $('txtVisit_RefNum').value = gt != '' ? $('hdVisit_GOPrefix').value : '';
  $('txtWC_GrantType').value = gt;
}
function fnSGrantTypeOnChange() {
  var gt = $('ddlVisit_GT_Sim').value;
  $('txtVisit_RefNum_Sim').value = gt != '' ? $('hdVisit_GOPrefix').value : '';
  $('txtWC_SGrantType').value = gt;
}
function fnchkFA_B_Checked() {
  var on = $('chkFA_B').checked;
  $('dvFA_FO').disabled = !on; $('rbFA_Fold').disabled = !on; $('rbFA_Other').disabled = !on;
  if (!on) { $('rbFA_Fold').checked = false; $('rbFA_Other').checked = false; }
  fnMoneyAssignedTo();
}
function fnMoneyAssignedTo() {
  var other = $('rbFA_Other').checked;
  $('txtFA_Other').disabled = !other;
  if (!other) $('txtFA_Other').value = '';
}
function fnFAChkWC_Other_checked() {
  var on = $('chkWC_Other').checked;
  $('txtWC_Other').disabled = !on;
  if (!on) $('txtWC_Other').value = '';
}
function fnFA_PortionAmount_onBlur() { $('txtWC_PortionAmount').value = $('txtFA_PortionAmount').value; }
function fnFA_FoldInterest_onBlur() { $('txtWC_FoldInterest').value = $('txtFA_FoldInterest').value; }
function fnCalculateTOverallCost() { $('txtWC_TotalOverallCost').value = (fnNum('txtWC_OverallCost') + fnNum('txtWC_SOverallCost')).toFixed(2); }
function fnCalculateTGrantCost() { $('txtWC_TotalGrant').value = (fnNum('txtWC_Grant') + fnNum('txtWC_SGrant')).toFixed(2); }
function fnOnLoad() {
  $('hdEvent').value = '';
  // lists the server disabled (marked aspNetDisabled) and the history without the indent it is rendered with
  var s = document.getElementsByTagName('select');
  for (var i = 0; i < s.length; i++) if (/aspNetDisabled/.test(s[i].className)) s[i].disabled = true;
  $('txtComm_PrevComm').value = $('txtComm_PrevComm').value.replace(/^\s+/, '');
  $('txtComm_NewComm').value = $('txtComm_NewComm').value.replace(/^\t+/, '');
  // the date boxes change only through their calendar and erase images
  var t = document.getElementsByClassName('PAGE_DATE');
  for (var i = 0; i < t.length; i++) t[i].readOnly = true;
  $('txtWC_GrantType').value = $('ddlVisit_GT').value;
  $('txtWC_SGrantType').value = $('chkVisit_Sim').checked ? $('ddlVisit_GT_Sim').value : '';
  fnFA_PortionAmount_onBlur(); fnFA_FoldInterest_onBlur(); fnCalculateTOverallCost(); fnCalculateTGrantCost();
  if (!$('chkFA_B').disabled && $('chkFA_B').checked) fnchkFA_B_Checked();
  if (!$('chkWC_Other').disabled && $('chkWC_Other').checked) fnFAChkWC_Other_checked();
}
</script>
</head>
<body onload="fnOnLoad()">
<form id="frmCase" method="post" runat="server">
<input type="hidden" id="hdEvent" runat="server"><input type="hidden" id="hdAction" runat="server">
<input type="hidden" id="hdAccess" runat="server"><input type="hidden" id="hdAccessGroup" runat="server">
<input type="hidden" id="hdTemp" runat="server"><input type="hidden" id="hdRowId" runat="server">
<input type="hidden" id="hdCEItemID" runat="server"><input type="hidden" id="hdStatus" runat="server">
<input type="hidden" id="hdFA_Issued" runat="server"><input type="hidden" id="hdFA_RevSch" runat="server">
<input type="hidden" id="hdVisit_AmendedSch" runat="server"><input type="hidden" id="hdVisit_GOPrefix" runat="server">
<input type="hidden" id="hdWC_CompPaid" runat="server"><input type="hidden" id="hdSectionId" runat="server">
<input type="hidden" id="hdbtnOpenContratorID" runat="server">
<table width="100%"><tr>
<td valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
<span class="PAGE_TITLE">Case</span>
<table>
  <tr><td>Case Id</td><td><asp:TextBox id="txtCaseId" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" Columns="10" /></td>
      <td>Status</td><td><asp:DropDownList id="ddlStatus" runat="server" /> <asp:Label id="lblStatusIndicator" runat="server">&nbsp;&nbsp;&nbsp;&nbsp;</asp:Label></td></tr>
  <tr><td>Applicant NI</td><td><asp:TextBox id="txtApplNIN" runat="server" Columns="13" /> <input type="button" id="btnAppl" runat="server" value="..." onclick="fnPopup('../Search/frmSClient.aspx')"></td>
      <td>Reason</td><td><asp:DropDownList id="ddlReason" runat="server" /></td></tr>
  <tr><td>Name</td><td><asp:TextBox id="txtApplName" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" /></td>
      <td>Stage</td><td><asp:TextBox id="txtStage" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" Columns="6" /></td></tr>
  <tr><td>Surname</td><td><asp:TextBox id="txtApplSurname" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" /></td>
      <td>Targets met</td><td>Visit <asp:TextBox id="txtPMFirst" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" Columns="1" />
        Application <asp:TextBox id="txtPMAmended" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" Columns="1" />
        Completion <asp:TextBox id="txtPMComp" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" Columns="1" /></td></tr>
  <tr><td>Address</td><td><asp:TextBox id="txtApplAddress" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" Columns="40" /></td>
      <td>Postcode</td><td><asp:TextBox id="txtPostcode" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" Columns="8" /></td></tr>
</table>
<div id="dvReminders" runat="server">Reminders
  <asp:RadioButton id="rbReminderOn" runat="server" GroupName="grpReminder" Text="On" />
  <asp:RadioButton id="rbReminderOff" runat="server" GroupName="grpReminder" Text="Off" Checked="True" />
  <asp:DataList id="dlReminders" runat="server" Visible="False">
    <ItemTemplate><span class="PAGE_ERROR_MSG"><%# DataBinder.Eval(Container.DataItem, "description") %> due <%# DataBinder.Eval(Container.DataItem, "target") %></span></ItemTemplate>
  </asp:DataList>
</div>

<asp:Panel id="pnlVisitOnGoing" runat="server"><b>Visit on-going</b>
<table>
  <tr><td>HA</td><td><asp:DropDownList id="ddlVisit_HA" runat="server" AutoPostBack="True" /></td>
      <td>Grant office</td><td><asp:DropDownList id="ddlVisit_GO" runat="server" AutoPostBack="True" /></td></tr>
  <tr><td>Grant type</td><td><asp:DropDownList id="ddlVisit_GT" runat="server" /></td>
      <td>Reference</td><td><asp:TextBox id="txtVisit_RefNum" runat="server" /></td></tr>
  <tr><td><asp:CheckBox id="chkVisit_Sim" runat="server" Text="Simultaneous" /></td><td><asp:DropDownList id="ddlVisit_GT_Sim" runat="server" /></td>
      <td>Reference</td><td><asp:TextBox id="txtVisit_RefNum_Sim" runat="server" /></td></tr>
  <tr><td>Referral scheduled</td><td><asp:TextBox id="txtVisit_RefSch" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgVisit_RefSch_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgVisit_RefSch_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td>
      <td>Client contacted</td><td><asp:TextBox id="txtVisit_ClientContact" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgVisit_ClientContact_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgVisit_ClientContact_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td></tr>
  <tr><td>Visit target</td><td><asp:TextBox id="txtVisit_VisitTarget" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" Columns="10" /></td>
      <td>Client visited</td><td><asp:TextBox id="txtVisit_ClientVisited" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgVisit_ClientVisited_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgVisit_ClientVisited_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td></tr>
  <tr><td>Amended schedule</td><td><asp:TextBox id="txtVisit_AmendedSch" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgVisit_AmendedSch_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgVisit_AmendedSch_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td><td></td><td></td></tr>
</table>
</asp:Panel>

<asp:Panel id="pnlArchitect" runat="server"><b>Architect</b>
<table>
  <tr><td>Architect</td><td><asp:DropDownList id="ddlArch_Arch" runat="server" /> <input type="button" id="btnArch_Arch" runat="server" value="..." onclick="fnPopup('../Maintenance/frmProfessionals.aspx', '&profession=ARCH')"></td>
      <td colspan="2"><asp:CheckBox id="chkArch_BCPR" runat="server" Text="Building control / planning required" /></td></tr>
  <tr><td>Sketch plans requested</td><td><asp:TextBox id="txtArch_SPReq" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgArch_SPReq_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgArch_SPReq_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td>
      <td>received</td><td><asp:TextBox id="txtArch_SPRec" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgArch_SPRec_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgArch_SPRec_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td></tr>
  <tr><td>Working drawings requested</td><td><asp:TextBox id="txtArch_WDReq" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgArch_WDReq_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgArch_WDReq_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td>
      <td>received</td><td><asp:TextBox id="txtArch_WDRec" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgArch_WDRec_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgArch_WDRec_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td></tr>
</table>
</asp:Panel>

<asp:Panel id="pnlContractorEstimates" runat="server"><b>Contractor estimates</b>
<table>
  <tr><td>Contractor</td><td><asp:DropDownList id="ddlEst_Contractor" runat="server" /> <input type="button" id="btnEst_Contractor" runat="server" value="..." onclick="fnOpenContractors('btnEst_Contractor')"></td>
      <td>Requested</td><td><asp:TextBox id="txtEst_Req" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgEst_Req_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgEst_Req_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td>
      <td>Received</td><td><asp:TextBox id="txtEst_Rec" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgEst_Rec_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgEst_Rec_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td></tr>
</table>
<input type="button" id="btnEst_Add" runat="server" value="Add" onclick="fnPost('onest_add')">
<input type="button" id="btnEst_Upd" runat="server" value="Update" onclick="fnPost('onest_upd')">
<input type="button" id="btnEst_Rem" runat="server" value="Remove" onclick="fnPost('onest_rem')">
<input type="button" id="btnEst_Asn" runat="server" value="Assign for SL21" onclick="fnPost('onest_asn')">
<asp:DataGrid id="dgCoEstimates" runat="server" AutoGenerateColumns="False" ItemStyle-CssClass="PAGE_GRID_ITEM" AlternatingItemStyle-CssClass="PAGE_GRID_ALTERNATING">
  <Columns>
    <asp:BoundColumn DataField="CONTRACTORID" />
    <asp:BoundColumn DataField="CONTRACTORID" HeaderText="Id" />
    <asp:BoundColumn DataField="COMPANYNAME" HeaderText="Contractor" />
    <asp:BoundColumn DataField="DATEREQ" HeaderText="Requested" />
    <asp:BoundColumn DataField="DATEREC" HeaderText="Received" />
    <asp:BoundColumn DataField="NEWESTIMATE" HeaderText="New" />
  </Columns>
</asp:DataGrid>
</asp:Panel>

<asp:Panel id="pnlClientDocumentation" runat="server"><b>Client documentation</b>
<table>
  <tr><td><asp:CheckBox id="chkDR_LndCons" runat="server" Text="Landlord consent" /></td>
      <td>requested <asp:TextBox id="txtDR_LndConsReq" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgDR_LndConsReq_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgDR_LndConsReq_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td>
      <td>received <asp:TextBox id="txtDR_LndConsRec" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgDR_LndConsRec_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgDR_LndConsRec_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td></tr>
  <tr><td><asp:CheckBox id="chkDR_MortCons" runat="server" Text="Mortgage consent" /></td>
      <td>requested <asp:TextBox id="txtDR_MortConsReq" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgDR_MortConsReq_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgDR_MortConsReq_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td>
      <td>received <asp:TextBox id="txtDR_MortConsRec" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgDR_MortConsRec_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgDR_MortConsRec_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td></tr>
  <tr><td><asp:CheckBox id="chkDR_ProofTitle" runat="server" Text="Proof of title" /></td>
      <td>requested <asp:TextBox id="txtDR_ProofReq" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgDR_ProofReq_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgDR_ProofReq_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td>
      <td>received <asp:TextBox id="txtDR_ProofRec" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgDR_ProofRec_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgDR_ProofRec_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td></tr>
</table>
</asp:Panel>

<asp:Panel id="pnlFormalApplication" runat="server"><b>Formal application</b>
<table>
  <tr><td>Application date</td><td><asp:TextBox id="txtFA_AppDate" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgFA_AppDate_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgFA_AppDate_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td>
      <td>Application target</td><td><asp:TextBox id="txtFA_TargetApp" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" Columns="10" /></td></tr>
  <tr><td>Approval date</td><td><asp:TextBox id="txtFA_ApprovalDate" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgFA_ApprovalDate_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgFA_ApprovalDate_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td>
      <td>Revised schedule</td><td><asp:TextBox id="txtFA_RevSch" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgFA_RevSch_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgFA_RevSch_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td></tr>
  <tr><td>SL20 requested</td><td><asp:TextBox id="txtFA_SL20Req" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgFA_SL20Req_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgFA_SL20Req_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td>
      <td>SL20 received</td><td><asp:TextBox id="txtFA_SL20Rec" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgFA_SL20Rec_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgFA_SL20Rec_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td></tr>
  <tr><td>SL20</td><td><asp:CheckBox id="chkFA_A" runat="server" Text="A" /> <asp:CheckBox id="chkFA_B" runat="server" Text="B" /> <asp:CheckBox id="chkFA_C" runat="server" Text="C" /></td>
      <td>Money assigned to</td><td><div id="dvFA_FO" runat="server"><asp:RadioButton id="rbFA_Fold" runat="server" GroupName="grpMoney" Text="Fold" />
        <asp:RadioButton id="rbFA_Other" runat="server" GroupName="grpMoney" Text="Other" /> <asp:TextBox id="txtFA_Other" runat="server" /></div></td></tr>
  <tr><td>Client portion</td><td><asp:Label id="lblSbCP" runat="server" /><asp:TextBox id="txtFA_PortionAmount" runat="server" Columns="10" /></td>
      <td>Fold interest</td><td><asp:Label id="lblSbFI" runat="server" /><asp:TextBox id="txtFA_FoldInterest" runat="server" Columns="10" /></td></tr>
  <tr><td>SL21 issued</td><td><asp:TextBox id="txtFA_Issued" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgFA_Issued_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgFA_Issued_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td>
      <td>SL21 issue target</td><td><asp:TextBox id="txtFA_TargetIssue" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" Columns="10" /></td></tr>
</table>
</asp:Panel>

<asp:Panel id="pnlSL21" runat="server"><b>SL21</b>
<table>
  <tr><td>TA</td><td><asp:DropDownList id="ddlSL21_TA" runat="server" /></td>
      <td>Contractor</td><td><asp:DropDownList id="ddlSL21_Contractor" runat="server" /> <input type="button" id="btnSL21_Contractor" runat="server" value="..." onclick="fnOpenContractors('btnSL21_Contractor')"></td></tr>
  <tr><td>Assignment confirmed</td><td><asp:TextBox id="txtSL21_ConfAssig" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgSL21_ConfAssig_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgSL21_ConfAssig_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td>
      <td>On site</td><td><asp:TextBox id="txtSL21_OnSite" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgSL21_OnSite_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgSL21_OnSite_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td></tr>
</table>
</asp:Panel>

<asp:Panel id="pnlWorkCompleted" runat="server"><b>Work completed</b>
<table>
  <tr><td colspan="4"><asp:CheckBox id="chkWC_BuildingControl" runat="server" Text="Building control" /> <asp:CheckBox id="chkWC_CommCard" runat="server" Text="Commencement card" />
    <asp:CheckBox id="chkWC_CompCard" runat="server" Text="Completion card" /> <asp:CheckBox id="chkWC_FinalInvoice" runat="server" Text="Final invoice" />
    <asp:CheckBox id="chkWC_HR7" runat="server" Text="HR7" /> <asp:CheckBox id="chkWC_Niceic" runat="server" Text="NICEIC" />
    <asp:CheckBox id="chkWC_SnagList" runat="server" Text="Snag list" /> <asp:CheckBox id="chkWC_Other" runat="server" Text="Other" /> <asp:TextBox id="txtWC_Other" runat="server" /></td></tr>
  <tr><td>Completed on site</td><td><asp:TextBox id="txtWC_CompOnSite" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgWC_CompOnSite_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgWC_CompOnSite_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td>
      <td>Completion target</td><td><asp:TextBox id="txtWC_Target" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" Columns="10" /></td></tr>
  <tr><td>Completion paid</td><td><asp:TextBox id="txtWC_CompPaid" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgWC_CompPaid_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgWC_CompPaid_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td>
      <td>Date received</td><td><asp:TextBox id="txtWC_DateRec" runat="server" Columns="10" CssClass="PAGE_DATE" /><img id="imgWC_DateRec_Cal" runat="server" src="../images/view.gif" width="16" height="16" title="Calendar" border="1" onclick="fnCal(this)"><img id="imgWC_DateRec_Era" runat="server" src="../images/view.gif" width="16" height="16" title="Erase" border="1" onclick="fnEra(this)"></td></tr>
</table>
<table>
  <tr><td>Grant type</td><td>Overall cost</td><td>Grant</td></tr>
  <tr><td><asp:TextBox id="txtWC_GrantType" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" Columns="6" /></td>
      <td><asp:Label id="lblSbOC" runat="server" /><asp:TextBox id="txtWC_OverallCost" runat="server" Columns="10" /></td>
      <td><asp:Label id="lblSbG" runat="server" /><asp:TextBox id="txtWC_Grant" runat="server" Columns="10" /></td></tr>
  <tr><td><asp:TextBox id="txtWC_SGrantType" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" Columns="6" /></td>
      <td><asp:Label id="lblSbSOC" runat="server" /><asp:TextBox id="txtWC_SOverallCost" runat="server" Columns="10" /></td>
      <td><asp:Label id="lblSbSG" runat="server" /><asp:TextBox id="txtWC_SGrant" runat="server" Columns="10" /></td></tr>
  <tr><td>Total</td>
      <td><asp:Label id="lblSbTOC" runat="server" /><asp:TextBox id="txtWC_TotalOverallCost" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" Columns="10" /></td>
      <td><asp:Label id="lblSbTG" runat="server" /><asp:TextBox id="txtWC_TotalGrant" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" Columns="10" /></td></tr>
  <tr><td>Client portion</td><td><asp:Label id="lblSbCPA" runat="server" /><asp:TextBox id="txtWC_PortionAmount" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" Columns="10" /></td>
      <td>Fold interest <asp:Label id="lblSbFIn" runat="server" /><asp:TextBox id="txtWC_FoldInterest" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" Columns="10" /></td></tr>
</table>
</asp:Panel>

<asp:Panel id="pnlComments" runat="server"><b>Comments</b><br>
<asp:TextBox id="txtComm_NewComm" runat="server" TextMode="MultiLine" Rows="3" Columns="80" /><br>
<asp:TextBox id="txtComm_PrevComm" runat="server" TextMode="MultiLine" Rows="8" Columns="80" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" />
</asp:Panel>
<input type="button" id="btnSave" runat="server" value="Save" onclick="fnSave()">
<input type="button" id="btnDelete" runat="server" value="Delete" onclick="fnDelete()">
<input type="button" id="btnCancel" runat="server" value="Cancel" onclick="fnCancel()">
</td></tr></table>
</form>
</body>
</html>
