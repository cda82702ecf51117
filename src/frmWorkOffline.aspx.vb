Imports CAMS_BL
Imports VBIDE = Microsoft.Vbe.Interop
Imports Microsoft.Office.Interop.Excel
Imports vb = Microsoft.VisualBasic

Public Class frmWorkOffline
    Inherits CAMSBasePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    Protected WithEvents btnGenerate As System.Web.UI.WebControls.Button
    Protected WithEvents mnuCams As CAMS.Menu

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Dim sRootExcelFile As String

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            Dim usr As CAMS_ADMIN.EC_User = Me.GetUserFromSession()
            If Not usr Is Nothing Then
                If Not Me.HasAccessTo(Me.GetControlID("frmWorkOffline.aspx"), usr.AccessGroup) Then
                    Me.RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "")
                End If
            End If
        End If

        Me.mnuCams.CurrentGroup = Constants.MENU_SPREADSHEET_ID
        Me.mnuCams.CurrentItem = Constants.MENU_SPREADSHEET_WOFFLINE_ID
        If Not IsPostBack Then

            Dim sb As New System.Text.StringBuilder
            sb.Append("<script language='Javascript'>")
            sb.Append("var pag = window.parent.frames(0);")
            sb.Append("pag.document.all.lblPath.innerHTML='Spreadsheet/Work Offline'")
            sb.Append("<" & "/" & "script>")
            Response.Write(sb.ToString)

        End If

    End Sub
End Class
