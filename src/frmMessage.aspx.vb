Imports PACNET.WebControls
''' <summary>
''' Shows the result or error that another page redirects here with. It picks the highlighted menu
''' entry, the message text and which of the two links to show from the redirect and errid query
''' values.
''' </summary>
Public Class frmMessage
    Inherits CAMSBasePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Text is set from errid; it is left as in the markup when no handler case matches.
    ''' </summary>
    Protected WithEvents lblMessage As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Made visible for failure codes and for access denial.
    ''' </summary>
    Protected WithEvents lnkBack As System.Web.UI.HtmlControls.HtmlAnchor
    ''' <summary>
    ''' Made visible for success codes and for the user page codes 31 to 34. Its HRef starts from
    ''' the markup value and is extended or replaced in Page_Load.
    ''' </summary>
    Protected WithEvents lnkReturn As System.Web.UI.HtmlControls.HtmlAnchor
    ''' <summary>
    ''' CurrentGroup and CurrentItem are set to the entry for the page that redirected here.
    ''' </summary>
    Protected WithEvents mnuCams As Menu

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' Both links start hidden on each request, so at most the one a handler picks is shown.
        ' With no redirect value, or a page not listed below, neither appears.
        lnkReturn.Visible = False
        lnkBack.Visible = False

        ' The redirect value is matched by substring, case-sensitively and in the order below, and
        ' the first match wins, so a full path or a URL with its own query string still matches
        ' its page name.
        If Not Request.QueryString("redirect") Is Nothing Then
            If Request.QueryString("redirect").IndexOf("frmCase.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_NEW_ID
                mnuCams.CurrentItem = Constants.MENU_NEW_CASE_ID

                ' With both action and caseid present, the return link reopens that case, with the
                ' values appended as they arrived. Otherwise it points to frmHome.aspx under
                ' ApplicationPath, appended to the markup HRef.
                If Not (Request.QueryString("action") Is Nothing) And Not (Request.QueryString("caseid") Is Nothing) Then
                    lnkReturn.HRef = lnkReturn.HRef + "New/frmCase.aspx?action=" & Request.QueryString("action") & "&caseid=" & Request.QueryString("caseid")
                Else
                    lnkReturn.HRef = lnkReturn.HRef + ApplicationPath + "frmHome.aspx"
                End If
                ' The handler runs after the return link is built; it only sets the text and link
                ' visibility, not the HRef.
                SetMessageCase()
            ElseIf Request.QueryString("redirect").IndexOf("frmClients.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_NEW_ID
                mnuCams.CurrentItem = Constants.MENU_NEW_CLIENT_ID
                ' Unlike the case branch, the markup HRef is replaced here by ApplicationPath with
                ' exactly one trailing slash, so "/cams" and "/cams/" both become "/cams/" before
                ' the page name is added.
                If ApplicationPath.EndsWith("/") Then
                    lnkReturn.HRef = ApplicationPath
                Else
                    lnkReturn.HRef = ApplicationPath + "/"
                End If

                ' For example, action=edit and clientid=7 give
                ' "/cams/New/frmClients.aspx?action=edit&clientid=7"; with either value missing
                ' the link goes to frmHome.aspx.
                If Not (Request.QueryString("action") Is Nothing) And Not (Request.QueryString("clientid") Is Nothing) Then
                    lnkReturn.HRef = lnkReturn.HRef + "New/frmClients.aspx?action=" & Request.QueryString("action") & "&clientid=" & Request.QueryString("clientid")
                Else
                    lnkReturn.HRef = lnkReturn.HRef + "frmHome.aspx"
                End If
                SetMessageClient()
            ElseIf Request.QueryString("redirect").IndexOf("frmContractors.aspx") <> -1 Then
                ' The maintenance, report, search, spreadsheet and reminder pages below only set
                ' the menu entry and then use the generic handler, which knows only code 11.
                mnuCams.CurrentGroup = Constants.MENU_MAINTENANCE_ID
                mnuCams.CurrentItem = Constants.MENU_MAINTENANCE_CONTRACTOR_ID
                SetMessageAnyPageAccessDenied()

            ElseIf Request.QueryString("redirect").IndexOf("frmGrantOffices.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_MAINTENANCE_ID
                mnuCams.CurrentItem = Constants.MENU_MAINTENANCE_GRANTOFFICE_ID
                SetMessageAnyPageAccessDenied()
            ElseIf Request.QueryString("redirect").IndexOf("frmGrantTypes.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_MAINTENANCE_ID
                mnuCams.CurrentItem = Constants.MENU_MAINTENANCE_GRANTTYPE_ID
                SetMessageAnyPageAccessDenied()
            ElseIf Request.QueryString("redirect").IndexOf("frmProfessionals.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_MAINTENANCE_ID
                mnuCams.CurrentItem = Constants.MENU_MAINTENANCE_PROFESSIONAL_ID
                SetMessageAnyPageAccessDenied()
            ElseIf Request.QueryString("redirect").IndexOf("frmContractorStage.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_REPORTS_ID
                mnuCams.CurrentItem = Constants.MENU_REPORTS_CONTRACTOR_ID
                SetMessageAnyPageAccessDenied()
            ElseIf Request.QueryString("redirect").IndexOf("frmContractorWorkload.aspx") <> -1 Then
                ' frmContractorStage and frmContractorWorkload select the same contractor report
                ' item.
                mnuCams.CurrentGroup = Constants.MENU_REPORTS_ID
                mnuCams.CurrentItem = Constants.MENU_REPORTS_CONTRACTOR_ID
                SetMessageAnyPageAccessDenied()
            ElseIf Request.QueryString("redirect").IndexOf("frmGTByAreas.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_REPORTS_ID
                mnuCams.CurrentItem = Constants.MENU_REPORTS_GRANTTYPEINDAREAS_ID
                SetMessageAnyPageAccessDenied()
            ElseIf Request.QueryString("redirect").IndexOf("frmQSummary.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_REPORTS_ID
                mnuCams.CurrentItem = Constants.MENU_REPORTS_QSUMM_ID
                SetMessageAnyPageAccessDenied()
            ElseIf Request.QueryString("redirect").IndexOf("frmTargetsMet.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_REPORTS_ID
                mnuCams.CurrentItem = Constants.MENU_REPORTS_TARGETSMET_ID
                SetMessageAnyPageAccessDenied()
            ElseIf Request.QueryString("redirect").IndexOf("frmWorkByAreas.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_REPORTS_ID
                mnuCams.CurrentItem = Constants.MENU_REPORTS_WORKINDAREAS_ID
                SetMessageAnyPageAccessDenied()
            ElseIf Request.QueryString("redirect").IndexOf("frmAllCases.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_SEARCH_ID
                mnuCams.CurrentItem = Constants.MENU_SEARCH_ALLCASES_ID
                SetMessageAnyPageAccessDenied()
            ElseIf Request.QueryString("redirect").IndexOf("frmByCaseId.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_SEARCH_ID
                mnuCams.CurrentItem = Constants.MENU_SEARCH_CASEBYID_ID
                SetMessageAnyPageAccessDenied()
            ElseIf Request.QueryString("redirect").IndexOf("frmMyCases.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_SEARCH_ID
                mnuCams.CurrentItem = Constants.MENU_SEARCH_MYCASES_ID
                SetMessageAnyPageAccessDenied()
            ElseIf Request.QueryString("redirect").IndexOf("frmSClient.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_SEARCH_ID
                mnuCams.CurrentItem = Constants.MENU_SEARCH_CLIENT_ID
                SetMessageAnyPageAccessDenied()
            ElseIf Request.QueryString("redirect").IndexOf("frmExportCases.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_SPREADSHEET_ID
                mnuCams.CurrentItem = Constants.MENU_SPREADSHEET_EXPORT_ID
                SetMessageAnyPageAccessDenied()
            ElseIf Request.QueryString("redirect").IndexOf("frmImport.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_SPREADSHEET_ID
                mnuCams.CurrentItem = Constants.MENU_SPREADSHEET_IMPORT_ID
                SetMessageAnyPageAccessDenied()
            ElseIf Request.QueryString("redirect").IndexOf("frmWorkOffline.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_SPREADSHEET_ID
                mnuCams.CurrentItem = Constants.MENU_SPREADSHEET_WOFFLINE_ID
                SetMessageAnyPageAccessDenied()
            ElseIf Request.QueryString("redirect").IndexOf("frmReminders.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_SETTINGS_ID
                mnuCams.CurrentItem = Constants.MENU_SETTINGS_THRESHOLD_ID
                SetMessageAnyPageAccessDenied()
            ElseIf Request.QueryString("redirect").IndexOf("frmUsers.aspx") <> -1 Then
                mnuCams.CurrentGroup = Constants.MENU_SETTINGS_ID
                mnuCams.CurrentItem = Constants.MENU_SETTINGS_USERS_ID
                ' Besides the case and client pages, the users page is the only one with its own
                ' codes. Its return link gets Settings/frmUsers.aspx appended to the markup HRef.
                lnkReturn.HRef = lnkReturn.HRef + "Settings/" & "frmUsers.aspx"
                SetMessageUser()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Maps the client page's errid to a message. Success codes show the return link and all other
    ''' listed codes the back link. An unlisted or missing errid leaves the label unchanged and both
    ''' links hidden.
    ''' </summary>
    Private Sub SetMessageClient()

        If Not (Request.QueryString("errid") Is Nothing) Then
            Select Case Request.QueryString("errid")
                Case "INS_SUCCESS"
                    lblMessage.Text = "Client has been created successfully"
                    lnkReturn.Visible = True
                Case "ID_EXISTS"
                    lblMessage.Text = "There is a client using the same Applicant NI number"
                    lnkBack.Visible = True
                Case "INFO_EXISTS"
                    lblMessage.Text = "There is a client with similar address and surname. Verify these fields"
                    lnkBack.Visible = True
                Case "UPD_SUCCESS"
                    lblMessage.Text = "Client has been updated successfully"
                    lnkReturn.Visible = True
                Case "NEWID_EXISTS"
                    lblMessage.Text = "Applicant NI number already exists in database. Verify and change this field if you want to  continue"
                    lnkBack.Visible = True
                ' OLDID_NOEXISTS and NOEXISTS share the same text.
                Case "OLDID_NOEXISTS"
                    lblMessage.Text = "Client ID does not exist in database. Make sure you have selected a client properly"
                    lnkBack.Visible = True
                Case "DEL_SUCCESS"
                    lblMessage.Text = "Client has been deleted successfully"
                    lnkReturn.Visible = True
                Case "NOEXISTS"
                    lblMessage.Text = "Client ID does not exist in database. Make sure you have selected a client properly"
                    lnkBack.Visible = True
                Case "ERROR_UNEXPECTED"
                    lblMessage.Text = "Unexpected error has occurred during the origin page process"
                    lnkBack.Visible = True
                ' Code 11 means access denied in every handler of this page.
                Case "11"
                    lblMessage.Text = "Access Denied"
                    lnkBack.Visible = True
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Follows the client handler's pattern. The _SUCCESS codes show the return link; the
    ''' _NOSUCCESS, unexpected and access codes show the back link.
    ''' </summary>
    Private Sub SetMessageCase()

        If Not (Request.QueryString("errid") Is Nothing) Then

            Select Case Request.QueryString("errid")
                Case "INS_SUCCESS"
                    lblMessage.Text = "The case has been created successfully"
                    lnkReturn.Visible = True
                Case "INS_NOSUCCESS"
                    lblMessage.Text = "The case could not be created"
                    lnkBack.Visible = True
                Case "UPD_SUCCESS"
                    lblMessage.Text = "The case has been updated successfully"
                    lnkReturn.Visible = True
                Case "UPD_NOSUCCESS"
                    lblMessage.Text = "The case could not be updated"
                    lnkBack.Visible = True
                Case "DEL_SUCCESS"
                    lblMessage.Text = "The case has been deleted successfully"
                    lnkReturn.Visible = True
                Case "DEL_NOSUCCESS"
                    lblMessage.Text = "The case could not be deleted"
                    lnkBack.Visible = True
                Case "ERROR_UNEXPECTED"
                    lblMessage.Text = "Unexpected error has occurred during the origin page process"
                    lnkBack.Visible = True
                Case "11"
                    lblMessage.Text = "Access Denied"
                    lnkBack.Visible = True
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The user page uses numeric codes. Codes 31 to 34 show the return link even though they
    ''' report refusals, and only 11 shows the back link.
    ''' </summary>
    Private Sub SetMessageUser()

        If Not (Request.QueryString("errid") Is Nothing) Then

            Select Case Request.QueryString("errid")
                Case "32"
                    lblMessage.Text = "The Technical Advisor is related to a case and his/her access group cannot be modified."
                    lnkReturn.Visible = True
                Case "31"
                    lblMessage.Text = "The Housing Advisor is related to a case and his/her access group cannot be modified."
                    lnkReturn.Visible = True
                Case "33"
                    lblMessage.Text = "The user is related to a grant office and he can be updated modifying it."
                    lnkReturn.Visible = True
                Case "34"
                    lblMessage.Text = "The user could not be deleted."
                    lnkReturn.Visible = True
                Case "11"
                    lblMessage.Text = "Access Denied"
                    lnkBack.Visible = True
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other handlers, this one always sets a message. In Visual Basic a missing errid
    ''' compares equal to an empty string, so it falls to Case Else. Any value other than "11",
    ''' including none, shows "Error Unexpected" with the back link.
    ''' </summary>
    Private Sub SetMessageAnyPageAccessDenied()

        Select Case Request.QueryString("errid")
            Case "11"
                lblMessage.Text = "Access Denied"
                lnkBack.Visible = True
            Case Else
                lblMessage.Text = "Error Unexpected"
                lnkBack.Visible = True
        End Select

    End Sub

End Class
