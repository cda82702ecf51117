Imports CAMS_BL
Imports CAMS_ADMIN
Imports CAMS_REPORTS
Imports System.Web.UI.WebControls

''' <summary>
''' Print page listing the workload of every contractor, downloaded as ContractorWorkload.xls.
''' </summary>
Public Class frmPrintContractorWorkload
    Inherits CAMSBasePage


#Region "Properties"

    Dim strDateFormat As String = "dd/MM/yyyy HH:mm"

#End Region

#Region "Event Handlers"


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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim oUser As EC_User = GetUserFromSession()

        If Not oUser Is Nothing Then lblUser.Text = oUser.Name & " " & oUser.Surname

        ' The user and print date are set before the grid is bound.
        lblPrintDate.Text = Now.ToString(strDateFormat)
        FillReport()
        Response.ContentType = "application/vnd.ms-excel"
        Response.Charset = ""
        Response.AppendHeader("content-disposition", "attachment; filename=ContractorWorkload.xls")
        Me.EnableViewState = False
    End Sub

    Private Sub FillReport()

        Dim dsWork As DataSet

        Dim objContractorWork As New CC_ContractorWork

        Try
            dsWork = objContractorWork.GetContractorWorkLoad()


        Catch ex As Exception
            dsWork = Nothing
            Throw
        Finally
            ' The grid is bound in Finally once the data has loaded; a failure goes on to the error
            ' page. The totals are read from the first row of the second table.
            If Not dsWork Is Nothing Then
                dgContractors.DataSource = dsWork
                dgContractors.DataBind()
                lblTotSL21.Text = dsWork.Tables(1).Rows(0)("TOTSL21").ToString
                tblTotOs.Text = dsWork.Tables(1).Rows(0)("TOTOS").ToString
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Cell 3 shows TOTAL as a percentage. For example, 1234.5 gives "1,234.50%" and 0.5 gives
    ''' ".50%". Rows without a DataRowView are left as they are.
    ''' </summary>
    Private Sub dgContractors_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgContractors.ItemDataBound
        Dim item As DataRowView = CType(e.Item.DataItem, DataRowView)
        If (e.Item.ItemType <> ListItemType.Header) Then
            If (Not (item) Is Nothing) Then
                e.Item.Cells(3).Text = Format(item("TOTAL"), "#,###.00") & "%"
            End If
        End If
    End Sub

#End Region


End Class
