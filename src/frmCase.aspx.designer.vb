Imports BRAVIVIA.BL.CAMS
Imports System.Web.UI.WebControls
Partial Public Class frmCase
    Inherits CAMSBasePage

#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' Each Protected WithEvents field is tied to the control whose ID matches its name in the page
    ''' markup. A field renamed here without renaming that ID stays Nothing. The declared type must
    ''' also match the control type in the markup.
    ''' </summary>
    Protected WithEvents txtFA_TargetIssue As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' HtmlInputButton raises ServerClick when clicked. Because the field is declared WithEvents, a
    ''' handler attaches to it through a Handles clause on this field.
    ''' </summary>
    Protected WithEvents btnEst_Asn As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents chkDR_ProofTitle As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtDR_ProofReq As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' HtmlImage has no server click event, so these _Cal and _Era images cause no postback of
    ''' their own. Clicking one can only be handled by script in the browser.
    ''' </summary>
    Protected WithEvents imgArch_WDReq_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtDR_ProofRec As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgDR_ProofReq_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgDR_ProofReq_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgArch_WDReq_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgDR_ProofRec_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgDR_ProofRec_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents chkDR_LndCons As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtDR_LndConsReq As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDR_LndConsRec As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkDR_MortCons As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtDR_MortConsReq As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDR_MortConsRec As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgDR_LndConsReq_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgArch_WDRec_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgDR_LndConsReq_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgDR_LndConsRec_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgArch_SPRec_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgDR_LndConsRec_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgDR_MortConsReq_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgDR_MortConsReq_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgDR_MortConsRec_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgDR_MortConsRec_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtFA_TargetApp As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFA_AppDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFA_ApprovalDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFA_RevSch As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFA_SL20Req As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgArch_WDRec_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtFA_SL20Rec As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgArch_SPRec_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgFA_SL20Req_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lblStatusIndicator As System.Web.UI.WebControls.Label
    Protected WithEvents txtApplNIN As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtApplAddress As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgFA_AppDate_Cal As System.Web.UI.HtmlControls.HtmlImage
    ''' <summary>
    ''' rbReminderOff and rbReminderOn are separate controls. Checking one clears the other only
    ''' when they share a GroupName in the markup, so Checked on one does not settle the state of
    ''' the other.
    ''' </summary>
    Protected WithEvents rbReminderOff As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbReminderOn As System.Web.UI.WebControls.RadioButton
    Protected WithEvents chkFA_B As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtPMComp As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPMAmended As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPMFirst As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlEst_Contractor As System.Web.UI.WebControls.DropDownList
    Protected WithEvents imgArch_SPReq_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtStage As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlReason As System.Web.UI.WebControls.DropDownList
    Protected WithEvents imgFA_SL20Req_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents ddlStatus As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtCaseId As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnEst_Rem As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents imgFA_AppDate_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents chkFA_C As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtApplSurname As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgFA_SL20Rec_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgFA_SL20Rec_Era As System.Web.UI.HtmlControls.HtmlImage
    ''' <summary>
    ''' rbFA_Fold and rbFA_Other are likewise only exclusive through a shared GroupName in the
    ''' markup.
    ''' </summary>
    Protected WithEvents rbFA_Fold As System.Web.UI.WebControls.RadioButton
    Protected WithEvents imgArch_SPReq_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtEst_Req As System.Web.UI.WebControls.TextBox
    Protected WithEvents rbFA_Other As System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtFA_Other As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFA_PortionAmount As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFA_FoldInterest As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFA_Issued As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgFA_Issued_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgFA_Issued_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgFA_ApprovalDate_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents ddlSL21_Contractor As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlSL21_TA As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnSL21_Contractor As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents chkArch_BCPR As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtEst_Rec As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSL21_ConfAssig As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSL21_OnSite As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgSL21_ConfAssig_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgSL21_ConfAssig_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgSL21_OnSite_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgSL21_OnSite_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtWC_Target As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnDelete As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents imgFA_ApprovalDate_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents chkWC_FinalInvoice As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtArch_WDRec As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkWC_BuildingControl As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkWC_Niceic As System.Web.UI.WebControls.CheckBox
    Protected WithEvents imgEst_Req_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents chkWC_CommCard As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkWC_HR7 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkWC_CompCard As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkWC_Other As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtWC_Other As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtWC_CompOnSite As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtWC_CompPaid As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkWC_SnagList As System.Web.UI.WebControls.CheckBox
    Protected WithEvents imgWC_CompOnSite_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtArch_WDReq As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgFA_RevSch_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgWC_CompOnSite_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgWC_CompPaid_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgEst_Req_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgWC_CompPaid_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtWC_GrantType As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtWC_OverallCost As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtWC_Grant As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtWC_SGrantType As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtWC_SOverallCost As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtWC_SGrant As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtWC_TotalOverallCost As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtArch_SPRec As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtWC_TotalGrant As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtWC_PortionAmount As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgFA_RevSch_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtWC_DateRec As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgEst_Rec_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtWC_FoldInterest As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgWC_DateRec_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtPostcode As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgWC_DateRec_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtArch_SPReq As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtComm_NewComm As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnArch_Arch As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtComm_PrevComm As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' DataGrid items are rebuilt from view state on postback. Binding the grid again before
    ''' reading the posted item values replaces those items and loses what was entered.
    ''' </summary>
    Protected WithEvents dgCoEstimates As System.Web.UI.WebControls.DataGrid
    Protected WithEvents ddlArch_Arch As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' A hidden input returns whatever string the browser posts, which can be empty or changed on
    ''' the client. The same holds for every hd field. Check the value before using it as an ID,
    ''' status or action.
    ''' </summary>
    Protected WithEvents hdCEItemID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents imgVisit_AmendedSch_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents hdStatus As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' An HtmlGenericControl with Visible set to False is not rendered at all, so script in the
    ''' browser cannot find or show it. Hiding it with a style keeps it in the page.
    ''' </summary>
    Protected WithEvents dvFA_FO As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents hdFA_RevSch As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents imgVisit_AmendedSch_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents hdAccess As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents imgEst_Rec_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents hdFA_Issued As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents imgVisit_ClientVisited_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents hdAccessGroup As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnEst_Contractor As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents hdbtnOpenContratorID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents imgVisit_ClientVisited_Cal As System.Web.UI.HtmlControls.HtmlImage
    ''' <summary>
    ''' DataList items are rebuilt from view state in the same way, so binding again before reading
    ''' posted item values discards them.
    ''' </summary>
    Protected WithEvents dlReminders As System.Web.UI.WebControls.DataList
    Protected WithEvents imgVisit_ClientContact_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents ddlVisit_GO As System.Web.UI.WebControls.DropDownList
    Protected WithEvents imgVisit_ClientContact_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lblSbCP As System.Web.UI.WebControls.Label
    Protected WithEvents lblSbFI As System.Web.UI.WebControls.Label
    Protected WithEvents imgVisit_RefSch_Era As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lblSbOC As System.Web.UI.WebControls.Label
    Protected WithEvents hdEvent As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents imgVisit_RefSch_Cal As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lblSbG As System.Web.UI.WebControls.Label
    Protected WithEvents hdAction As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtVisit_RefNum_Sim As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnEst_Add As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents chkFA_A As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblSbSOC As System.Web.UI.WebControls.Label
    Protected WithEvents ddlVisit_GT_Sim As System.Web.UI.WebControls.DropDownList
    Protected WithEvents hdRowId As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents chkVisit_Sim As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblSbSG As System.Web.UI.WebControls.Label
    Protected WithEvents lblSbTOC As System.Web.UI.WebControls.Label
    Protected WithEvents lblSbTG As System.Web.UI.WebControls.Label
    Protected WithEvents txtVisit_RefNum As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlVisit_GT As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlVisit_HA As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtVisit_AmendedSch As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtVisit_ClientVisited As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtApplName As System.Web.UI.WebControls.TextBox
    Protected WithEvents hdSectionId As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtVisit_ClientContact As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSbCPA As System.Web.UI.WebControls.Label
    Protected WithEvents lblSbFIn As System.Web.UI.WebControls.Label
    Protected WithEvents txtVisit_RefSch As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtVisit_VisitTarget As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Menu is not qualified here. It resolves to System.Web.UI.WebControls.Menu only through the
    ''' Imports at the top, so removing that import breaks this declaration.
    ''' </summary>
    Protected WithEvents mnuCams As Menu
    Protected WithEvents hdVisit_AmendedSch As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdVisit_GOPrefix As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' A Panel with Visible set to False renders nothing. The controls inside it still exist on the
    ''' server and keep their view state, so their values carry across postbacks while the panel is
    ''' hidden.
    ''' </summary>
    Protected WithEvents pnlComments As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlWorkCompleted As System.Web.UI.WebControls.Panel
    Protected WithEvents hdWC_CompPaid As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents pnlSL21 As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlFormalApplication As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlClientDocumentation As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlContractorEstimates As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlArchitect As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlVisitOnGoing As System.Web.UI.WebControls.Panel
    Protected WithEvents btnSave As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents hdTemp As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnEst_Upd As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents dvReminders As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnCancel As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnAppl As System.Web.UI.HtmlControls.HtmlInputButton

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object
#End Region

End Class
