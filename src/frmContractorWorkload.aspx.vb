Imports CAMS_ADMIN
Imports System.Text

''' <summary>
''' Report page for contractor workload; it only checks access, highlights the menu and shows its
''' path.
''' </summary>
Public Class frmContractorWorkload
    Inherits CAMSBasePage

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
                If Not Me.HasAccessTo(Me.GetControlID("frmContractorWorkload.aspx"), User.AccessGroup) Then
                    Me.RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "")
                End If
            End If
        End If

        mnuCams.CurrentGroup = Constants.MENU_REPORTS_ID
        ' The same menu entry is highlighted by the other contractor report pages.
        mnuCams.CurrentItem = Constants.MENU_REPORTS_CONTRACTOR_ID
        ' The path is written only on the first request.
        If Not IsPostBack Then
            Dim sb As New StringBuilder
            sb.Append("<script language='Javascript'>")
            ' Writes the path into the first frame of the parent window; it needs that frameset.
            sb.Append("var pag = window.parent.frames(0);")
            sb.Append("pag.document.all.lblPath.innerHTML='Reports/Contractor Workload'")
            sb.Append("</script>")
            Response.Write(sb.ToString)
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.RedirectToHome()
    End Sub
End Class
