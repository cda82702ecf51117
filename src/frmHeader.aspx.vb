Public Class frmHeader
	Inherits CAMSBasePage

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

	Protected WithEvents imgLogo As System.Web.UI.WebControls.Image
	Protected WithEvents lblUserName As System.Web.UI.WebControls.Label
	''' <summary>
	''' frmHome sets this label's text through the parent frame on its first load.
	''' </summary>
	Protected WithEvents lblPath As System.Web.UI.WebControls.Label
	Protected WithEvents imgHome As System.Web.UI.WebControls.Image

#End Region

#Region " Events "

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim objUser As CAMS_ADMIN.EC_User

		imgLogo.ImageUrl = System.Configuration.ConfigurationSettings.AppSettings("LogoPath")
		' A user must already be in session. Name and Surname are read with no Nothing check.
		objUser = GetUserFromSession()
		' Space(3) adds three trailing spaces after the name.
		lblUserName.Text = objUser.Name + " " + objUser.Surname + Space(3)
		imgHome.ImageUrl = "./images/icono_home.gif"

	End Sub

#End Region

End Class
