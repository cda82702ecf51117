' Fills the case form's drop-down lists and decides which form sections the signed-in user may
' edit. All lists are loaded from the single dataset returned by CC_Case.GetDataForControls, and
' single-list refreshes read the value to reselect from hdTemp and then clear hdTemp and hdEvent.
' DefaultControlValue is meant to follow LoadControls: it detects unfilled lists by their item
' count and applies per-user defaults. ValidateAccessToControls enables or disables each section
' by access group and records the result as an eight-character 0/1 string in hdAccess.
' ValidateAccessToCase can then replace that outcome by blocking everything and reopening only
' comments for HA and TA users.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports CAMS_ADMIN
Imports CAMS_REPORTS.RP_Reports
Imports Microsoft.Office.Interop


Partial Public Class frmCase
    Inherits CAMSBasePage

#Region "Methods"

#Region "Load Control Values"

    ''' <summary>
    ''' Rebuilds the architect list from a fresh control dataset and reselects the value held in
    ''' hdTemp. The Finally block clears hdEvent and hdTemp even when loading fails, so a refresh
    ''' request is used up only once. Errors are swallowed, and the list keeps whatever state the
    ''' fill reached.
    ''' </summary>
    Private Sub Update_ddlArch_Arch()
        Dim myCC_Case As New CAMS_BL.CC_Case
        Dim dsControls As DataSet
        Try
            dsControls = myCC_Case.GetDataForControls
            If Not dsControls Is Nothing Then
                Call FillDropDownList(dsControls.Tables("ARCHITECTS").DefaultView, ddlArch_Arch, "PROFESSIONALID", "FULLNAME", True, New ListItem("", ""))
                Call SelectValueFromDropDown(ddlArch_Arch, hdTemp.Value)
            End If
        Catch
        Finally
            hdEvent.Value = String.Empty
            hdTemp.Value = String.Empty
        End Try
    End Sub

    ''' <summary>
    ''' strSection picks the list to rebuild: "SL21" refills ddlSL21_Contractor and "ESTIMATES"
    ''' refills ddlEst_Contractor. Both use the same CONTRACTORS table. Any other value refills
    ''' nothing, but hdEvent and hdTemp are still cleared in Finally.
    ''' </summary>
    Private Sub Update_ddl_Contractor(ByVal strSection As String)
        Dim myCC_Case As New CAMS_BL.CC_Case
        Dim dsControls As DataSet
        Try
            dsControls = myCC_Case.GetDataForControls
            If Not dsControls Is Nothing Then
                If strSection = "SL21" Then
                    Call FillDropDownList(dsControls.Tables("CONTRACTORS").DefaultView, ddlSL21_Contractor, "CONTRACTORID", "COMPANYNAME", True, New ListItem("", ""))
                    Call SelectValueFromDropDown(ddlSL21_Contractor, hdTemp.Value)
                ElseIf strSection = "ESTIMATES" Then
                    Call FillDropDownList(dsControls.Tables("CONTRACTORS").DefaultView, ddlEst_Contractor, "CONTRACTORID", "COMPANYNAME", True, New ListItem("", ""))
                    Call SelectValueFromDropDown(ddlEst_Contractor, hdTemp.Value)
                End If
            End If
        Catch
        Finally
            hdEvent.Value = String.Empty
            hdTemp.Value = String.Empty
        End Try
    End Sub

    ''' <summary>
    ''' Fills every list from one dataset call. If any fill throws, the remaining lists are left
    ''' unfilled without any error, and DefaultControlValue later gives them a "Not Available"
    ''' placeholder. ddlVisit_GO is not filled here because its contents depend on the selected HA.
    ''' </summary>
    Private Sub LoadControls()
        Dim myCC_Case As New CAMS_BL.CC_Case
        Dim dsControls As DataSet
        Try
            ' initialize values for contractor estimates
            If hdAction.Value.Trim.Equals("I") Then Call InitialValuesCoEstimates()

            dsControls = myCC_Case.GetDataForControls
            If Not dsControls Is Nothing Then
                ' Unlike the other lists, status gets no blank first entry, so a status is
                ' selected whenever the table has rows.
                Call FillDropDownList(dsControls.Tables("STATUS").DefaultView, ddlStatus, "IDSEQUENCE", "STATUS", False, Nothing)
                Call FillDropDownList(dsControls.Tables("REASONS").DefaultView, ddlReason, "IDSEQUENCE", "DESCRIPTION", True, New ListItem("", ""))

                Call FillDropDownList(dsControls.Tables("HA").DefaultView, ddlVisit_HA, "USERID", "FULLNAME", True, New ListItem("", ""))

                ' GRANTTYPEID serves as both value and text, so the list shows the raw id. The
                ' same view feeds the similar-case list on the next line.
                Call FillDropDownList(dsControls.Tables("GRANTTYPES").DefaultView, ddlVisit_GT, "GRANTTYPEID", "GRANTTYPEID", True, New ListItem("", ""))
                Call FillDropDownList(dsControls.Tables("GRANTTYPES").DefaultView, ddlVisit_GT_Sim, "GRANTTYPEID", "GRANTTYPEID", True, New ListItem("", ""))

                Call FillDropDownList(dsControls.Tables("ARCHITECTS").DefaultView, ddlArch_Arch, "PROFESSIONALID", "FULLNAME", True, New ListItem("", ""))

                Call FillDropDownList(dsControls.Tables("CONTRACTORS").DefaultView, ddlEst_Contractor, "CONTRACTORID", "COMPANYNAME", True, New ListItem("", ""))
                Call FillDropDownList(dsControls.Tables("CONTRACTORS").DefaultView, ddlSL21_Contractor, "CONTRACTORID", "COMPANYNAME", True, New ListItem("", ""))

                Call FillDropDownList(dsControls.Tables("TA").DefaultView, ddlSL21_TA, "USERID", "FULLNAME", True, New ListItem("", ""))
            End If
        Catch
            ' do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Relies on Items.Count to spot lists that LoadControls could not fill. Such a list gets one
    ''' placeholder item whose value is empty, so its SelectedValue stays empty rather than pointing
    ''' at a real record.
    ''' </summary>
    Private Sub DefaultControlValue(ByVal oEC_User As EC_User)

        ' default access group
        hdAccessGroup.Value = oEC_User.AccessGroup

        ' set empty dropdowns with dummy values
        If ddlStatus.Items.Count > 0 Then
            ' New cases start on status "N" when the status list has items.
            Call SelectValueFromDropDown(ddlStatus, "N")
        Else
            ddlStatus.Items.Add(New ListItem("Not Available", ""))
        End If

        If ddlReason.Items.Count = 0 Then
            ddlReason.Items.Add(New ListItem("Not Available", ""))
        End If

        If ddlVisit_HA.Items.Count > 0 Then
            ' An HA user is preselected as their own advisor. The handler is called directly
            ' because setting the selection in code does not raise SelectedIndexChanged. The
            ' handler never reads sender or e, so Nothing is acceptable for both.
            If oEC_User.AccessGroup = "HA" Then
                Call SelectValueFromDropDown(ddlVisit_HA, oEC_User.UserID)
                Call ddlVisit_HA_SelectedIndexChanged(Nothing, Nothing)
            End If
        Else
            ddlVisit_HA.Items.Add(New ListItem("Not Available", ""))
        End If

        If ddlVisit_GT.Items.Count = 0 Then
            ddlVisit_GT.Items.Add(New ListItem("Not Available", ""))
        End If

        ' The grant office list gets a blank placeholder rather than "Not Available", which
        ' matches what the HA handler adds when no advisor is chosen.
        If ddlVisit_GO.Items.Count = 0 Then
            ddlVisit_GO.Items.Add(New ListItem("", ""))
        End If

        If ddlVisit_GT_Sim.Items.Count = 0 Then
            ddlVisit_GT_Sim.Items.Add(New ListItem("Not Available", ""))
        End If

        If ddlArch_Arch.Items.Count = 0 Then
            ddlArch_Arch.Items.Add(New ListItem("Not Available", ""))
        End If

        If ddlEst_Contractor.Items.Count = 0 Then
            ddlEst_Contractor.Items.Add(New ListItem("Not Available", ""))
        End If

        If ddlSL21_Contractor.Items.Count = 0 Then
            ddlSL21_Contractor.Items.Add(New ListItem("Not Available", ""))
        End If

        If ddlSL21_TA.Items.Count = 0 Then
            ddlSL21_TA.Items.Add(New ListItem("Not Available", ""))
        End If

        ' ongoing visit (special cases)
        txtVisit_RefNum.Enabled = False
        ' These start disabled, but ManageSectionVisitOG(True) sets Enabled on the same controls,
        ' so a later call to it overrides this.
        ddlVisit_GT_Sim.Enabled = False
        txtVisit_RefNum_Sim.Enabled = False

        ' formal application (special cases)
        rbFA_Fold.Checked = False
        rbFA_Other.Checked = False
        ' dvFA_FO is an HTML container, so it is switched off through its Disabled attribute
        ' rather than Enabled.
        dvFA_FO.Disabled = True
        txtFA_Other.Enabled = False

        ' currency symbol labels
        lblSbCP.Text = System.Configuration.ConfigurationSettings.AppSettings("Symbol")
        ' Every currency label shows the same "Symbol" app setting. A missing key yields Nothing,
        ' which leaves the labels blank.
        lblSbOC.Text = System.Configuration.ConfigurationSettings.AppSettings("Symbol")
        lblSbSOC.Text = System.Configuration.ConfigurationSettings.AppSettings("Symbol")
        lblSbG.Text = System.Configuration.ConfigurationSettings.AppSettings("Symbol")
        lblSbSG.Text = System.Configuration.ConfigurationSettings.AppSettings("Symbol")
        lblSbFI.Text = System.Configuration.ConfigurationSettings.AppSettings("Symbol")
        lblSbFIn.Text = System.Configuration.ConfigurationSettings.AppSettings("Symbol")
        lblSbTG.Text = System.Configuration.ConfigurationSettings.AppSettings("Symbol")
        lblSbTOC.Text = System.Configuration.ConfigurationSettings.AppSettings("Symbol")
        lblSbCPA.Text = System.Configuration.ConfigurationSettings.AppSettings("Symbol")
    End Sub

#End Region

#Region "Manage Control Access To Action"

    ''' <summary>
    ''' The text box is made ReadOnly rather than disabled, and btnAppl is an HTML button, so it
    ''' uses Disabled instead of Enabled.
    ''' </summary>
    Private Sub ManageMainSection(ByVal booActive As Boolean)
        ddlStatus.Enabled = booActive
        ddlReason.Enabled = booActive
        txtApplNIN.ReadOnly = Not booActive
        btnAppl.Disabled = Not booActive
    End Sub

    ''' <summary>
    ''' Hiding each calendar/erase image pair stops the user from picking or clearing that date.
    ''' After the flags are applied, an HA user's advisor list is forced off whatever booActive is,
    ''' because the advisor is the user themselves. No override happens when the session has no
    ''' user.
    ''' </summary>
    Private Sub ManageSectionVisitOG(ByVal booActive As Boolean)
        imgVisit_RefSch_Cal.Visible = booActive
        imgVisit_RefSch_Era.Visible = booActive

        imgVisit_ClientContact_Cal.Visible = booActive
        imgVisit_ClientContact_Era.Visible = booActive

        imgVisit_ClientVisited_Cal.Visible = booActive
        imgVisit_ClientVisited_Era.Visible = booActive

        imgVisit_AmendedSch_Cal.Visible = booActive
        imgVisit_AmendedSch_Era.Visible = booActive

        ddlVisit_HA.Enabled = booActive
        ddlVisit_GO.Enabled = booActive
        ddlVisit_GT.Enabled = booActive
        ddlVisit_GT_Sim.Enabled = booActive

        txtVisit_RefNum.Enabled = booActive
        txtVisit_RefNum_Sim.Enabled = booActive

        chkVisit_Sim.Enabled = booActive

        Dim oEC_User As EC_User = GetUserFromSession()
        If Not oEC_User Is Nothing Then
            If oEC_User.AccessGroup = "HA" Then ddlVisit_HA.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for the architect panel: the list and picker button follow booActive, and the
    ''' date image pairs are shown or hidden with it.
    ''' </summary>
    Private Sub ManageSectionArchitect(ByVal booActive As Boolean)
        ddlArch_Arch.Enabled = booActive
        btnArch_Arch.Disabled = Not booActive

        imgArch_SPRec_Cal.Visible = booActive
        imgArch_SPRec_Era.Visible = booActive

        imgArch_SPReq_Cal.Visible = booActive
        imgArch_SPReq_Era.Visible = booActive

        imgArch_WDRec_Cal.Visible = booActive
        imgArch_WDRec_Era.Visible = booActive

        imgArch_WDReq_Cal.Visible = booActive
        imgArch_WDReq_Era.Visible = booActive

        chkArch_BCPR.Enabled = booActive
    End Sub

    ''' <summary>
    ''' The add, update, remove and assign buttons are HTML controls, so they are switched with
    ''' Disabled = Not booActive.
    ''' </summary>
    Private Sub ManageSectionCoEstimates(ByVal booActive As Boolean)
        ddlEst_Contractor.Enabled = booActive
        btnEst_Contractor.Disabled = Not booActive

        imgEst_Rec_Cal.Visible = booActive
        imgEst_Rec_Era.Visible = booActive

        imgEst_Req_Cal.Visible = booActive
        imgEst_Req_Era.Visible = booActive

        btnEst_Add.Disabled = Not booActive
        btnEst_Upd.Disabled = Not booActive
        btnEst_Rem.Disabled = Not booActive
        btnEst_Asn.Disabled = Not booActive
    End Sub

    ''' <summary>
    ''' Toggles the three document checkboxes together with the received and requested date pickers
    ''' for each document.
    ''' </summary>
    Private Sub ManageSectionClientDocumentation(ByVal booActive As Boolean)
        chkDR_LndCons.Enabled = booActive
        chkDR_MortCons.Enabled = booActive
        chkDR_ProofTitle.Enabled = booActive

        imgDR_LndConsRec_Cal.Visible = booActive
        imgDR_LndConsRec_Era.Visible = booActive

        imgDR_LndConsReq_Cal.Visible = booActive
        imgDR_LndConsReq_Era.Visible = booActive

        imgDR_MortConsRec_Cal.Visible = booActive
        imgDR_MortConsRec_Era.Visible = booActive

        imgDR_MortConsReq_Cal.Visible = booActive
        imgDR_MortConsReq_Era.Visible = booActive

        imgDR_ProofRec_Cal.Visible = booActive
        imgDR_ProofRec_Era.Visible = booActive

        imgDR_ProofReq_Cal.Visible = booActive
        imgDR_ProofReq_Era.Visible = booActive
    End Sub

    ''' <summary>
    ''' When validateAccessGroup is True, a TA user keeps the Issued date pickers visible even with
    ''' booActive False. BlockAllControls passes False to skip this, so blocking hides them as well.
    ''' </summary>
    Private Sub ManageSectionFormalApplication(ByVal booActive As Boolean, Optional ByVal validateAccessGroup As Boolean = True)
        imgFA_AppDate_Cal.Visible = booActive
        imgFA_AppDate_Era.Visible = booActive

        imgFA_ApprovalDate_Cal.Visible = booActive
        imgFA_ApprovalDate_Era.Visible = booActive

        imgFA_RevSch_Cal.Visible = booActive
        imgFA_RevSch_Era.Visible = booActive

        imgFA_SL20Rec_Cal.Visible = booActive
        imgFA_SL20Rec_Era.Visible = booActive

        imgFA_SL20Req_Cal.Visible = booActive
        imgFA_SL20Req_Era.Visible = booActive

        chkFA_A.Enabled = booActive
        chkFA_B.Enabled = booActive
        chkFA_C.Enabled = booActive

        rbFA_Fold.Enabled = booActive
        rbFA_Other.Enabled = booActive

        txtFA_Other.ReadOnly = Not booActive
        txtFA_PortionAmount.ReadOnly = Not booActive
        txtFA_FoldInterest.ReadOnly = Not booActive

        imgFA_Issued_Cal.Visible = booActive
        imgFA_Issued_Era.Visible = booActive

        If validateAccessGroup Then
            Dim oEC_User As EC_User = GetUserFromSession()
            If Not oEC_User Is Nothing Then
                If oEC_User.AccessGroup = "TA" Then
                    imgFA_Issued_Cal.Visible = True
                    imgFA_Issued_Era.Visible = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' When validateAccessGroup is True, the access group overrides booActive for the TA list: an
    ''' HA user gets it enabled even when the section is off, and a TA user gets it disabled even
    ''' when the section is on.
    ''' </summary>
    Private Sub ManageSectionSL21(ByVal booActive As Boolean, Optional ByVal validateAccessGroup As Boolean = True)
        ddlSL21_TA.Enabled = booActive
        ddlSL21_Contractor.Enabled = booActive
        btnSL21_Contractor.Disabled = Not booActive

        imgSL21_ConfAssig_Cal.Visible = booActive
        imgSL21_ConfAssig_Era.Visible = booActive

        imgSL21_OnSite_Cal.Visible = booActive
        imgSL21_OnSite_Era.Visible = booActive

        If validateAccessGroup Then
            Dim oEC_User As EC_User = GetUserFromSession()
            If Not oEC_User Is Nothing Then
                If oEC_User.AccessGroup = "HA" Then
                    ddlSL21_TA.Enabled = True
                ElseIf oEC_User.AccessGroup = "TA" Then
                    ddlSL21_TA.Enabled = False
                End If
            End If
        End If
    End Sub

    Private Sub ManageSectionWorkCompleted(ByVal booActive As Boolean)
        chkWC_BuildingControl.Enabled = booActive
        chkWC_CommCard.Enabled = booActive
        chkWC_CompCard.Enabled = booActive
        chkWC_FinalInvoice.Enabled = booActive
        chkWC_HR7.Enabled = booActive
        chkWC_Niceic.Enabled = booActive
        chkWC_Other.Enabled = booActive
        chkWC_SnagList.Enabled = booActive
        ' Free-text and cost boxes use ReadOnly while the checkboxes use Enabled, so the text
        ' stays visible and selectable when locked.
        txtWC_Other.ReadOnly = Not booActive

        imgWC_CompOnSite_Cal.Visible = booActive
        imgWC_CompOnSite_Era.Visible = booActive

        imgWC_CompPaid_Cal.Visible = booActive
        imgWC_CompPaid_Era.Visible = booActive

        imgWC_DateRec_Cal.Visible = booActive
        imgWC_DateRec_Era.Visible = booActive

        txtWC_OverallCost.ReadOnly = Not booActive
        txtWC_Grant.ReadOnly = Not booActive
        txtWC_SOverallCost.ReadOnly = Not booActive
        txtWC_SGrant.ReadOnly = Not booActive
    End Sub

    Private Sub ManageSectionComments(ByVal booActive As Boolean)
        txtComm_NewComm.Enabled = booActive
    End Sub

    ''' <summary>
    ''' Hides the buttons rather than disabling them, so nothing is shown to click.
    ''' </summary>
    Private Sub ManageControlButtons(ByVal booActive As Boolean)
        btnDelete.Visible = booActive
        btnSave.Visible = booActive
    End Sub

    ''' <summary>
    ''' Each of the eight sections appends one character, in fixed order: visit, architect,
    ''' estimates, documentation, formal application, SL21, work completed, comments. For example, a
    ''' group with access to only the visit and comments panels yields "10000001". Reminders add no
    ''' character and are only ever disabled here, never re-enabled.
    ''' </summary>
    Private Sub ValidateAccessToControls(ByVal oEC_User As EC_User)
        Dim hdvalue As String = ""

        ' section reminders
        If Not HasAccessTo(GetControlID(dvReminders.ClientID), oEC_User.AccessGroup) Then
            rbReminderOn.Enabled = False
            rbReminderOff.Enabled = False
        End If

        ' section ongoing visit
        If Not HasAccessTo(GetControlID(pnlVisitOnGoing.ClientID), oEC_User.AccessGroup) Then
            ManageSectionVisitOG(False)
            hdvalue &= "0"
        Else
            ManageSectionVisitOG(True)
            hdvalue &= "1"
        End If

        ' section architect
        If Not HasAccessTo(GetControlID(pnlArchitect.ClientID), oEC_User.AccessGroup) Then
            ManageSectionArchitect(False)
            hdvalue &= "0"
        Else
            ManageSectionArchitect(True)
            hdvalue &= "1"
        End If

        ' section contractor estimates
        If Not HasAccessTo(GetControlID(pnlContractorEstimates.ClientID), oEC_User.AccessGroup) Then
            ManageSectionCoEstimates(False)
            hdvalue &= "0"
        Else
            ManageSectionCoEstimates(True)
            hdvalue &= "1"
        End If

        ' section client documentation
        If Not HasAccessTo(GetControlID(pnlClientDocumentation.ClientID), oEC_User.AccessGroup) Then
            ManageSectionClientDocumentation(False)
            hdvalue &= "0"
        Else
            ManageSectionClientDocumentation(True)
            hdvalue &= "1"
        End If

        ' section formal application
        If Not HasAccessTo(GetControlID(pnlFormalApplication.ClientID), oEC_User.AccessGroup) Then
            ManageSectionFormalApplication(False)
            hdvalue &= "0"
        Else
            ManageSectionFormalApplication(True)
            hdvalue &= "1"
        End If

        ' section sl21 ta
        If Not HasAccessTo(GetControlID(pnlSL21.ClientID), oEC_User.AccessGroup) Then
            ManageSectionSL21(False)
            hdvalue &= "0"
        Else
            ManageSectionSL21(True)
            hdvalue &= "1"
        End If

        ' section work completed
        If Not HasAccessTo(GetControlID(pnlWorkCompleted.ClientID), oEC_User.AccessGroup) Then
            ManageSectionWorkCompleted(False)
            hdvalue &= "0"
        Else
            ManageSectionWorkCompleted(True)
            hdvalue &= "1"
        End If

        ' section comments
        If Not HasAccessTo(GetControlID(pnlComments.ClientID), oEC_User.AccessGroup) Then
            ManageSectionComments(False)
            hdvalue &= "0"
        Else
            ManageSectionComments(True)
            hdvalue &= "1"
        End If

        ' update buttons save and delete
        Dim strAction As String = hdAction.Value
        ' "I" is insert and "U" is update. Any other action leaves the two buttons as they were.
        ' On insert, a TA user loses the main section and both buttons even if every section flag
        ' is "1".
        If strAction = "I" Then
            ' on inserting don't show delete button
            btnDelete.Visible = False
            ' disable all controls for TA
            If oEC_User.AccessGroup = "TA" Then
                ManageMainSection(False)
                ManageControlButtons(False)
            End If
        ElseIf strAction = "U" Then
            btnDelete.Visible = True
            btnSave.Visible = True
            ' hide delete button for TA
            If oEC_User.AccessGroup = "TA" Then
                btnDelete.Visible = False
            End If
        End If

        ' The eight sections always append exactly eight characters, so the "00000000" fallback
        ' only matters if a section is added or removed without updating this check.
        If hdvalue.Length = 8 Then
            hdAccess.Value = hdvalue
        Else
            hdAccess.Value = "00000000"
        End If
    End Sub

    ''' <summary>
    ''' Passes False for validateAccessGroup so the HA and TA overrides cannot re-enable anything.
    ''' Reminders are left alone, and hdAccess becomes all zeros.
    ''' </summary>
    Private Sub BlockAllControls()
        ' section main
        ManageMainSection(False)

        ' section ongoing visit
        ManageSectionVisitOG(False)

        ' section architect
        ManageSectionArchitect(False)

        ' section contractor estimates
        ManageSectionCoEstimates(False)

        ' section client documentation
        ManageSectionClientDocumentation(False)

        ' section formal application
        ManageSectionFormalApplication(False, False)

        ' section sl21 ta
        ManageSectionSL21(False, False)

        ' section work completed
        ManageSectionWorkCompleted(False)

        ' section comments
        ManageSectionComments(False)

        ' update buttons save and delete
        ManageControlButtons(False)

        hdAccess.Value = "00000000"
    End Sub

    ''' <summary>
    ''' Reopens only the comments box and Save, leaving Delete as it was. The "1" sits in the last
    ''' position because comments are the eighth section in ValidateAccessToControls.
    ''' </summary>
    Private Sub EnableCommentsToSave()
        ' section comments
        ManageSectionComments(True)

        ' update buttons save and delete
        btnSave.Visible = True

        hdAccess.Value = "00000001"
    End Sub

#End Region

#Region "Access To Case"

    ''' <summary>
    ''' Works on top of ValidateAccessToControls when called after it, because it rewrites controls
    ''' and hdAccess. Users outside the HA and TA groups are left unchanged.
    ''' </summary>
    Private Sub ValidateAccessToCase(ByVal oCase As CAMS_BL.EC_Case)
        Dim oEC_User As EC_User = GetUserFromSession()
        If oEC_User Is Nothing Then
            ' Response.End stops the request, so the code below never runs with a Nothing user.
            RedirectToLogin(Constants.CONST_ERROR_SESSION_EXPIRED)
            Response.End()
        End If

        If oEC_User.AccessGroup = "HA" Then
            ' validate ha assigned to case
            If Not (oEC_User.UserID.ToString.Equals(oCase.HA)) Then
                Call BlockAllControls()
                Exit Sub
            End If

            ' Outside stages PRELIM, OG, APP and APQ everything is blocked. EnableCommentsToSave
            ' still runs next, in or out of those stages, so an assigned HA ends with comments and
            ' Save available and hdAccess set to "00000001".
            If Not ((oCase.Stage = "PRELIM") Or (oCase.Stage = "OG") Or (oCase.Stage = "APP") Or (oCase.Stage = "APQ")) Then
                Call BlockAllControls()
            End If

            Call EnableCommentsToSave()
        ElseIf oEC_User.AccessGroup = "TA" Then
            ' validate ta assigned to case
            If Not (oEC_User.UserID.ToString.Equals(oCase.TA)) Then
                Call BlockAllControls()
                Exit Sub
            End If

            ' Same rule for TA users, with stages SL21, OS, COS and COMP.
            If Not ((oCase.Stage = "SL21") Or (oCase.Stage = "OS") Or (oCase.Stage = "COS") Or (oCase.Stage = "COMP")) Then
                Call BlockAllControls()
            End If

            Call EnableCommentsToSave()
        End If
    End Sub

#End Region

#Region "Operate Case"

    ''' <summary>
    ''' Leaves the form for the home page without saving anything.
    ''' </summary>
    Private Sub SetCancel()
        ' case
        RedirectToHome()
    End Sub

#End Region

#End Region

#Region "Methods > Panels > Visit Ongoing"

    ' when user selects a HA by ddlist, get grant offices corresponding to HA selected
    Private Sub ddlVisit_HA_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlVisit_HA.SelectedIndexChanged
        ' Every advisor change clears the grant office list and the reference number, so a stale
        ' office can't stay selected.
        Dim myCC_GrantOffice As New CAMS_BL.CC_GrantOffice
        Dim dsGrantOffice As DataSet

        ddlVisit_GO.Items.Clear()
        txtVisit_RefNum.Text = String.Empty

        ' With no advisor chosen, the office list gets just the blank entry.
        If ddlVisit_HA.SelectedValue.Equals(String.Empty) Then
            ddlVisit_GO.Items.Add(New ListItem("", ""))
        Else
            Try
                ' CInt throws on a non-numeric value. The empty Catch swallows that and any lookup
                ' error, and Finally then supplies the blank entry.
                dsGrantOffice = myCC_GrantOffice.GetGrantOfficeByAdvisor(CInt(ddlVisit_HA.SelectedValue))
                If Not dsGrantOffice Is Nothing Then
                    Call FillDropDownList(dsGrantOffice, ddlVisit_GO, "GRANTOFFICEID", "NAME", True, New ListItem("", ""))
                End If
            Catch
            Finally
                ' Ensures the office list has at least one item after any lookup outcome, such as
                ' an advisor with no offices or a failed fetch.
                If ddlVisit_GO.Items.Count = 0 Then
                    ddlVisit_GO.Items.Add(New ListItem("", ""))
                End If
            End Try
        End If
    End Sub

#End Region

End Class
