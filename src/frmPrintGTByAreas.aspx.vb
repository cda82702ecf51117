Imports CAMS_BL
Imports CAMS_ADMIN
Imports CAMS_REPORTS

''' <summary>
''' Print page that fills four report tables for one period and sends the rendered page to the
''' browser as an Excel download.
''' </summary>
Public Class frmPrintGTByAreas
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
        ' The headers are set before the page renders, so the browser saves the rendered HTML
        ' tables as GTByIAreas.xls instead of showing them.
        Response.ContentType = "application/vnd.ms-excel"
        ' An empty Charset stops ASP.NET from adding a charset to the Content-Type header.
        Response.Charset = ""
        Response.AppendHeader("content-disposition", "attachment; filename=GTByIAreas.xls")
        ' With view state off, no hidden view state field is written into the downloaded file.
        Me.EnableViewState = False
    End Sub

#End Region

    ''' <summary>
    ''' yearini is the year the period starts and yearend the year it ends. Quarters follow a year
    ''' that starts in April, so Q4 falls in yearend.
    ''' </summary>
    Private Sub FillReport()
        Dim oUser As EC_User = GetUserFromSession()
        Dim strIniDate, strEndDate As String
        Dim strYearIni As String = ""
        Dim strYearEnd As String = ""
        Dim strQuarter As String = ""
        If Not Request.QueryString("yearini") Is Nothing Then strYearIni = Request.QueryString("yearini").Trim()
        If Not Request.QueryString("yearend") Is Nothing Then strYearEnd = Request.QueryString("yearend").Trim()
        If Not Request.QueryString("quarter") Is Nothing Then strQuarter = Request.QueryString("quarter").Trim()

        If Not oUser Is Nothing Then lblUser.Text = oUser.Name & " " & oUser.Surname
        lblPrintDate.Text = Now.ToString(strDateFormat)
        lblYears.Text = Server.HtmlEncode(strYearIni & " - " & strYearEnd)

        ' Dates are built as dd/MM/yyyy text. For yearini=2010 and yearend=2011, Q1 gives
        ' 01/04/2010 to 30/06/2010, Q4 gives 01/01/2011 to 31/03/2011, and All gives 01/04/2010 to
        ' 31/03/2011. Substring(2) keeps the last two digits of a four-digit year for the label,
        ' so 2010 shows as 10. Any other quarter value leaves the label empty and both dates
        ' Nothing.
        Select Case strQuarter
            Case "Q1" 'quarter 1 = April - June
                lblQuarter.Text = Server.HtmlEncode("Quarter 1: April " & strYearIni.Substring(2) & " -  June " & strYearIni.Substring(2))
                strIniDate = "01/04/" & strYearIni
                strEndDate = "30/06/" & strYearIni
            Case "Q2" 'quarter 2 = July - September
                lblQuarter.Text = Server.HtmlEncode("Quarter 2: July " & strYearIni.Substring(2) & " -  September " & strYearIni.Substring(2))
                strIniDate = "01/07/" & strYearIni
                strEndDate = "30/09/" & strYearIni
            Case "Q3" 'quarter 3 = October - December 
                lblQuarter.Text = Server.HtmlEncode("Quarter 3: October " & strYearIni.Substring(2) & " -  December " & strYearIni.Substring(2))
                strIniDate = "01/10/" & strYearIni
                strEndDate = "31/12/" & strYearIni
            Case "Q4" 'quarter 4 = January - March
                lblQuarter.Text = Server.HtmlEncode("Quarter 4: January " & strYearEnd.Substring(2) & " -  March " & strYearEnd.Substring(2))
                strIniDate = "01/01/" & strYearEnd
                strEndDate = "31/03/" & strYearEnd
            Case "All"
                lblQuarter.Text = Server.HtmlEncode("All Quarters: April " & strYearIni.Substring(2) & " -  March " & strYearEnd.Substring(2))
                strIniDate = "01/04/" & strYearIni
                strEndDate = "31/03/" & strYearEnd
        End Select

        ' The workload summary takes no period. The other three tables use the dates worked out
        ' above.
        DisplaySummWorkload()
        DisplayGTonSL21(strIniDate, strEndDate)
        DisplayGTonSite(strIniDate, strEndDate)
        DisplayGTCompOnSite(strIniDate, strEndDate)
    End Sub

    ''' <summary>
    ''' Writes each row of the first table in the data set as an HTML row, one cell per column. No
    ''' header row is written. The literal is set only after the whole table is built, so a Nothing
    ''' data set leaves it empty; an exception goes on to the error page.
    ''' </summary>
    Private Sub DisplaySummWorkload()
        Dim myDataSet As DataSet
        Dim objReport As New CC_GTByIndAreas
        Dim myTable As New Text.StringBuilder
        Dim intR, intC As Integer
        Try
            myDataSet = objReport.PrepareTableSummWorkLoad("", "")
            If Not myDataSet Is Nothing Then
                myTable.Append("<table border=0 cellpadding=2 cellspacing=1 style=""BORDER-COLLAPSE: collapse"">")
                For intR = 0 To myDataSet.Tables(0).Rows.Count - 1
                    myTable.Append("<tr class=""PRINT_GRID_ITEM"">")
                    For intC = 0 To myDataSet.Tables(0).Columns.Count - 1
                        myTable.Append("<td class=""CELL_BORDER_ALL"" align=center>")
                        myTable.Append("<span class=""PAGE_CONTROL_TEXT"">")
                        myTable.Append(myDataSet.Tables(0).Rows(intR).Item(intC))
                        myTable.Append("</span>")
                        myTable.Append("</td>")
                    Next
                    myTable.Append("</tr>")
                Next
                myTable.Append("</table>")
                litSummWorkload.Text = myTable.ToString
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same layout as the summary table, for the given period. The literal stays empty on Nothing;
    ''' an exception goes on to the error page.
    ''' </summary>
    Private Sub DisplayGTonSL21(ByVal strFecIni As String, ByVal strFecEnd As String)
        Dim myDataSet As DataSet
        Dim objReport As New CC_GTByIndAreas
        Dim myTable As New Text.StringBuilder
        Dim intR, intC As Integer
        Try
            myDataSet = objReport.PrepareTableGTonSL21(strFecIni, strFecEnd)
            If Not myDataSet Is Nothing Then
                myTable.Append("<table border=0 cellpadding=2 cellspacing=1 style=""BORDER-COLLAPSE: collapse"">")
                For intR = 0 To myDataSet.Tables(0).Rows.Count - 1
                    myTable.Append("<tr class=""PRINT_GRID_ITEM"">")
                    For intC = 0 To myDataSet.Tables(0).Columns.Count - 1
                        myTable.Append("<td class=""CELL_BORDER_ALL"" align=center>")
                        myTable.Append("<span class=""PAGE_CONTROL_TEXT"">")
                        myTable.Append(myDataSet.Tables(0).Rows(intR).Item(intC))
                        myTable.Append("</span>")
                        myTable.Append("</td>")
                    Next
                    myTable.Append("</tr>")
                Next
                myTable.Append("</table>")
                litGTSL21.Text = myTable.ToString
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same layout as the summary table, for the given period. The literal stays empty on Nothing;
    ''' an exception goes on to the error page.
    ''' </summary>
    Private Sub DisplayGTonSite(ByVal strFecIni As String, ByVal strFecEnd As String)
        Dim myDataSet As DataSet
        Dim objReport As New CC_GTByIndAreas
        Dim myTable As New Text.StringBuilder
        Dim intR, intC As Integer
        Try
            myDataSet = objReport.PrepareTableGTonSite(strFecIni, strFecEnd)
            If Not myDataSet Is Nothing Then
                myTable.Append("<table border=0 cellpadding=2 cellspacing=1 style=""BORDER-COLLAPSE: collapse"">")
                For intR = 0 To myDataSet.Tables(0).Rows.Count - 1
                    myTable.Append("<tr class=""PRINT_GRID_ITEM"">")
                    For intC = 0 To myDataSet.Tables(0).Columns.Count - 1
                        myTable.Append("<td class=""CELL_BORDER_ALL"" align=center>")
                        myTable.Append("<span class=""PAGE_CONTROL_TEXT"">")
                        myTable.Append(myDataSet.Tables(0).Rows(intR).Item(intC))
                        myTable.Append("</span>")
                        myTable.Append("</td>")
                    Next
                    myTable.Append("</tr>")
                Next
                myTable.Append("</table>")
                litGTOnsite.Text = myTable.ToString
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same layout as the summary table, for the given period. The literal stays empty on Nothing;
    ''' an exception goes on to the error page.
    ''' </summary>
    Private Sub DisplayGTCompOnSite(ByVal strFecIni As String, ByVal strFecEnd As String)
        Dim myDataSet As DataSet
        Dim objReport As New CC_GTByIndAreas
        Dim myTable As New Text.StringBuilder
        Dim intR, intC As Integer
        Try
            myDataSet = objReport.PrepareTableGTCompOnSite(strFecIni, strFecEnd)
            If Not myDataSet Is Nothing Then
                myTable.Append("<table border=0 cellpadding=2 cellspacing=1 style=""BORDER-COLLAPSE: collapse"">")
                For intR = 0 To myDataSet.Tables(0).Rows.Count - 1
                    myTable.Append("<tr class=""PRINT_GRID_ITEM"">")
                    For intC = 0 To myDataSet.Tables(0).Columns.Count - 1
                        myTable.Append("<td class=""CELL_BORDER_ALL"" align=center>")
                        myTable.Append("<span class=""PAGE_CONTROL_TEXT"">")
                        myTable.Append(myDataSet.Tables(0).Rows(intR).Item(intC))
                        myTable.Append("</span>")
                        myTable.Append("</td>")
                    Next
                    myTable.Append("</tr>")
                Next
                myTable.Append("</table>")
                litGTCompOnsite.Text = myTable.ToString
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
