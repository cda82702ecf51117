' Code-behind for a case form that either creates a new case or views and edits an existing one.
' On the first request it checks the session user and page access, picks the mode from the
' "action" query string, fills the controls and applies defaults and access rules. In update mode
' it then loads the case. Client-side handlers are attached on every request. Each postback is
' routed by the hidden hdEvent value to save, row selection, dropdown refreshes, contractor
' estimate operations, client lookup or cancel.
Option Strict Off
Option Explicit On

Imports CAMS.CAMSDBTypes
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Text
Imports CAMS_ADMIN
Imports CAMS_REPORTS
Imports CAMS_BL


Partial Public Class frmCase
    Inherits CAMSBasePage


#Region "Web Form Designer Generated Code"

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: el Diseñador de Web Forms requiere esta llamada de método
        'No la modifique con el editor de código.
        InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on every request, before any branch, so later use of myDTFI in the same request
        ' sees the configured short date pattern.
        myDTFI.ShortDatePattern = strDateFormat
        If Not IsPostBack Then
            Dim user As EC_User
            user = GetUserFromSession()
            If user Is Nothing Then
                RedirectToLogin(Constants.CONST_ERROR_SESSION_EXPIRED)
                ' Ending the response here stops the page before user.AccessGroup is read from a
                ' Nothing user.
                Response.End()
            End If
            If Not HasAccessTo(GetControlID("frmCase.aspx"), user.AccessGroup) Then RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "")
            ' The mode is trimmed and uppercased, so "u " becomes "U". It is stored in hdAction so
            ' it survives postbacks.
            If Not Request.QueryString.Item("action") Is Nothing Then
                hdAction.Value = Request.QueryString.Item("action").Trim.ToUpper()
            Else
                ' A missing action means insert mode.
                hdAction.Value = "I"
            End If
            ' Users in the TA group may not open the form in insert mode. They can only reach
            ' update mode.
            If (user.AccessGroup = "TA" And hdAction.Value = "I") Then RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "")
            ' Controls are loaded first, then defaults and then per-user access rules are applied.
            LoadControls()
            DefaultControlValue(user)
            ValidateAccessToControls(user)
        End If
        ' The menu highlight is set on every request, postbacks included.
        mnuCams.CurrentGroup = Constants.MENU_NEW_ID
        mnuCams.CurrentItem = Constants.MENU_NEW_CASE_ID

        ' Pressing Enter in the NIN box calls fnBringClient. The "bring_client" postback branch
        ' reads this same box.
        txtApplNIN.Attributes.Add("onkeypress", "javascript:if(event.keyCode==13)fnBringClient();")
        chkVisit_Sim.Attributes.Add("onclick", "fnChkVisit_Sim_Checked()")
        chkFA_B.Attributes.Add("onclick", "fnchkFA_B_Checked()")
        rbFA_Fold.Attributes.Add("onclick", "fnMoneyAssignedTo()")
        rbFA_Other.Attributes.Add("onclick", "fnMoneyAssignedTo()")
        ddlVisit_GT.Attributes.Add("onchange", "fnGrantTypeOnChange()")
        ddlVisit_GT_Sim.Attributes.Add("onchange", "fnSGrantTypeOnChange()")

        ' Both fields accept digits and a decimal point only.
        txtFA_PortionAmount.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decOK')")
        txtFA_FoldInterest.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decOK')")
        txtFA_PortionAmount.Attributes.Add("onblur", "fnFA_PortionAmount_onBlur()")
        txtFA_FoldInterest.Attributes.Add("onblur", "fnFA_FoldInterest_onBlur()")
        chkWC_Other.Attributes.Add("onclick", "fnFAChkWC_Other_checked()")

        'Works completed
        txtWC_OverallCost.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decOK')")
        txtWC_SOverallCost.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decOK')")
        txtWC_Grant.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decOK')")
        txtWC_SGrant.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decOK')")


        ' Either overall cost box recalculates the total when it loses focus. The grant boxes
        ' below do the same for the grant total.
        txtWC_OverallCost.Attributes.Add("onblur", "fnCalculateTOverallCost()")
        txtWC_SOverallCost.Attributes.Add("onblur", "fnCalculateTOverallCost()")
        txtWC_Grant.Attributes.Add("onblur", "fnCalculateTGrantCost()")
        txtWC_SGrant.Attributes.Add("onblur", "fnCalculateTGrantCost()")

        If IsPostBack Then
            ' hdEvent is set by client script before posting back. A value not listed here does
            ' nothing.
            If hdEvent.Value = "save" Then
                Save()
            ElseIf hdEvent.Value = "selrow" Then
                ' hdRowId must hold integer text, because Convert.ToInt32 throws on empty or
                ' non-numeric input. The same row number drives both the row selection and the
                ' estimate display.
                SelectRow(Convert.ToInt32(hdRowId.Value))
                ShowCoEstimate(Convert.ToInt32(hdRowId.Value))
            ElseIf hdEvent.Value = "updcontrol_ddlArch_Arch" Then
                Update_ddlArch_Arch()
            ElseIf hdEvent.Value = "updcontrol_SL21_Contractor" Then
                Update_ddl_Contractor("SL21")
            ElseIf hdEvent.Value = "updcontrol_EST_Contractor" Then
                Update_ddl_Contractor("ESTIMATES")
            ElseIf hdEvent.Value = "onest_add" Then
                AddCoEstimate()
            ElseIf hdEvent.Value = "onest_upd" Then
                UpdateCoEstimate()
            ElseIf hdEvent.Value = "onest_rem" Then
                DeleteCoEstimate()
            ElseIf hdEvent.Value = "onest_asn" Then
                AssignCoEstimate()
            ElseIf hdEvent.Value = "bring_client" Then
                BringClient(txtApplNIN.Text.Trim())
            ElseIf hdEvent.Value = "updcontrol_clients" Then
                ' This branch looks up the client from hdTemp rather than the typed NIN.
                BringClient(hdTemp.Value.Trim())
            ElseIf hdEvent.Value = "cancel" Then
                SetCancel()
            End If
        Else
            If hdAction.Value = "U" Then
                ' The case is loaded only on the first request in update mode, not on postbacks.
                LoadCase()
            End If
        End If

        If Not IsPostBack Then
            Dim script As New StringBuilder
            script.Append("<script language='Javascript'>")
            ' The script sets the path label in the parent window's first frame to show which mode
            ' the form is in.
            script.Append("var pag = window.parent.frames(0);")
            ' Only "I" shows "New/Case". Every other action shows "View/Edit Case".
            If hdAction.Value = "I" Then
                script.Append("pag.document.all.lblPath.innerHTML='New/Case'")
            Else
                script.Append("pag.document.all.lblPath.innerHTML='View/Edit Case'")
            End If
            script.Append("</script>")
            Response.Write(script.ToString())
        End If
    End Sub

#Region "Works Completed"

#End Region


End Class
