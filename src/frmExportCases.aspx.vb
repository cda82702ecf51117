' Builds the case spreadsheet export screen: on first load it checks the session user's access
' group and redirects when the page is not allowed, then it marks the export item in the menu.
' Each request fills the status and quarter lists from the business layer and resets the year
' boxes and quarter to defaults taken from today's date, so LoadControls must run before
' DefaultControlValue. Client script limits the year boxes to digits and validates them on blur,
' and Cancel returns home.
Imports System.Text

Public Class frmExportCases
    Inherits CAMSBasePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents txtYearEnd As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkRemPerInfo As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkRemIDNumber As System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents txtYearIni As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlQuarter As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlStatus As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnExport As System.Web.UI.HtmlControls.HtmlInputButton
    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents mnuCams As Menu

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Not IsPostBack Then
            Dim u As CAMS_ADMIN.EC_User
            u = GetUserFromSession()
            If Not u Is Nothing Then
                ' The check runs only on the first load and only when a user is found in the
                ' session; with no user the page loads without a redirect.
                If Not HasAccessTo(GetControlID("frmExportCases.aspx"), u.AccessGroup) Then
                    RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "")
                End If
            End If
        End If
        mnuCams.CurrentGroup = Constants.MENU_SPREADSHEET_ID
        mnuCams.CurrentItem = Constants.MENU_SPREADSHEET_EXPORT_ID

        ' Runs on every request, postbacks included, so the lists are refilled and the defaults
        ' reapplied each time.
        LoadControls()
        DefaultControlValue()
        txtYearIni.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNO')")
        txtYearEnd.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNO')")
        'We have to be attached this event from here.
        txtYearIni.Attributes.Add("onblur", "ValidateYear()")
        txtYearEnd.Attributes.Add("onblur", "ValidateYear()")

        If Not IsPostBack Then
            'Change the title path of the title buttonbar frame.
            Dim sbScript As New StringBuilder

            ' Emitted only on the first load; it sets the path label in the parent window's first
            ' frame.
            sbScript.Append("<script language='Javascript'>")
            sbScript.Append("var pag = window.parent.frames(0);")
            sbScript.Append("pag.document.all.lblPath.innerHTML='Spreadsheet/Export'")
            sbScript.Append("</script>")
            Response.Write(sbScript.ToString)
        End If
    End Sub

    Private Sub LoadControls()
        Dim oCase As New CAMS_BL.CC_Case
        Dim ds As DataSet
        Try
            ds = oCase.GetDataForControls()
            If Not ds Is Nothing Then
                ' Status entries show STATUS text with IDSEQUENCE as the value, quarters use
                ' IDSEQUENCE for both, and "All" is passed as the extra entry text.
                Util.FillDropDownList(ds.Tables("STATUS").DefaultView, ddlStatus, "IDSEQUENCE", "STATUS", True, "All")
                Util.FillDropDownList(ds.Tables("QUARTERS").DefaultView, ddlQuarter, "IDSEQUENCE", "IDSEQUENCE", True, "All")
            End If
        Catch
            ' Rethrows the original exception unchanged; a Nothing dataset just leaves both lists
            ' unfilled.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Defaults the range to this year through next year, then picks the quarter from today's
    ''' month, counting April to June as Q1.
    ''' </summary>
    Private Sub DefaultControlValue()
        txtYearIni.Text = CStr(Date.Today.Year)
        txtYearEnd.Text = CStr(Date.Today.Year + 1)
        ' No quarter is selected when the list is empty.
        If ddlQuarter.Items.Count > 0 Then
            If Date.Today.Month >= 4 And Date.Today.Month <= 6 Then
                Util.SelectValueFromDropDown(ddlQuarter, "Q1")
            ElseIf Date.Today.Month >= 7 And Date.Today.Month <= 9 Then
                Util.SelectValueFromDropDown(ddlQuarter, "Q2")
            ElseIf Date.Today.Month >= 8 And Date.Today.Month <= 12 Then
                Util.SelectValueFromDropDown(ddlQuarter, "Q3")
            ElseIf Date.Today.Month >= 1 And Date.Today.Month <= 3 Then
                ' January to March is Q4 of the range that began last year, so in February of year
                ' Y the boxes become Y-1 and Y.
                Util.SelectValueFromDropDown(ddlQuarter, "Q4")
                txtYearIni.Text = Date.Today.Year - 1
                txtYearEnd.Text = Date.Today.Year
            End If
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        RedirectToHome()
    End Sub

End Class
