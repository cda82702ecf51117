''' <summary>
''' This page only sets the menu highlight.
''' </summary>
Public Class frmContractorWork
    Inherits CAMSBasePage

    Protected WithEvents mnuCams As Global.CAMS.Menu

#Region " Web Form Designer Generated Code "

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
        ' The Contractor menu item is shared with the workload and stage pages.
        Me.mnuCams.CurrentGroup = Constants.MENU_REPORTS_ID
        mnuCams.CurrentItem = Constants.MENU_REPORTS_CONTRACTOR_ID
    End Sub

    Protected Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.RedirectToHome()
    End Sub
End Class
