' Builds a downloadable spreadsheet report of targets met for a quarter chosen in the query
' string. Page_Load calls FillReport, which reads yearini, yearend and quarter, fills the header
' labels and turns the quarter into a day-first start and end date string. Those two strings feed
' FillAppTargets and FillCOMPTargets, which query CAMS_REPORTS.CC_TargetsMet and bind one grid
' each. The ItemDataBound handlers then rewrite the fifth cell of each data row as a percentage,
' and Page_Load finally marks the response as an Excel attachment.
Imports CAMS.CC_ApplicationException
Imports CAMS.CAMS_ADMIN

Public Class frmPrintTargetsMet
    Inherits CAMSBasePage

#Region "WebControlls"

    Protected WithEvents lblPrintDate As System.Web.UI.WebControls.Label
    Protected WithEvents lblUser As System.Web.UI.WebControls.Label
    Protected WithEvents lblQuarter As System.Web.UI.WebControls.Label
    Protected WithEvents lblYears As System.Web.UI.WebControls.Label
    Protected WithEvents dgApp As System.Web.UI.WebControls.DataGrid
    Protected WithEvents dgCOMP As System.Web.UI.WebControls.DataGrid

#End Region

#Region "Variables"
    ''' <summary>
    ''' Day-first, 24-hour format used only for the print timestamp.
    ''' </summary>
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
    ''' FillReport runs before the headers are set, so if it throws, the Excel headers are never
    ''' added.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FillReport()
        ' The rendered HTML is sent as an attachment named TargetsMetNotMet.xls; an empty Charset
        ' keeps a charset parameter out of the Content-Type header.
        Response.ContentType = "application/vnd.ms-excel"
        Response.Charset = ""
        Response.AppendHeader("content-disposition", "attachment; filename=TargetsMetNotMet.xls")
        EnableViewState = False
    End Sub

    Private Sub FillReport()
        Dim usrLogged As EC_User = GetUserFromSession()
        Dim strQuarter As String = ""
        Dim strYearIni As String = ""
        Dim strYearEnd As String = ""
        Dim strQuarterIni As String
        Dim strQuarterEnd As String

        ' Each parameter is optional, and a missing one stays an empty string. The years are used
        ' as given, with no numeric check.
        If (Not Request.QueryString("yearini") Is Nothing) Then strYearIni = Request.QueryString("yearini").Trim
        If (Not Request.QueryString("yearend") Is Nothing) Then strYearEnd = Request.QueryString("yearend").Trim
        If (Not Request.QueryString("quarter") Is Nothing) Then strQuarter = Request.QueryString("quarter").Trim

        If Not (usrLogged Is Nothing) Then _
            lblUser.Text = usrLogged.Name & " " & usrLogged.Surname

        'Report Date Time
        lblPrintDate.Text = Now.ToString(strDateFormat)
        lblYears.Text = Server.HtmlEncode(strYearIni & " - " & strYearEnd)

        ' Only Q1 to Q4 and All set the two date strings; any other value, including a missing
        ' quarter, leaves them Nothing and lblQuarter unset. Substring(2) keeps the last two
        ' digits of a four-digit year and throws if the year is shorter than two characters.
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
            ' Q1 to Q3 fall in yearini and Q4 in yearend, so the span runs April to March. With
            ' yearini 2023 and yearend 2024, Q4 reads January 24 - March 24 and spans 01/01/2024
            ' to 31/03/2024.
            Case "Q4"
                lblQuarter.Text = Server.HtmlEncode("Quarter 4: January " & strYearEnd.Substring(2) & " -  March " & strYearEnd.Substring(2))
                strQuarterIni = "01/01/" & strYearEnd
                strQuarterEnd = "31/03/" & strYearEnd
            Case "All"
                lblQuarter.Text = Server.HtmlEncode("All Quarters: April " & strYearIni.Substring(2) & " -  March " & strYearEnd.Substring(2))
                strQuarterIni = "01/04/" & strYearIni
                strQuarterEnd = "31/03/" & strYearEnd
        End Select

        ' Both grids get the same date strings. A failure in the first rethrows, so the second
        ' grid is not filled.
        FillAppTargets(strQuarterIni, strQuarterEnd)
        FillCOMPTargets(strQuarterIni, strQuarterEnd)
    End Sub

    Private Sub FillAppTargets(ByVal prmDateIni As String, ByVal prmDateEnd As String)

        Dim dsResults As DataSet
        Dim oTargetsMet As New CAMS_REPORTS.CC_TargetsMet
        ' On any error the grid is bound to Nothing and the error goes on to the error page.
        Try
            dsResults = oTargetsMet.GetAppTargets(prmDateIni, prmDateEnd)
        Catch ex As Exception
            dsResults = Nothing
            Throw
        Finally
            dgApp.DataSource = dsResults
            dgApp.DataBind()
        End Try

    End Sub

    Private Sub FillCOMPTargets(ByVal prmDateIni As String, ByVal prmDateEnd As String)

        Dim dsResults As DataSet
        Dim oTargetsMet As New CAMS_REPORTS.CC_TargetsMet
        Try
            dsResults = oTargetsMet.GetCOMPTargets(prmDateIni, prmDateEnd)
        Catch ex As Exception
            dsResults = Nothing
            Throw
        Finally
            dgCOMP.DataSource = dsResults
            dgCOMP.DataBind()
        End Try
    End Sub

    ''' <summary>
    ''' Runs for each grid item as it binds. Header items are skipped, and items with no
    ''' DataRowView, such as the footer, are left alone.
    ''' </summary>
    Private Sub dgApp_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgApp.ItemDataBound
        Dim drv As DataRowView = CType(e.Item.DataItem, DataRowView)

        If Not e.Item.ItemType = System.Web.UI.WebControls.ListItemType.Header Then
            If Not drv Is Nothing Then
                ' The fifth cell shows CasesonTarget with grouping and two decimals, then a
                ' percent sign: 12.5 gives 12.50% and 1234.5 gives 1,234.50%, while 0.5 gives .50%
                ' because the format has no zero digit before the point.
                e.Item.Cells(4).Text = Format(drv("CasesonTarget"), "#,###.00") & "%"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies the same percentage formatting to the COMP grid and relies on CasesonTarget being in
    ''' that result set too.
    ''' </summary>
    Private Sub dgCOMP_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgCOMP.ItemDataBound
        Dim drv As DataRowView = CType(e.Item.DataItem, DataRowView)

        If Not e.Item.ItemType = System.Web.UI.WebControls.ListItemType.Header Then
            If Not drv Is Nothing Then
                e.Item.Cells(4).Text = Format(drv("CasesonTarget"), "#,###.00") & "%"
            End If
        End If

    End Sub

#End Region

End Class
