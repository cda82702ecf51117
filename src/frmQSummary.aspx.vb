Imports System.Text

Public Class frmQSummary
    Inherits CAMSBasePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents txtYearIni As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtYearEnd As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlQuarter As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents btnExport As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents mnuCams As Menu

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim currUser As CAMS_ADMIN.EC_User

        'Check the access
        If Not (Page.IsPostBack) Then
            '*** Get current user info from session ***
            currUser = Me.GetUserFromSession()
            If Not (currUser Is Nothing) Then
                'Check that the current user has access rights for this page
                If Not (Me.HasAccessTo(Me.GetControlID("frmQSummary.aspx"), currUser.AccessGroup)) Then
                    'Redirect to Error page?
                    Me.RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "")
                End If
            End If
        End If

        mnuCams.CurrentGroup = Constants.MENU_REPORTS_ID
        mnuCams.CurrentItem = Constants.MENU_REPORTS_QSUMM_ID


        txtYearIni.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNO')")
        txtYearEnd.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNO')")
        txtYearIni.Attributes.Add("onblur", "ValidateYear('txtYearIni')")
        txtYearEnd.Attributes.Add("onblur", "ValidateYear('txtYearEnd')")


        If Not Page.IsPostBack Then
            LoadControls()
            DefaultControlValue()

        End If

        If Not Page.IsPostBack Then
            'Put user code to initialize the page here..HERE
            Dim sbText As New StringBuilder
            sbText.Append("<script language='Javascript'>")
            sbText.Append("var pag = window.parent.frames(0);")
            sbText.Append("pag.document.all.lblPath.innerHTML='Reports/Quarterly Summary'")
            sbText.Append("</script>")
            Response.Write(sbText.ToString())
        End If

    End Sub
    Private Sub LoadControls()
        Dim dsData As DataSet
        Dim cse As New CAMS_BL.CC_Case

        Try
            dsData = cse.GetDataForControls()
            If Not (dsData Is Nothing) Then
                Util.FillDropDownList(dsData.Tables("QUARTERS").DefaultView, ddlQuarter, "IDSEQUENCE", "IDSEQUENCE", True, "All")

            End If
        Catch
            'Do nothing because the data was not found, show controls without data
        End Try
    End Sub
    Private Sub DefaultControlValue()
        'Set Year
        txtYearIni.Text = DateTime.Today.Year
        txtYearEnd.Text = DateTime.Today.Year + 1

        'Setting quarter 
        If ddlQuarter.Items.Count > 0 Then
            If (DateTime.Today.Month >= 4 And DateTime.Today.Month <= 6) Then
                Util.SelectValueFromDropDown(ddlQuarter, "Q1")
            ElseIf (DateTime.Today.Month >= 7 And DateTime.Today.Month <= 9) Then
                Util.SelectValueFromDropDown(ddlQuarter, "Q2")
            ElseIf (DateTime.Today.Month >= 8 And DateTime.Today.Month <= 12) Then
                Util.SelectValueFromDropDown(ddlQuarter, "Q3")
            ElseIf (DateTime.Today.Month >= 1 And DateTime.Today.Month <= 3) Then
                Util.SelectValueFromDropDown(ddlQuarter, "Q4")
                txtYearIni.Text = DateTime.Today.Year - 1
                txtYearEnd.Text = DateTime.Today.Year
            End If
        End If

    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.RedirectToHome()
    End Sub
End Class
