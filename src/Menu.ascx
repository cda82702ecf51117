<%@ Control Language="VB" AutoEventWireup="false" Inherits="CAMS.Menu" %>
<table class="MENU" cellspacing="0" cellpadding="4" width="160">
  <tr><td><asp:Image id="imgHome" runat="server" /> <asp:PlaceHolder id="pholdHeader" runat="server" /></td></tr>
  <tr><td><asp:PlaceHolder id="pholMenu" runat="server" /></td></tr>
  <tr><td><asp:HyperLink id="hlnkHelp" runat="server" CssClass="MENU_ITEM" /><br>
    <a href="javascript:fnAbout();" class="MENU_ITEM">About</a><br>
    <asp:LinkButton id="lnbLogout" runat="server" CssClass="MENU_ITEM" CausesValidation="False">Logout</asp:LinkButton></td></tr>
  <tr><td class="MENU_VERSION">Version <asp:Label id="lblVersionValue" runat="server" /></td></tr>
</table>
