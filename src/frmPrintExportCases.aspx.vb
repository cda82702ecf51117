Imports CAMS_BL
Imports System.Web.UI.WebControls

''' <summary>
''' Builds a spreadsheet download of cases selected by query-string parameters. Page_Load shows the
''' parameters in labels and calls GetExportCases, which turns the quarter and years into a date
''' range, fetches the cases and binds the grid. Page_Load then sets response headers so the
''' rendered HTML is saved as an .xls attachment. ItemDataBound fires during that binding and, with
''' the column hiding in GetExportCases, drops the case ID cells unless remid is "false" and drops
''' columns 1–7 when perinfo is "true". Every key read here must be present, because calling
''' ToString on a missing query value throws.
''' </summary>
Public Class frmPrintExportCases
    Inherits System.Web.UI.Page
    Dim strDateFormat As String = "dd/MM/yyyy"

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents lblYearIni As System.Web.UI.WebControls.Label
    Protected WithEvents lblYearEnd As System.Web.UI.WebControls.Label
    Protected WithEvents lblQuarter As System.Web.UI.WebControls.Label
    Protected WithEvents lblStatus As System.Web.UI.WebControls.Label
    Protected WithEvents lblDatetime As System.Web.UI.WebControls.Label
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

        ' Shows the server's local time at which the export was generated.
        Me.lblDatetime.Text = Now.ToString

        ' Encoding stops query text from being rendered as markup inside the labels.
        Me.lblYearIni.Text = Server.HtmlEncode(Request.QueryString("yearini").ToString)
        Me.lblYearEnd.Text = Server.HtmlEncode(Request.QueryString("yearend").ToString)
        Me.lblStatus.Text = Server.HtmlEncode(Request.QueryString("status").ToString)
        Me.lblQuarter.Text = Server.HtmlEncode(Request.QueryString("quarter").ToString)

        GetExportCases()

        ' These headers are set after binding, so the grid's HTML is the body that Excel opens.
        Response.ContentType = "application/vnd.ms-excel"
        Response.Charset = ""

        Response.AppendHeader("content-disposition", "attachment; filename=ExportCases.xls")

        ' Keeps view state out of the downloaded file.
        Me.EnableViewState = False


    End Sub


    Private Sub GetExportCases()
        Dim ExportCases As DataSet
        Dim cc As New CC_Case
        Dim DateIni, DateEnd As String

        ' Quarters follow an April-start year: Q1–Q3 fall in yearini and Q4 (Jan–Mar) in yearend.
        ' Any other value spans the whole year, so yearini=2020 and yearend=2021 give 01/04/2020
        ' to 31/03/2021. Dates are dd/MM/yyyy strings.
        If Request.QueryString("quarter").ToString = "Q1" Then
            DateIni = "01/04/" + Request.QueryString("yearini").ToString
            DateEnd = "30/06/" + Request.QueryString("yearini").ToString
        ElseIf Request.QueryString("quarter").ToString = "Q2" Then
            DateIni = "01/07/" + Request.QueryString("yearini").ToString
            DateEnd = "30/09/" + Request.QueryString("yearini").ToString
        ElseIf Request.QueryString("quarter").ToString = "Q3" Then
            DateIni = "01/10/" + Request.QueryString("yearini").ToString
            DateEnd = "31/12/" + Request.QueryString("yearini").ToString
        ElseIf Request.QueryString("quarter").ToString = "Q4" Then
            DateIni = "01/01/" + Request.QueryString("yearend").ToString
            DateEnd = "31/03/" + Request.QueryString("yearend").ToString
        Else
            DateIni = "01/04/" + Request.QueryString("yearini").ToString
            DateEnd = "31/03/" + Request.QueryString("yearend").ToString
        End If


        Try
            ExportCases = cc.GetCasestoExport(DateIni, DateEnd, Request.QueryString("status"))

        Catch ex As Exception
            ExportCases = Nothing
            ' The exception is rethrown, but the Finally block still runs first and binds a null
            ' source.
            Throw
        Finally
            dgResults.DataSource = ExportCases
            dgResults.DataBind()
            If Request.QueryString("remid").ToString = "true" Then
                dgResults.Columns(0).Visible = False
            End If
            If Request.QueryString("perinfo").ToString = "true" Then
                Dim i As Integer
                ' Steps through 1, 3, 5 and 7, so only the odd columns are hidden here.
                ' ItemDataBound hides every cell from 1 to 7.
                For i = 1 To 7 Step 2
                    dgResults.Columns(i).Visible = False
                Next
            End If


        End Try

    End Sub

    Private Sub dgResults_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgResults.ItemDataBound
        ' DataItem is Nothing for non-data rows such as the header, hence the null check below.
        Dim item As DataRowView = e.Item.DataItem

        If Request.QueryString("remid").ToString = "false" Then
            If (e.Item.ItemType <> ListItemType.Header) Then
                If Not item Is Nothing Then
                    e.Item.Cells(0).Text = "&nbsp;" & item("CaseID")
                End If
            End If

        Else
            ' Any remid value other than "false" hides cell 0 in every row, the header included.
            e.Item.Cells(0).Visible = False
        End If

        If Request.QueryString("perinfo").ToString = "true" Then
            e.Item.Cells(1).Visible = False
            e.Item.Cells(2).Visible = False
            e.Item.Cells(3).Visible = False
            e.Item.Cells(4).Visible = False
            e.Item.Cells(5).Visible = False
            e.Item.Cells(6).Visible = False
            e.Item.Cells(7).Visible = False
        End If

    End Sub

End Class
