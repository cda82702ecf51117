<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmClients" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/Menu.ascx" %>
<html>
<head><title>CAMS - Client</title><link rel="stylesheet" href="../cams.css">
<script language="javascript">
function fnPost(ev) { document.getElementById('hdEvent').value = ev; document.forms[0].submit(); }
function fnDelete() { if (confirm('Delete this client?')) { document.getElementById('hdAction').value = 'D'; fnPost('save'); } }
function fnOT() { window.open('../Maintenance/frmProfessionals.aspx?event=popup&profession=OT', 'OT', 'width=800,height=600,scrollbars=yes,resizable=yes'); }
// Leaving a new client's page unsaved releases its generated id ("close"); the page's own posts set an event first.
function fnClose() {
  var f = document.forms[0], t = document.getElementById('__EVENTTARGET');
  if (document.getElementById('hdAction').value == 'I' && document.getElementById('hdEvent').value == '' && (!t || t.value == '') && navigator.sendBeacon) {
    document.getElementById('hdEvent').value = 'close';
    navigator.sendBeacon(f.action, new FormData(f));
  }
}
</script>
</head>
<body onunload="fnClose()">
<form id="frmClients" method="post" runat="server">
<table width="100%"><tr>
<td valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
<span class="PAGE_TITLE">Client</span>
<table cellpadding="2">
  <tr><td>Title</td><td><asp:DropDownList id="ddlTitle" runat="server" /></td>
      <td>Gender</td><td><asp:DropDownList id="ddlGender" runat="server" /></td></tr>
  <tr><td>Surname</td><td><asp:TextBox id="txtSurname" runat="server" MaxLength="50" /></td>
      <td>Name</td><td><asp:TextBox id="txtName" runat="server" MaxLength="50" /></td></tr>
  <tr><td>Ethnicity</td><td><asp:DropDownList id="ddlEthnicity" runat="server" /></td>
      <td>Religion</td><td><asp:DropDownList id="ddlReligion" runat="server" /></td></tr>
  <tr><td>Marital status</td><td><asp:DropDownList id="ddlMaritalStatus" runat="server" /></td>
      <td>Applicant NI number</td><td><asp:TextBox id="txtAppNINumber" runat="server" MaxLength="13" /></td></tr>
  <tr><td>Address</td><td><asp:TextBox id="txtAddress" runat="server" MaxLength="200" /></td>
      <td>Postcode</td><td><asp:TextBox id="txtPostcode" runat="server" MaxLength="10" /></td></tr>
  <tr><td>Partner NI number</td><td><asp:TextBox id="txtPartnerNINumber" runat="server" MaxLength="13" /></td>
      <td>Mobile</td><td><asp:TextBox id="txtMobile" runat="server" MaxLength="20" /></td></tr>
  <tr><td>Telephone</td><td><asp:TextBox id="txtTelephone" runat="server" MaxLength="20" /></td>
      <td>Email</td><td><asp:TextBox id="txtAppEmail" runat="server" MaxLength="100" /></td></tr>
  <tr><td>Applicant date of birth</td><td><asp:TextBox id="txtAppBirthDate" runat="server" MaxLength="10" /> (dd/mm/yyyy)</td>
      <td>Partner date of birth</td><td><asp:TextBox id="txtPartBirthDate" runat="server" MaxLength="10" /> (dd/mm/yyyy)</td></tr>
  <tr><td colspan="4"><asp:CheckBox id="chkPension" runat="server" Text="Pension" />
      <asp:CheckBox id="chkPensionCredit" runat="server" Text="Pension credit" />
      <asp:CheckBox id="chkOccupPension" runat="server" Text="Occupational pension" />
      <asp:CheckBox id="chkIncomeSupport" runat="server" Text="Income support" />
      <asp:CheckBox id="chkOtherIncome" runat="server" Text="Other income" /></td></tr>
  <tr><td>Savings</td><td colspan="3"><asp:RadioButton id="rbMoreThan" runat="server" GroupName="Savings" Text="More than" />
      <asp:RadioButton id="rbLessThan" runat="server" GroupName="Savings" Text="Less than" />
      <asp:Label id="lblSymbol" runat="server" /><asp:TextBox id="txtMoreLessThan" runat="server" MaxLength="12" /></td></tr>
  <tr><td>OT</td><td colspan="3"><asp:DropDownList id="ddlOTName" runat="server" AutoPostBack="True" />
      <input type="button" value="OT..." onclick="fnOT()"></td></tr>
  <tr><td>OT address</td><td><asp:TextBox id="txtDClientsAddress" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" /></td>
      <td>OT postcode</td><td><asp:TextBox id="txtDClientsPostcode" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" /></td></tr>
  <tr><td>OT telephone</td><td><asp:TextBox id="txtDClientsTelephone" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" /></td>
      <td>OT email</td><td><asp:TextBox id="txtDClientsEmail" runat="server" ReadOnly="True" CssClass="PAGE_CONTROL_READONLY" /></td></tr>
  <tr><td>Age of property</td><td><asp:TextBox id="txtAgeProperty" runat="server" MaxLength="4" /></td>
      <td>Property type</td><td><asp:DropDownList id="ddlGenProType" runat="server" /></td></tr>
  <tr><td>Tenure</td><td><asp:DropDownList id="ddlTenure" runat="server" /></td>
      <td colspan="2"><asp:CheckBox id="chkMortgage" runat="server" Text="Mortgage" />
      <asp:CheckBox id="chkLoftInsulation" runat="server" Text="Loft insulation" />
      <asp:CheckBox id="chkClientWithOccup" runat="server" Text="Other occupants" /></td></tr>
</table>
<asp:Panel id="pnlDeedsClient" runat="server">
<table cellpadding="2">
  <tr><td>Name on deeds</td><td><asp:TextBox id="txtNameOnDeeds" runat="server" MaxLength="100" /></td>
      <td>Where held</td><td><asp:TextBox id="txtWhereHeld" runat="server" MaxLength="100" /></td></tr>
  <tr><td colspan="4"><asp:CheckBox id="chkProveTitle" runat="server" Text="Proof of title" />
      <asp:CheckBox id="chkMortgageConsent" runat="server" Text="Mortgage consent" />
      <asp:CheckBox id="chkLandlordConsent" runat="server" Text="Landlord consent" />
      <asp:CheckBox id="chkTenancyAgree" runat="server" Text="Tenancy agreement" /></td></tr>
  <tr><td>Deeds organised by</td><td colspan="3"><asp:RadioButton id="rbFold" runat="server" GroupName="Deeds" Text="Fold" />
      <asp:RadioButton id="rbClient" runat="server" GroupName="Deeds" Text="Client" /></td></tr>
</table>
</asp:Panel>
<table cellpadding="2">
  <tr><td>Contacts</td><td><asp:TextBox id="txtContact1" runat="server" MaxLength="100" /> <asp:TextBox id="txtContact2" runat="server" MaxLength="100" />
      <asp:TextBox id="txtContact3" runat="server" MaxLength="100" /></td></tr>
  <tr><td>Comments</td><td><asp:TextBox id="txtComments" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
</table>
<input type="button" value="Save" onclick="fnPost('save')">
<input type="button" id="btnDelete" runat="server" value="Delete" onclick="fnDelete()">
<input type="button" value="Cancel" onclick="fnPost('cancel')">
<input type="hidden" id="hdEvent" runat="server">
<input type="hidden" id="hdAction" runat="server">
<input type="hidden" id="hdClientId" runat="server">
<input type="hidden" id="hdTemp" runat="server">
</td></tr></table>
</form>
</body>
</html>
