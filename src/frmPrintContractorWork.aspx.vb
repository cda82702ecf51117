Imports CAMS_BL
Imports CAMS_ADMIN
Imports CAMS_REPORTS


''' <summary>
''' Quarterly summary for the one contractor given by the id query value, downloaded as
''' QuarterlySummaryReport.xls.
''' </summary>
Public Class frmPrintContractorWork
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
        FillReport()
        Response.ContentType = "application/vnd.ms-excel"
        Response.Charset = ""
        Response.AppendHeader("content-disposition", "attachment; filename=QuarterlySummaryReport.xls")
        Me.EnableViewState = False
    End Sub

#End Region

    Private Sub FillReport()
        Dim dsReport As DataSet
        Dim objContractorEC As EC_Contractor
        Dim oUser As EC_User = GetUserFromSession()
        Dim objContractor As New CC_Contractor
        Dim strIdContractor As String = ""
        Dim objCAMSWork As New CC_ContractorWork

        Try
            If Not Request.QueryString("id") Is Nothing Then strIdContractor = Request.QueryString("id").Trim()
            If Not oUser Is Nothing Then lblUser.Text = oUser.Name & " " & oUser.Surname
            ' id must be an integer string. A non-numeric value makes CInt throw, and the Catch
            ' then binds the repeater to Nothing. With no id, nothing is looked up.
            If Not strIdContractor.Trim.Equals(String.Empty) Then
                objContractorEC = objContractor.GetContractorByID(CInt(strIdContractor))
                dsReport = objCAMSWork.GetContractorWorkLoadPerStage(CInt(strIdContractor))
            End If
            If Not objContractorEC Is Nothing Then
                lblContractor.Text = objContractorEC.CompanyName
            End If
            ' The print date is set last inside Try, so it stays blank when any earlier step
            ' throws.
            lblPrintDate.Text = Now.ToString(strDateFormat)
        Catch ex As Exception
            dsReport = Nothing
        Finally
            ' Binding sits in Finally so the repeater is bound on every path. When there is no
            ' data it renders no items.
            rpWorkloadPerStage.DataSource = dsReport
            rpWorkloadPerStage.DataBind()
        End Try

    End Sub
End Class
