Imports CAMS_BL
Imports System.Web.UI.WebControls

Public Class frmPrintWorkOffline
    Inherits CAMSBasePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents dgResults As System.Web.UI.WebControls.DataGrid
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
        Dim usr As CAMS_ADMIN.EC_User = Me.GetUserFromSession()
        FillReport()
        Response.ContentType = "application/vnd.ms-excel"
        Response.Charset = ""
        Dim fileName As String = "WorkOffline_" & Today.Day & Today.Month & Today.Year & "_" & usr.Abbreviation
        Response.AppendHeader("content-disposition", "attachment; filename=" & fileName & ".xls")
        Me.EnableViewState = False
    End Sub
    Private Sub FillReport()
        Dim resultsDs As DataSet
        Dim caseObj As New CC_Case
        Dim usr As CAMS_ADMIN.EC_User = Me.GetUserFromSession()
        Try
            resultsDs = caseObj.GetWorkOffline(usr.UserID, usr.AccessGroup)
        Catch ex As Exception
            resultsDs = Nothing
            Throw
        Finally
            Me.dgResults.DataSource = resultsDs
            Me.dgResults.DataBind()
        End Try


    End Sub

    Private Sub dgResults_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgResults.ItemDataBound
        Dim item As DataRowView

        If (e.Item.ItemType <> ListItemType.Header) Then
            item = e.Item.DataItem
            If Not item Is Nothing Then
                e.Item.Cells(0).Text = "&nbsp;" & item("CASEID")
            End If

        End If

    End Sub

End Class
