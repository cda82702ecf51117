' Builds the all-cases search results as an Excel download. FillReport reads the search parameters
' stored in session under "AllCasesParams" and shows the printing user and time. It either echoes
' the filter values or hides them, then runs the case search and binds the results grid. Page_Load
' sets the response headers after FillReport, so the rendered HTML of the page becomes the saved
' CaseList.xls file. dgResults_ItemDataBound rewrites the first cell of each data row as the grid
' binds.
Imports System.Web.UI.WebControls

Public Class frmPrintAllCases
    Inherits CAMSBasePage

    ''' <summary>
    ''' Day/month/year with 24-hour time, used only for the print date label.
    ''' </summary>
    Dim strDateFormat As String = "dd/MM/yyyy HH:mm"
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

    Protected WithEvents lblPrintDate As System.Web.UI.WebControls.Label
    Protected WithEvents lblUser As System.Web.UI.WebControls.Label
    Protected WithEvents dgResults As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblStatusText As System.Web.UI.WebControls.Label
    Protected WithEvents lblStatus As System.Web.UI.WebControls.Label
    Protected WithEvents lblCaseID As System.Web.UI.WebControls.Label
    Protected WithEvents lblRefNumLabel As System.Web.UI.WebControls.Label
    Protected WithEvents lblRefNumText As System.Web.UI.WebControls.Label
    Protected WithEvents lblGTLabel As System.Web.UI.WebControls.Label
    Protected WithEvents lblGTText As System.Web.UI.WebControls.Label
    Protected WithEvents lblSurname As System.Web.UI.WebControls.Label
    Protected WithEvents lblAddress As System.Web.UI.WebControls.Label
    Protected WithEvents lblPostcode As System.Web.UI.WebControls.Label
    Protected WithEvents lblGO As System.Web.UI.WebControls.Label
    Protected WithEvents lblStage As System.Web.UI.WebControls.Label
    Protected WithEvents lblHA As System.Web.UI.WebControls.Label
    Protected WithEvents lblTALabel As System.Web.UI.WebControls.Label
    Protected WithEvents lblContractorLabel As System.Web.UI.WebControls.Label
    Protected WithEvents lblParameters As System.Web.UI.WebControls.Label
    Protected WithEvents lblSurnameLabel As System.Web.UI.WebControls.Label
    Protected WithEvents lblAddressLabel As System.Web.UI.WebControls.Label
    Protected WithEvents lblPostcodeLabel As System.Web.UI.WebControls.Label
    Protected WithEvents lblStatusLabel As System.Web.UI.WebControls.Label
    Protected WithEvents lblGOLabel As System.Web.UI.WebControls.Label
    Protected WithEvents lblStageLabel As System.Web.UI.WebControls.Label
    Protected WithEvents lblHALabel As System.Web.UI.WebControls.Label
    Protected WithEvents lblTA As System.Web.UI.WebControls.Label
    Protected WithEvents lblContractor As System.Web.UI.WebControls.Label
    Protected WithEvents lblCaseidLabel As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' These five rows wrap the parameter labels and are hidden together with them by
    ''' HideParameters.
    ''' </summary>
    Protected WithEvents rowParams1 As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents rowParams2 As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents rowParams3 As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents rowParams4 As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents rowParams5 As System.Web.UI.HtmlControls.HtmlTableRow


    ''' <summary>
    ''' There is no IsPostBack check, so every request rebuilds and exports the report. The headers
    ''' are set after FillReport but still apply, because output is only sent when the page renders.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FillReport()
        Response.ContentType = "application/vnd.ms-excel"
        ' An empty charset leaves the charset parameter off the Content-Type header.
        Response.Charset = ""

        ' The attachment disposition makes the browser offer the rendered page as a download named
        ' CaseList.xls instead of showing it.
        Response.AppendHeader("content-disposition", "attachment; filename=CaseList.xls")

        ' This is set before rendering, so no control view state is saved into the exported
        ' output.
        Me.EnableViewState = False

    End Sub

    ''' <summary>
    ''' Called only when the query string has filters=no. It hides every parameter row and each
    ''' caption/value label pair, leaving the user, print date and grid.
    ''' </summary>
    Private Sub HideParameters()
        rowParams1.Visible = False
        rowParams2.Visible = False
        rowParams3.Visible = False
        rowParams4.Visible = False
        rowParams5.Visible = False
        lblParameters.Visible = False
        lblCaseidLabel.Visible = False
        lblCaseID.Visible = False
        lblRefNumLabel.Visible = False
        lblRefNumText.Visible = False
        lblGTLabel.Visible = False
        lblGTText.Visible = False
        lblSurnameLabel.Visible = False
        lblSurname.Visible = False
        lblAddressLabel.Visible = False
        lblAddress.Visible = False
        lblPostcodeLabel.Visible = False
        lblPostcode.Visible = False
        lblStatusLabel.Visible = False
        lblStatusText.Visible = False
        lblGOLabel.Visible = False
        lblGO.Visible = False
        lblStageLabel.Visible = False
        lblStage.Visible = False
        lblHALabel.Visible = False
        lblHA.Visible = False
        lblTALabel.Visible = False
        lblTA.Visible = False
        lblContractorLabel.Visible = False
        lblContractor.Visible = False
    End Sub

    ''' <summary>
    ''' If the parameters are Nothing, the labels keep their markup text. Each value is HTML-encoded
    ''' before it goes into a label.
    ''' </summary>
    Private Sub FillParametersLabels(ByVal oParams As AllCasesParameters)
        If (oParams Is Nothing = False) Then
            With oParams
                lblCaseID.Text = Server.HtmlEncode(.CaseId)
                ' Only the exact value "Y" switches to the "Sim." caption. Any other value,
                ' including Nothing, gives the plain caption.
                If (.SimRefNum = "Y") Then
                    lblRefNumLabel.Text = "Sim. Ref. Num"

                Else
                    lblRefNumLabel.Text = "Ref. Num"
                End If
                lblRefNumText.Text = Server.HtmlEncode(.RefNum)
                If (.SimGT = "Y") Then
                    lblGTLabel.Text = "Sim. Grant Type"
                Else
                    lblGTLabel.Text = "Grant Type"
                End If
                lblGTText.Text = Server.HtmlEncode(.GTLabel)
                lblSurname.Text = Server.HtmlEncode(.Surname)
                lblAddress.Text = Server.HtmlEncode(.Address)
                lblPostcode.Text = Server.HtmlEncode(.Postcode)

                lblStatusText.Text = Server.HtmlEncode(.StatusLabel)

                lblGO.Text = Server.HtmlEncode(.GOLabel)

                lblStage.Text = Server.HtmlEncode(.StageLabel)


                lblHA.Text = Server.HtmlEncode(.HALabel)
                lblTA.Text = Server.HtmlEncode(.TALabel)


                lblContractor.Text = Server.HtmlEncode(.ContractorLabel)

            End With
        End If
    End Sub
    ''' <summary>
    ''' If the session entry is missing, allcaseparams is Nothing. No parameters are echoed,
    ''' lblStatus stays unset, and the grid is never bound. CType throws if the session holds an
    ''' object of another type.
    ''' </summary>
    Private Sub FillReport()
        Dim oCases As DataSet
        Dim cases As New CAMS_BL.CC_Case
        Dim allcaseparams As AllCasesParameters
        Dim oUser As CAMS_ADMIN.EC_User = GetUserFromSession()
        'fill params from session
        allcaseparams = CType(Session("AllCasesParams"), AllCasesParameters)

        'fill user name and print date
        If Not oUser Is Nothing Then
            lblUser.Text = Server.HtmlEncode(oUser.Name & " " & oUser.Surname)
        End If

        lblPrintDate.Text = Now.ToString(strDateFormat)

        ' The Equals comparison is exact and case-sensitive. For example, filters=No, or no
        ' filters key at all, still fills the labels; only filters=no hides them.
        If (Not Request.QueryString("filters") Is Nothing) Then


            If (Request.QueryString("filters").Equals("no")) Then
                HideParameters()

            Else
                FillParametersLabels(allcaseparams)
            End If
        Else
            FillParametersLabels(allcaseparams)
        End If

        ' Unlike the labels above, the search and the status text both depend on the parameters
        ' being present.
        If (Not allcaseparams Is Nothing) Then

            'check for status
            If (allcaseparams.Status = "N") Then
                lblStatus.Text = "Normal"
            ElseIf (allcaseparams.Status = "A") Then
                lblStatus.Text = "Attention"
            ElseIf (allcaseparams.Status = "IA") Then
                lblStatus.Text = "Immediate Attention"
            Else
                lblStatus.Text = "All"
            End If
            ' If GetCases throws, the grid is still bound in Finally, but to Nothing, and the
            ' error goes on to the error page.
            Try
                With allcaseparams
                    ' The search receives every stored filter in this fixed order, so the argument
                    ' order must match GetCases exactly.
                    oCases = cases.GetCases(0, 0, .IsFromMyCases, .CaseId, .RefNum, .SimRefNum, .GT, .SimGT, .Surname, .Address, .Postcode, .Status, .GO, .Stage, .HA, .TA, .Contractor)

                End With
            Catch ex As Exception
                oCases = Nothing
                Throw
            Finally
                dgResults.DataSource = oCases
                dgResults.DataBind()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' This runs once per grid item. Header items are skipped, and items without a DataRowView,
    ''' such as a footer, fail the Nothing check and are left alone.
    ''' </summary>
    Private Sub dgResults_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgResults.ItemDataBound
        Dim drw As DataRowView
        If Not e.Item.ItemType = ListItemType.Header Then
            drw = e.Item.DataItem
            If Not drw Is Nothing Then
                'CASEID
                e.Item.Cells(0).Text = "&nbsp;" & drw("CASEID")

            End If
        End If
    End Sub

End Class
