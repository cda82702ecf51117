' Home page that shows case counts by status and the result of the last case status change
' process. Each load marks Home as the current menu entry and fills total counts per status for
' the user's access group. For the HA and TA groups only, it also fills the signed-in user's own
' counts. It then reports the last batch run from CC_Case.GetBatchInf. On first load only, it
' writes a script that sets the header path label to Home, and its button redirects to the All
' Cases search page.
Imports System.Text
Imports CAMS_ADMIN
Imports CAMS_BL

Public Class frmHome
	Inherits CAMSBasePage

	''' <summary>
	''' Short date for the fallback message and date with 24-hour time for the batch timestamp; both
	''' put the day before the month.
	''' </summary>
	Dim strDateFormat As String = "dd/MM/yyyy"
	Dim strDateFormat2 As String = "dd/MM/yyyy HH:mm"

#Region " Privates "
#End Region

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub
#End Region


#Region " Controls "

	Protected WithEvents pnlCaseSumm As System.Web.UI.WebControls.Panel
	Protected WithEvents pnlMyWorkingCases As System.Web.UI.WebControls.Panel
	Protected WithEvents lblTotNormal As System.Web.UI.WebControls.Label
	Protected WithEvents lblTotAtt As System.Web.UI.WebControls.Label
	Protected WithEvents lblTotImAtt As System.Web.UI.WebControls.Label
	Protected WithEvents lblTotClosed As System.Web.UI.WebControls.Label
	Protected WithEvents lblTotCanc As System.Web.UI.WebControls.Label
	Protected WithEvents lblAGNormal As System.Web.UI.WebControls.Label
	Protected WithEvents lblAGAtt As System.Web.UI.WebControls.Label
	Protected WithEvents lblAGImAtt As System.Web.UI.WebControls.Label
	Protected WithEvents lblTitleCS As System.Web.UI.WebControls.Label
	Protected WithEvents lblTitleMyWC As System.Web.UI.WebControls.Label
	Protected WithEvents btnSCases As System.Web.UI.WebControls.Button
	Protected WithEvents Image1 As System.Web.UI.WebControls.Image
	Protected WithEvents Image2 As System.Web.UI.WebControls.Image
	Protected WithEvents Image3 As System.Web.UI.WebControls.Image
	Protected WithEvents Image4 As System.Web.UI.WebControls.Image
	Protected WithEvents Image5 As System.Web.UI.WebControls.Image
	Protected WithEvents Image6 As System.Web.UI.WebControls.Image
	Protected WithEvents Image7 As System.Web.UI.WebControls.Image
	Protected WithEvents Image8 As System.Web.UI.WebControls.Image
	Protected WithEvents lblMessage As System.Web.UI.WebControls.Label
	Protected WithEvents mnuCams As Menu

#End Region

#Region "Events"

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim ds As DataSet
		Dim oCase As CAMS_BL.CC_Case
		Dim objUser As CAMS_ADMIN.EC_User
		Dim lastBatchTime As DateTime
		Dim sTime As String

		' Group and item are both the Home ID, since Home has no sub-options in ApplicationMenu.
		mnuCams.CurrentGroup = Constants.MENU_HOME_ID
		mnuCams.CurrentItem = Constants.MENU_HOME_ID
		oCase = New CAMS_BL.CC_Case

		objUser = GetUserFromSession()
		' Without a session user no counts are set and the labels keep whatever the markup gives
		' them.
		If Not objUser Is Nothing Then
			' Users outside the HA and TA groups have the personal panel and its title hidden; HA
			' and TA users get counts filtered by their UserID.
			If (objUser.AccessGroup <> Constants.CONST_ACCESSGROUP_HA) And (objUser.AccessGroup <> Constants.CONST_ACCESSGROUP_TA) Then
				lblTitleMyWC.Visible = False
				pnlMyWorkingCases.Visible = False
			Else
				lblAGNormal.Text = oCase.GetNumberCases(objUser.AccessGroup, Constants.CONST_CASESTATUS_NORMAL, objUser.UserID).ToString
				lblAGAtt.Text = oCase.GetNumberCases(objUser.AccessGroup, Constants.CONST_CASESTATUS_ATTENTION, objUser.UserID).ToString
				lblAGImAtt.Text = oCase.GetNumberCases(objUser.AccessGroup, Constants.CONST_CASESTATUS_IMMATTENTION, objUser.UserID).ToString
			End If
			' These calls pass 0 where the personal counts pass UserID; both are scoped by the
			' user's access group.
			lblTotNormal.Text = oCase.GetNumberCases(objUser.AccessGroup, Constants.CONST_CASESTATUS_NORMAL, 0).ToString
			lblTotAtt.Text = oCase.GetNumberCases(objUser.AccessGroup, Constants.CONST_CASESTATUS_ATTENTION, 0).ToString
			lblTotImAtt.Text = oCase.GetNumberCases(objUser.AccessGroup, Constants.CONST_CASESTATUS_IMMATTENTION, 0).ToString
			lblTotCanc.Text = oCase.GetNumberCases(objUser.AccessGroup, Constants.CONST_CASESTATUS_CANCELLED, 0).ToString
			lblTotClosed.Text = oCase.GetNumberCases(objUser.AccessGroup, Constants.CONST_CASESTATUS_CLOSED, 0).ToString
		End If

		' Row 0 of the first table is read as the last run, with column 0 a timestamp and column 1
		' the number of cases changed; a Nothing result leaves lblMessage unchanged.
		ds = oCase.GetBatchInf()

		If Not ds Is Nothing Then
			If ds.Tables(0).Rows.Count <> 0 Then
				lblMessage.CssClass = "PAGE_CONTROL_TEXT"
				sTime = ""
				lastBatchTime = Convert.ToDateTime(ds.Tables(0).Rows(0).Item(0))
				sTime = lastBatchTime.ToString(strDateFormat2)
				lblMessage.Text = "Case status change process run on: " + sTime + " - " + ds.Tables(0).Rows(0).Item(1).ToString + " Cases had their status changed."
			Else
				lblMessage.CssClass = "PAGE_ERROR_MSG"
				lblMessage.Text = "Case status change process run on : " + Date.Today.ToString(strDateFormat) + ". The process did not run as scheduled, please contact your IT support."
			End If
		End If

		' Written only on the first request so postbacks do not repeat it; the script looks in the
		' parent window's first frame and sets its lblPath element, the name of the label
		' frmHeader declares, only if that element exists.
		If IsPostBack = False Then
			Dim js As StringBuilder = New StringBuilder()
			js.Append("<script language='Javascript'>")
			js.Append("var pag = window.parent.frames(0);")
			js.Append("if(pag.document.all.lblPath!=null)pag.document.all.lblPath.innerHTML='Home';")
			js.Append("</script>")
			Response.Write(js.ToString())
		End If
	End Sub

	Private Sub btnSCases_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSCases.Click
		Dim strPath As String = ApplicationPath
		Dim strURL As String

		' Joins with exactly one slash, e.g. "/app" and "/app/" both give
		' "/app/Search/frmAllCases.aspx".
		If strPath.EndsWith("/") Then
			strURL = strPath & "Search/frmAllCases.aspx"
		Else
			strURL = strPath & "/Search/frmAllCases.aspx"
		End If

		' True ends the current response after the redirect, so nothing after this call runs.
		Response.Redirect(strURL, True)
	End Sub

#End Region

End Class
