Imports CAMS_BL
Imports CAMS_BL.CaseManagementSystem
Imports CAMS_ADMIN

Public Class frmByCaseId
    Inherits CAMSBasePage

    Protected WithEvents txtCaseId As System.Web.UI.WebControls.TextBox
    Protected WithEvents mnuCams As Menu
    Protected WithEvents hdEvent As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblValCaseId As System.Web.UI.WebControls.Label

#Region " Web Form Designer Generated Code "

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region "Methods"


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            '1. Verify if the user has access to this page [Any logged user can access]
            Dim User As EC_User = GetUserFromSession()
            If Not User Is Nothing Then
                '2 verify if the user has access to the page
                If Not HasAccessTo(GetControlID("frmByCaseId.aspx"), User.AccessGroup) Then
                    RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "")
                End If
            End If
        End If

        'Set Menu
        mnuCams.CurrentGroup = Constants.MENU_SEARCH_ID
        mnuCams.CurrentItem = Constants.MENU_SEARCH_CASEBYID_ID

        txtCaseId.Attributes.Add("onkeypress", "javascript:if(event.keyCode==13)fnSearch();")

        If IsPostBack Then
            If hdEvent.Value = "search" Then
                Search()
            ElseIf hdEvent.Value = "cancel" Then
                SetCancel()
            End If

        End If
        'register the javascript

        If Not IsPostBack Then
            Dim sPath As New System.Text.StringBuilder
            sPath.Append("<script language='Javascript'>")
            sPath.Append("var pag = window.parent.frames(0);")
            sPath.Append("pag.document.all.lblPath.innerHTML='Search/Case by ID'")
            sPath.Append("</script>")
            Response.Write(sPath.ToString)
        End If


    End Sub

    Private Sub SetCancel()
        RedirectToHome()
    End Sub
    Private Sub Search()

        'get the BL instance
        Dim oCase As New CC_Case

        If oCase.CaseExists(txtCaseId.Text.Trim) Then
            '-Yes. Load the information to the controls
            Response.Redirect(ApplicationPath + "/New/frmCase.aspx?action=u&caseid=" + txtCaseId.Text.Trim, True)

        Else
            lblValCaseId.Text = "Invalid Case ID"
            lblValCaseId.Visible = True
        End If
    End Sub

#End Region
End Class
