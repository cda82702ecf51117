Imports CAMS_ADMIN
Imports System.Text

Public Class frmContractorStage
    Inherits CAMSBasePage

    Protected WithEvents ddlContractor As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents btnExport As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents mnuCams As Global.CAMS.Menu

#Region "Web Form Designer Generated Code"

    'Llamada exigida por el Diseñador de Web Forms de ASP.NET.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'Declaración de marcador de posición requerida por el Diseñador de Web Forms.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: el Diseñador de Web Forms de ASP.NET requiere esta llamada de método
        'No la modifique con el editor de código.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'si la pagina se esta llamando por primera vez, se redirecciona a pag. 
        'de acuerdo con el usuario logeado
        If Not Page.IsPostBack Then

            Dim User As EC_User = Me.GetUserFromSession

            If Not User Is Nothing Then
                ' A user whose access group lacks this page is sent to the access-denied message.
                If Not Me.HasAccessTo(Me.GetControlID("frmContractorStage.aspx"), User.AccessGroup) Then
                    Me.RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "")
                End If
            End If
        End If

        mnuCams.CurrentGroup = Constants.MENU_REPORTS_ID
        ' The Contractor menu item is shared with the other contractor report pages.
        mnuCams.CurrentItem = Constants.MENU_REPORTS_CONTRACTOR_ID
        If Not Page.IsPostBack Then
            Me.LoadControls()
        End If
        If Not IsPostBack Then
            Dim sb As New StringBuilder
            sb.Append("<script language='Javascript'>")
            ' Writes the path into the first frame of the parent window; it needs that frameset.
            sb.Append("var pag = window.parent.frames(0);")
            sb.Append("pag.document.all.lblPath.innerHTML='Reports/Stage Analysis'")
            sb.Append("</script>")
            Response.Write(sb.ToString)
        End If
    End Sub

    Private Sub LoadControls()
        Dim oContractor As New CAMS_BL.CC_Contractor
        Dim ds As DataSet

        Try
            ' The contractor list is loaded only on the first request.
            ds = oContractor.GetContractors(0, 0)
            If Not ds Is Nothing Then
                ' The "Select..." item has an empty value, so no contractor is chosen at first.
                ' Each item's value is its CONTRACTORID and its text is its COMPANYNAME.
                Util.FillDropDownList(ds.Tables(0).DefaultView, Me.ddlContractor, "CONTRACTORID", "COMPANYNAME", True, New System.Web.UI.WebControls.ListItem("Select...", ""))
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.RedirectToHome()
    End Sub
End Class
