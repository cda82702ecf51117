' Exports work by areas as an Excel attachment, built from hand-written HTML instead of a grid.
' Page_Load calls FillReport, which reads the same query-string parameters and maps the quarter to
' day-first start and end date strings. FillTable then fetches a DataSet from
' CAMS_REPORTS.CC_WorkByAreas. CreateTable turns the first table sideways, one HTML row per data
' column, appends a cell from the second table to each row, and places the markup in litWorkAreas.
Imports CAMS.CC_ApplicationException
Imports CAMS.CAMS_ADMIN
Imports System.Text

Public Class frmPrintWorkbyAreas
    Inherits CAMSBasePage

#Region "WebControlls"

    Protected WithEvents lblPrintDate As System.Web.UI.WebControls.Label
    Protected WithEvents lblUser As System.Web.UI.WebControls.Label
    Protected WithEvents lblQuarter As System.Web.UI.WebControls.Label
    Protected WithEvents lblYears As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Receives the complete table markup built by CreateTable.
    ''' </summary>
    Protected WithEvents litWorkAreas As System.Web.UI.WebControls.Literal

#End Region

#Region "Variables"
    Dim strDateFormat As String = "dd/MM/yyyy HH:mm"
#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region "Methods"

    ''' <summary>
    ''' The report is built first, then headers are set that make the browser save the output as
    ''' WorkByAreas.xls, so a failure in FillReport leaves those headers unset.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FillReport()
        Response.ContentType = "application/vnd.ms-excel"
        Response.Charset = ""
        Response.AppendHeader("content-disposition", "attachment; filename=WorkByAreas.xls")
        EnableViewState = False
    End Sub

    Private Sub FillReport()
        Dim usrLogged As EC_User = GetUserFromSession()
        Dim strQuarter As String = ""
        Dim strYearIni As String = ""
        Dim strYearEnd As String = ""
        Dim strQuarterIni As String
        Dim strQuarterEnd As String

        If (Not Request.QueryString("yearini") Is Nothing) Then strYearIni = Request.QueryString("yearini").Trim
        If (Not Request.QueryString("yearend") Is Nothing) Then strYearEnd = Request.QueryString("yearend").Trim
        If (Not Request.QueryString("quarter") Is Nothing) Then strQuarter = Request.QueryString("quarter").Trim

        If Not (usrLogged Is Nothing) Then _
            lblUser.Text = usrLogged.Name & " " & usrLogged.Surname

        'Report Date Time
        lblPrintDate.Text = Now.ToString(strDateFormat)
        lblYears.Text = Server.HtmlEncode(strYearIni & " - " & strYearEnd)

        ' An unrecognised quarter leaves both date strings Nothing. With yearini 2023 and yearend
        ' 2024, All yields 01/04/2023 to 31/03/2024 and the label April 23 - March 24.
        Select Case strQuarter
            Case "Q1"
                lblQuarter.Text = Server.HtmlEncode("Quarter 1: April " & strYearIni.Substring(2) & " -  June " & strYearIni.Substring(2))
                strQuarterIni = "01/04/" & strYearIni
                strQuarterEnd = "30/06/" & strYearIni
            Case "Q2"
                lblQuarter.Text = Server.HtmlEncode("Quarter 2: July " & strYearIni.Substring(2) & " -  September " & strYearIni.Substring(2))
                strQuarterIni = "01/07/" & strYearIni
                strQuarterEnd = "30/09/" & strYearIni
            Case "Q3"
                lblQuarter.Text = Server.HtmlEncode("Quarter 3: October " & strYearIni.Substring(2) & " -  December " & strYearIni.Substring(2))
                strQuarterIni = "01/10/" & strYearIni
                strQuarterEnd = "31/12/" & strYearIni
            Case "Q4"
                lblQuarter.Text = Server.HtmlEncode("Quarter 4: January " & strYearEnd.Substring(2) & " -  March " & strYearEnd.Substring(2))
                strQuarterIni = "01/01/" & strYearEnd
                strQuarterEnd = "31/03/" & strYearEnd
            Case "All"
                lblQuarter.Text = Server.HtmlEncode("All Quarters: April " & strYearIni.Substring(2) & " -  March " & strYearEnd.Substring(2))
                strQuarterIni = "01/04/" & strYearIni
                strQuarterEnd = "31/03/" & strYearEnd
        End Select

        FillTable(strQuarterIni, strQuarterEnd)

    End Sub

    Private Sub FillTable(ByVal prmDateIni As String, ByVal prmDateEnd As String)

        Dim dsResults As DataSet
        Dim oWorkByAreas As New CAMS_REPORTS.CC_WorkByAreas
        ' Any error from the query leaves dsResults as Nothing and goes on to the error page; the
        ' Finally block hands only loaded data to CreateTable.
        Try
            dsResults = oWorkByAreas.GetWorkbyAreas(prmDateIni, prmDateEnd)
        Catch ex As Exception
            dsResults = Nothing
            Throw
        Finally
            ' The Nothing check keeps CreateTable off the failure path, where it would have no
            ' DataSet to read.
            If Not dsResults Is Nothing Then CreateTable(dsResults)
        End Try

    End Sub

    ''' <summary>
    ''' Expects at least two tables, and the second must have at least one row with as many columns
    ''' as the first, or indexing throws. The output is transposed: a first table with 3 columns and
    ''' 5 rows gives 3 HTML rows of 6 cells each. No column names are written, only values.
    ''' </summary>
    Private Function CreateTable(ByVal dsResults As DataSet)

        Dim i As Integer
        Dim j As Integer

        Dim sbItems As StringBuilder = New StringBuilder

        sbItems.Append("<TABLE>")
        ' The outer loop walks columns, so each data column becomes one HTML row.
        For i = 0 To dsResults.Tables(0).Columns.Count - 1
            sbItems.Append("<TR>")
            ' The inner loop walks records, giving one cell per record. ToString turns a DBNull
            ' value into an empty cell.
            For j = 0 To dsResults.Tables(0).Rows.Count - 1
                sbItems.Append("<TD style='BORDER-RIGHT: black 1px solid; BORDER-TOP: black 1px solid; FONT-SIZE: 10px; BORDER-LEFT: black 1px solid; BORDER-BOTTOM: black 1px solid; FONT-FAMILY: Verdana, Arial'>" & dsResults.Tables(0).Rows(j).Item(i).ToString & "</TD>")
            Next
            ' The closing cell of each row takes the same column index from the first row of the
            ' second table.
            sbItems.Append("<TD style='BORDER-RIGHT: black 1px solid; BORDER-TOP: black 1px solid; FONT-SIZE: 10px; BORDER-LEFT: black 1px solid; BORDER-BOTTOM: black 1px solid; FONT-FAMILY: Verdana, Arial'>" & dsResults.Tables(1).Rows(0).Item(i).ToString & "</TD>")
            sbItems.Append("</TR>")
        Next
        sbItems.Append("</TABLE>")

        ' The whole table is assigned at once, replacing any text the Literal held.
        litWorkAreas.Text = sbItems.ToString
    End Function

#End Region

End Class
