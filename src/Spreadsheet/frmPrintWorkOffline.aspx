<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmPrintWorkOffline" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"><title>CAMS - Work Offline</title></head>
<body>
<asp:DataGrid id="dgResults" runat="server" AutoGenerateColumns="False" BorderWidth="1">
  <Columns>
    <asp:BoundColumn DataField="CaseID" HeaderText="Case ID" />
    <asp:BoundColumn DataField="surname" HeaderText="Surname" />
    <asp:BoundColumn DataField="name" HeaderText="Name" />
    <asp:BoundColumn DataField="titledesc" HeaderText="Title" />
    <asp:BoundColumn DataField="address" HeaderText="Address" />
    <asp:BoundColumn DataField="dob" HeaderText="DOB" />
    <asp:BoundColumn DataField="tel" HeaderText="Telephone" />
    <asp:BoundColumn DataField="applidn" HeaderText="Applicant NI" />
    <asp:BoundColumn DataField="ha" HeaderText="HA" />
    <asp:BoundColumn DataField="schedule" HeaderText="Schedule" />
    <asp:BoundColumn DataField="client" HeaderText="Client Contact" />
    <asp:BoundColumn DataField="visit" HeaderText="Visit" />
    <asp:BoundColumn DataField="amended" HeaderText="Amended Schedule" />
    <asp:BoundColumn DataField="go" HeaderText="GO" />
    <asp:BoundColumn DataField="gtype" HeaderText="Grant Type" />
    <asp:BoundColumn DataField="refnum" HeaderText="Ref Number" />
    <asp:BoundColumn DataField="sgtype" HeaderText="Sim Grant Type" />
    <asp:BoundColumn DataField="srefnum" HeaderText="Sim Ref Number" />
    <asp:BoundColumn DataField="application" HeaderText="Application" />
    <asp:BoundColumn DataField="approved" HeaderText="Approved" />
    <asp:BoundColumn DataField="revised" HeaderText="Revised Schedule" />
    <asp:BoundColumn DataField="contractorname" HeaderText="Contractor" />
    <asp:BoundColumn DataField="onsite" HeaderText="On Site" />
    <asp:BoundColumn DataField="coms" HeaderText="Completed on Site" />
    <asp:BoundColumn DataField="comp" HeaderText="Completion Paid" />
    <asp:BoundColumn DataField="ovcost" HeaderText="Overall Cost" />
    <asp:BoundColumn DataField="cgrant" HeaderText="Grant" />
    <asp:BoundColumn DataField="sovcost" HeaderText="Sim Overall Cost" />
    <asp:BoundColumn DataField="scgrant" HeaderText="Sim Grant" />
    <asp:BoundColumn DataField="status" HeaderText="Status" />
    <asp:BoundColumn DataField="cancdate" HeaderText="Cancel Date" />
    <asp:BoundColumn DataField="reasoncode" HeaderText="Reason" />
    <asp:BoundColumn DataField="comment" HeaderText="Comments" />
  </Columns>
</asp:DataGrid>
</body>
</html>
