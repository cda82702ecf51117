' Builds a quarterly summary report and streams it to the browser as an Excel download. Page_Load
' calls FillReport, which reads the years and quarter from the query string, fills the header
' labels and then runs five fill routines. Each routine turns the quarter choice into date ranges
' on an EC_Quarters object, asks CC_QuarterlySummary for a DataSet and binds it to a repeater. The
' repeaters' ItemDataBound handlers copy the Q1 to Q4 columns into per-row labels and show the
' ones for the chosen quarter, reading the strQuarter field, so FillReport must set that field
' before any binding happens.
Imports System.Web.UI.WebControls
Imports CAMS_ADMIN
Imports CAMS_REPORTS

''' <summary>
''' Inherits CAMSBasePage, which supplies GetUserFromSession, used here to name the user who printed
''' the report.
''' </summary>
Public Class frmPrintQSummary
    Inherits CAMSBasePage


#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    ''' <summary>
    ''' Header labels for print time, printing user, year range and quarter description, all written
    ''' once in FillReport.
    ''' </summary>
    Protected WithEvents lblPrintDate As System.Web.UI.WebControls.Label
    Protected WithEvents lblUser As System.Web.UI.WebControls.Label
    Protected WithEvents lblYears As System.Web.UI.WebControls.Label
    Protected WithEvents lblQuarter As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Section repeaters, each bound exactly once per request by its own fill routine and filled
    ''' row by row in its own ItemDataBound handler.
    ''' </summary>
    Protected WithEvents rpGrantTypes As System.Web.UI.WebControls.Repeater
    Protected WithEvents rpTableA As System.Web.UI.WebControls.Repeater

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Format for the printed timestamp: two-digit day and month, four-digit year, then 24-hour
    ''' hours and minutes.
    ''' </summary>
    Private strDateFormat As String = "dd/MM/yyyy HH:mm"
    Private strSymbol As String
    ''' <summary>
    ''' Quarter code from the query string, expected as Q1 to Q4 or All. It is set in FillReport and
    ''' read later by every ItemDataBound handler. It starts empty, which matches no Select Case
    ''' branch, so when the parameter is absent no quarter labels are switched on.
    ''' </summary>
    Private strQuarter As String = ""
    ''' <summary>
    ''' Further section repeaters, each with an ItemDataBound handler further down that fills and
    ''' shows the per-quarter labels.
    ''' </summary>
    Protected WithEvents rpPerVisitsComp As System.Web.UI.WebControls.Repeater
    Protected WithEvents rpTableB As System.Web.UI.WebControls.Repeater
    Protected WithEvents rpGCDetails As System.Web.UI.WebControls.Repeater
    ''' <summary>
    ''' One percentage label per quarter. FillGCDetails makes the chosen ones visible and computes
    ''' their text from the GC details result.
    ''' </summary>
    Protected WithEvents lblTotalCostQ1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalCostQ2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalCostQ3 As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalCostQ4 As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Runs the whole report on every request. There is no postback handling, since the response is
    ''' a file download rather than an interactive page.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The controls are filled first. The headers below only change how the response is
        ' delivered, and they still take effect because nothing has been rendered yet at load
        ' time.
        FillReport()
        ' Labels the rendered HTML as an Excel document, so the browser hands it to a spreadsheet
        ' application instead of displaying it.
        Response.ContentType = "application/vnd.ms-excel"
        ' An empty charset leaves the charset parameter off the Content-Type header.
        Response.Charset = ""

        ' The attachment disposition triggers a save or open prompt with this fixed file name,
        ' whatever years or quarter were requested.
        Response.AppendHeader("content-disposition", "attachment; filename=QuarterlySummaryReport.xls")

        ' Disabling view state keeps control state out of the serialized hidden field, so less
        ' page plumbing ends up in the downloaded file.
        Me.EnableViewState = False
    End Sub

    ''' <summary>
    ''' Gathers the request parameters, fills the header, then fills the five sections. The years
    ''' are taken as plain strings with no parsing or range checking, and they are pasted directly
    ''' into date strings further on.
    ''' </summary>
    Private Sub FillReport()

        Dim objUser As EC_User

        objUser = GetUserFromSession()

        Dim strYearIni As String = ""
        Dim strYearEnd As String = ""

        ' Each parameter is checked for Nothing before Trim, so a missing key leaves the empty
        ' default instead of throwing.
        If Not Request.QueryString("yearini") Is Nothing Then
            strYearIni = Request.QueryString("yearini").Trim()
        End If
        If Not Request.QueryString("yearend") Is Nothing Then
            strYearEnd = Request.QueryString("yearend").Trim()
        End If

        If Not Request.QueryString("quarter") Is Nothing Then
            strQuarter = Request.QueryString("quarter").Trim()
        End If

        ' With no user in session the user line simply stays blank, and the report is still
        ' produced.
        If Not objUser Is Nothing Then
            Me.lblUser.Text = objUser.Name & " " & objUser.Surname
        End If
        Me.lblPrintDate.Text = Now.ToString(strDateFormat)
        ' The years come straight from the query string and are written into the output, hence
        ' HtmlEncode. For example, yearini=2023 and yearend=2024 give "2023 - 2024".
        Me.lblYears.Text = Server.HtmlEncode(strYearIni & " - " & strYearEnd)

        strSymbol = System.Configuration.ConfigurationSettings.AppSettings("Symbol")

        ' Substring(2) drops the first two characters, so 2023 becomes 23 and Q1 reads "Quarter 1:
        ' April 23 -  June 23". Q1 to Q3 use the start year and Q4 the end year, following an
        ' April-to-March year. The matched branch needs a year string of at least two characters,
        ' or Substring throws. An unrecognised quarter leaves lblQuarter unchanged.
        Select Case strQuarter

            Case "Q1"
                Me.lblQuarter.Text = Server.HtmlEncode("Quarter 1: April " & strYearIni.Substring(2) & " -  June " & strYearIni.Substring(2))
            Case "Q2"
                Me.lblQuarter.Text = Server.HtmlEncode("Quarter 2: July " & strYearIni.Substring(2) & " -  September " & strYearIni.Substring(2))
            Case "Q3"
                Me.lblQuarter.Text = Server.HtmlEncode("Quarter 3: October " & strYearIni.Substring(2) & " -  December " & strYearIni.Substring(2))
            Case "Q4"
                Me.lblQuarter.Text = Server.HtmlEncode("Quarter 4: January " & strYearEnd.Substring(2) & " -  March " & strYearEnd.Substring(2))
            Case "All"
                Me.lblQuarter.Text = Server.HtmlEncode("All Quarters: April " & strYearIni.Substring(2) & " -  March " & strYearEnd.Substring(2))
        End Select

        ' All five sections receive the same three values. Each routine builds its own EC_Quarters
        ' and CC_QuarterlySummary, so their relative order does not matter. They only have to run
        ' after strQuarter is assigned above.
        FillTableA(strYearIni, strYearEnd, strQuarter)
        FillTableB(strYearIni, strYearEnd, strQuarter)
        FillGCDetails(strYearIni, strYearEnd, strQuarter)
        FillGrantTypes(strYearIni, strYearEnd, strQuarter)
        FillPerVisitsComp(strYearIni, strYearEnd, strQuarter)

    End Sub

    ''' <summary>
    ''' Maps the quarter to fixed dd/MM/yyyy bounds. Q1 is 01/04 to 30/06, Q2 is 01/07 to 30/09 and
    ''' Q3 is 01/10 to 31/12, all in the start year; Q4 is 01/01 to 31/03 of the end year, and All
    ''' sets all four. Quarters that are not set keep whatever EC_Quarters starts with. The same
    ''' mapping is repeated in all five fill routines, so a change to the bounds must be made in
    ''' each.
    ''' </summary>
    Private Sub FillGrantTypes(ByVal prmYearIni As String, ByVal prmYearEnd As String, ByVal prmQuarter As String)
        Dim ccQuarterlySummary As New CC_QuarterlySummary
        ' A fresh EC_Quarters per call means date settings from one section never leak into
        ' another.
        Dim eQuarters As New EC_Quarters
        Dim dsData As DataSet

        With eQuarters

            Select Case prmQuarter

                Case "Q1"
                    ' With yearini=2023 this gives 01/04/2023 to 30/06/2023.
                    .Q1DateIni = "01/04/" & prmYearIni
                    .Q1DateEnd = "30/06/" & prmYearIni

                Case "Q2"
                    .Q2DateIni = "01/07/" & prmYearIni
                    .Q2DateEnd = "30/09/" & prmYearIni

                Case "Q3"
                    .Q3DateIni = "01/10/" & prmYearIni
                    .Q3DateEnd = "31/12/" & prmYearIni

                Case "Q4"
                    .Q4DateIni = "01/01/" & prmYearEnd
                    .Q4DateEnd = "31/03/" & prmYearEnd

                Case "All"
                    .Q1DateIni = "01/04/" & prmYearIni
                    .Q1DateEnd = "30/06/" & prmYearIni
                    .Q2DateIni = "01/07/" & prmYearIni
                    .Q2DateEnd = "30/09/" & prmYearIni
                    .Q3DateIni = "01/10/" & prmYearIni
                    .Q3DateEnd = "31/12/" & prmYearIni
                    .Q4DateIni = "01/01/" & prmYearEnd
                    .Q4DateEnd = "31/03/" & prmYearEnd

            End Select
        End With

        ' Any failure in the query is swallowed and the repeater is bound to Nothing, so the
        ' section renders no rows instead of breaking the download. Binding sits in Finally so it
        ' runs on both paths.
        Try
            dsData = ccQuarterlySummary.GetGrantTypes(eQuarters)
        Catch ex As Exception
            dsData = Nothing
        Finally
            rpGrantTypes.DataSource = dsData
            rpGrantTypes.DataBind()
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same quarter-to-date mapping as FillGrantTypes, feeding the percentage-of-visits
    ''' repeater, whose handler appends a percent sign to each value.
    ''' </summary>
    Private Sub FillPerVisitsComp(ByVal prmYearIni As String, ByVal prmYearEnd As String, ByVal prmQuarter As String)
        Dim ccQuarterlySummary As New CC_QuarterlySummary
        Dim eQuarters As New EC_Quarters
        Dim dsData As DataSet

        With eQuarters

            Select Case prmQuarter

                Case "Q1"
                    .Q1DateIni = "01/04/" & prmYearIni
                    .Q1DateEnd = "30/06/" & prmYearIni

                Case "Q2"
                    .Q2DateIni = "01/07/" & prmYearIni
                    .Q2DateEnd = "30/09/" & prmYearIni

                Case "Q3"
                    .Q3DateIni = "01/10/" & prmYearIni
                    .Q3DateEnd = "31/12/" & prmYearIni

                Case "Q4"
                    .Q4DateIni = "01/01/" & prmYearEnd
                    .Q4DateEnd = "31/03/" & prmYearEnd

                Case "All"
                    .Q1DateIni = "01/04/" & prmYearIni
                    .Q1DateEnd = "30/06/" & prmYearIni
                    .Q2DateIni = "01/07/" & prmYearIni
                    .Q2DateEnd = "30/09/" & prmYearIni
                    .Q3DateIni = "01/10/" & prmYearIni
                    .Q3DateEnd = "31/12/" & prmYearIni
                    .Q4DateIni = "01/01/" & prmYearEnd
                    .Q4DateEnd = "31/03/" & prmYearEnd

            End Select
        End With

        ' On error the section is left empty; otherwise the binding in Finally raises
        ' rpPerVisitsComp_ItemDataBound once per row.
        Try
            dsData = ccQuarterlySummary.GetPercentageOfVisitsComp(eQuarters)
        Catch ex As Exception
            dsData = Nothing
        Finally
            rpPerVisitsComp.DataSource = dsData
            rpPerVisitsComp.DataBind()
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same quarter-to-date mapping as the other fill routines, feeding rpTableA.
    ''' </summary>
    Private Sub FillTableA(ByVal prmYearIni As String, ByVal prmYearEnd As String, ByVal prmQuarter As String)
        Dim ccQuarterlySummary As New CC_QuarterlySummary
        Dim eQuarters As New EC_Quarters
        Dim dsData As DataSet

        With eQuarters

            Select Case prmQuarter

                Case "Q1"
                    .Q1DateIni = "01/04/" & prmYearIni
                    .Q1DateEnd = "30/06/" & prmYearIni

                Case "Q2"
                    .Q2DateIni = "01/07/" & prmYearIni
                    .Q2DateEnd = "30/09/" & prmYearIni

                Case "Q3"
                    .Q3DateIni = "01/10/" & prmYearIni
                    .Q3DateEnd = "31/12/" & prmYearIni

                Case "Q4"
                    .Q4DateIni = "01/01/" & prmYearEnd
                    .Q4DateEnd = "31/03/" & prmYearEnd

                Case "All"
                    .Q1DateIni = "01/04/" & prmYearIni
                    .Q1DateEnd = "30/06/" & prmYearIni
                    .Q2DateIni = "01/07/" & prmYearIni
                    .Q2DateEnd = "30/09/" & prmYearIni
                    .Q3DateIni = "01/10/" & prmYearIni
                    .Q3DateEnd = "31/12/" & prmYearIni
                    .Q4DateIni = "01/01/" & prmYearEnd
                    .Q4DateEnd = "31/03/" & prmYearEnd

            End Select
        End With

        Try
            dsData = ccQuarterlySummary.GetTableA(eQuarters)
        Catch ex As Exception
            dsData = Nothing
        Finally
            rpTableA.DataSource = dsData
            rpTableA.DataBind()
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same quarter-to-date mapping again, feeding rpTableB.
    ''' </summary>
    Private Sub FillTableB(ByVal prmYearIni As String, ByVal prmYearEnd As String, ByVal prmQuarter As String)
        Dim ccQuarterlySummary As New CC_QuarterlySummary
        Dim eQuarters As New EC_Quarters
        Dim dsData As DataSet

        With eQuarters

            Select Case prmQuarter

                Case "Q1"
                    .Q1DateIni = "01/04/" & prmYearIni
                    .Q1DateEnd = "30/06/" & prmYearIni

                Case "Q2"
                    .Q2DateIni = "01/07/" & prmYearIni
                    .Q2DateEnd = "30/09/" & prmYearIni

                Case "Q3"
                    .Q3DateIni = "01/10/" & prmYearIni
                    .Q3DateEnd = "31/12/" & prmYearIni

                Case "Q4"
                    .Q4DateIni = "01/01/" & prmYearEnd
                    .Q4DateEnd = "31/03/" & prmYearEnd

                Case "All"
                    .Q1DateIni = "01/04/" & prmYearIni
                    .Q1DateEnd = "30/06/" & prmYearIni
                    .Q2DateIni = "01/07/" & prmYearIni
                    .Q2DateEnd = "30/09/" & prmYearIni
                    .Q3DateIni = "01/10/" & prmYearIni
                    .Q3DateEnd = "31/12/" & prmYearIni
                    .Q4DateIni = "01/01/" & prmYearEnd
                    .Q4DateEnd = "31/03/" & prmYearEnd

            End Select
        End With

        ' A failed query binds Nothing here too, and the table renders without rows.
        Try
            dsData = ccQuarterlySummary.GetTableB(eQuarters)
        Catch ex As Exception
            dsData = Nothing
        Finally
            rpTableB.DataSource = dsData
            rpTableB.DataBind()
        End Try
    End Sub

    ''' <summary>
    ''' Besides binding rpGCDetails, computes one billing percentage per quarter from the first
    ''' table of the result and writes it to lblTotalCostQ1 to Q4. The visibility of those labels is
    ''' switched on in the Select Case before the query runs, so they show even if the query fails,
    ''' keeping their existing text in that case.
    ''' </summary>
    Private Sub FillGCDetails(ByVal prmYearIni As String, ByVal prmYearEnd As String, ByVal prmQuarter As String)
        Dim ccQuarterlySummary As New CC_QuarterlySummary
        Dim eQuarters As New EC_Quarters
        Dim dsData As DataSet

        With eQuarters

            Select Case prmQuarter

                Case "Q1"
                    .Q1DateIni = "01/04/" & prmYearIni
                    .Q1DateEnd = "30/06/" & prmYearIni
                    ' Only the chosen quarter's total label is switched on. The others keep their
                    ' current visibility, and All turns on all four.
                    lblTotalCostQ1.Visible = True

                Case "Q2"
                    .Q2DateIni = "01/07/" & prmYearIni
                    .Q2DateEnd = "30/09/" & prmYearIni
                    lblTotalCostQ2.Visible = True

                Case "Q3"
                    .Q3DateIni = "01/10/" & prmYearIni
                    .Q3DateEnd = "31/12/" & prmYearIni
                    lblTotalCostQ3.Visible = True

                Case "Q4"
                    .Q4DateIni = "01/01/" & prmYearEnd
                    .Q4DateEnd = "31/03/" & prmYearEnd
                    lblTotalCostQ4.Visible = True

                Case "All"
                    .Q1DateIni = "01/04/" & prmYearIni
                    .Q1DateEnd = "30/06/" & prmYearIni
                    .Q2DateIni = "01/07/" & prmYearIni
                    .Q2DateEnd = "30/09/" & prmYearIni
                    .Q3DateIni = "01/10/" & prmYearIni
                    .Q3DateEnd = "31/12/" & prmYearIni
                    .Q4DateIni = "01/01/" & prmYearEnd
                    .Q4DateEnd = "31/03/" & prmYearEnd
                    lblTotalCostQ1.Visible = True
                    lblTotalCostQ2.Visible = True
                    lblTotalCostQ3.Visible = True
                    lblTotalCostQ4.Visible = True

            End Select
        End With

        Try
            dsData = ccQuarterlySummary.GetGCDetails(eQuarters)

            If Not dsData Is Nothing Then
                ' The percentages are computed only when the table has exactly two rows. Row 0 is
                ' read as billing and row 1 as hours planned, with columns 1 to 4 holding Q1 to
                ' Q4. Any other row count leaves the four total labels untouched.
                If dsData.Tables(0).Rows.Count = 2 Then
                    Dim decBilling, decHoursPlanned, decPerc As Decimal
                    decBilling = 0

                    decHoursPlanned = 0

                    decPerc = 0


                    ' Billing over hours planned, times 100: 1500 and 2000 give 75, shown as
                    ' "75.00%". DBNull is read as 0. Zero hours makes the Decimal division throw,
                    ' and so does any cast or index error; the Catch then turns the result into 0,
                    ' which the #,###.00 format renders as ".00%".
                    Try
                        decBilling = CDec(IIf(dsData.Tables(0).Rows(0).Item(1) Is System.DBNull.Value, 0, dsData.Tables(0).Rows(0).Item(1)))
                        decHoursPlanned = CDec(IIf(dsData.Tables(0).Rows(1).Item(1) Is System.DBNull.Value, 0, dsData.Tables(0).Rows(1).Item(1)))
                        decPerc = (decBilling / decHoursPlanned) * 100
                    Catch
                        decPerc = 0
                    Finally
                        ' Written in Finally, so once this block is reached the label always gets
                        ' a value, even when the division failed.
                        lblTotalCostQ1.Text = decPerc.ToString("#,###.00") & "%"
                    End Try

                    ' Same calculation for the second quarter, reading column 2 of both rows.
                    Try
                        decBilling = CDec(IIf(dsData.Tables(0).Rows(0).Item(2) Is System.DBNull.Value, 0, dsData.Tables(0).Rows(0).Item(2)))
                        decHoursPlanned = CDec(IIf(dsData.Tables(0).Rows(1).Item(2) Is System.DBNull.Value, 0, dsData.Tables(0).Rows(1).Item(2)))
                        decPerc = (decBilling / decHoursPlanned) * 100
                    Catch
                        decPerc = 0
                    Finally
                        lblTotalCostQ2.Text = decPerc.ToString("#,###.00") & "%"
                    End Try

                    ' Same calculation for the third quarter, reading column 3.
                    Try
                        decBilling = CDec(IIf(dsData.Tables(0).Rows(0).Item(3) Is System.DBNull.Value, 0, dsData.Tables(0).Rows(0).Item(3)))
                        decHoursPlanned = CDec(IIf(dsData.Tables(0).Rows(1).Item(3) Is System.DBNull.Value, 0, dsData.Tables(0).Rows(1).Item(3)))
                        decPerc = (decBilling / decHoursPlanned) * 100
                    Catch
                        decPerc = 0
                    Finally
                        lblTotalCostQ3.Text = decPerc.ToString("#,###.00") & "%"
                    End Try

                    ' Same calculation for the fourth quarter, reading column 4.
                    Try
                        decBilling = CDec(IIf(dsData.Tables(0).Rows(0).Item(4) Is System.DBNull.Value, 0, dsData.Tables(0).Rows(0).Item(4)))
                        decHoursPlanned = CDec(IIf(dsData.Tables(0).Rows(1).Item(4) Is System.DBNull.Value, 0, dsData.Tables(0).Rows(1).Item(4)))
                        decPerc = (decBilling / decHoursPlanned) * 100
                    Catch
                        decPerc = 0
                    Finally
                        ' The #,###.00 pattern inserts group separators and two decimals, so
                        ' 12345.6 becomes "12,345.60%".
                        lblTotalCostQ4.Text = decPerc.ToString("#,###.00") & "%"
                    End Try

                End If
            End If

        Catch ex As Exception
            ' A failure outside the per-quarter blocks, such as in the query or in reading
            ' Tables(0), binds the repeater to Nothing. Labels already written keep their values.
            dsData = Nothing
        Finally
            rpGCDetails.DataSource = dsData
            rpGCDetails.DataBind()
        End Try
    End Sub

    ''' <summary>
    ''' Runs once per repeater item during rpTableA.DataBind. Header, footer and separator items
    ''' carry no DataItem, so the Nothing check limits the work to data rows. Each row must expose
    ''' columns Q1 to Q4, and a DBNull value becomes an empty string through ToString.
    ''' </summary>
    Private Sub rpTableA_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpTableA.ItemDataBound
        Dim drView As DataRowView
        Dim lblTableAQ1, lblTableAQ2, lblTableAQ3, lblTableAQ4 As Label

        ' Binding a DataSet enumerates the default view of its first table, so each data item is a
        ' DataRowView.
        drView = CType(e.Item.DataItem, DataRowView)

        If Not drView Is Nothing Then
            lblTableAQ1 = CType(e.Item.FindControl("lblTableAQ1"), Label)
            ' FindControl returns Nothing when the item template has no label with that ID, and
            ' the text assignment is then skipped.
            If Not lblTableAQ1 Is Nothing Then
                lblTableAQ1.Text = drView("Q1").ToString
            End If
            lblTableAQ2 = CType(e.Item.FindControl("lblTableAQ2"), Label)
            If Not lblTableAQ2 Is Nothing Then
                lblTableAQ2.Text = drView("Q2").ToString
            End If
            lblTableAQ3 = CType(e.Item.FindControl("lblTableAQ3"), Label)
            If Not lblTableAQ3 Is Nothing Then
                lblTableAQ3.Text = drView("Q3").ToString
            End If
            lblTableAQ4 = CType(e.Item.FindControl("lblTableAQ4"), Label)
            If Not lblTableAQ4 Is Nothing Then
                lblTableAQ4.Text = drView("Q4").ToString
            End If

            'Visible option
            Select Case strQuarter

                ' Only the labels for the quarter read in FillReport are switched on, and the rest
                ' keep their current visibility. With Q2, for example, just the second column's
                ' label is made visible.
                Case "Q1"
                    lblTableAQ1.Visible = True
                Case "Q2"
                    lblTableAQ2.Visible = True
                Case "Q3"
                    lblTableAQ3.Visible = True
                Case "Q4"
                    lblTableAQ4.Visible = True
                Case "All"
                    lblTableAQ1.Visible = True
                    lblTableAQ2.Visible = True
                    lblTableAQ3.Visible = True
                    lblTableAQ4.Visible = True
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Same per-row mapping as rpTableA_ItemDataBound, for the rpTableB labels. Values appear as
    ''' their plain ToString text, with no number formatting.
    ''' </summary>
    Private Sub rpTableB_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpTableB.ItemDataBound
        Dim drView As DataRowView
        Dim lblTableBQ1, lblTableBQ2, lblTableBQ3, lblTableBQ4 As Label

        drView = CType(e.Item.DataItem, DataRowView)

        If Not drView Is Nothing Then
            lblTableBQ1 = CType(e.Item.FindControl("lblTableBQ1"), Label)
            If Not lblTableBQ1 Is Nothing Then
                lblTableBQ1.Text = drView("Q1").ToString
            End If
            lblTableBQ2 = CType(e.Item.FindControl("lblTableBQ2"), Label)
            If Not lblTableBQ2 Is Nothing Then
                lblTableBQ2.Text = drView("Q2").ToString
            End If
            lblTableBQ3 = CType(e.Item.FindControl("lblTableBQ3"), Label)
            If Not lblTableBQ3 Is Nothing Then
                lblTableBQ3.Text = drView("Q3").ToString
            End If
            lblTableBQ4 = CType(e.Item.FindControl("lblTableBQ4"), Label)
            If Not lblTableBQ4 Is Nothing Then
                lblTableBQ4.Text = drView("Q4").ToString
            End If

            'Visible option
            Select Case strQuarter

                ' Visibility follows the same strQuarter rule as in the other handlers.
                Case "Q1"
                    lblTableBQ1.Visible = True
                Case "Q2"
                    lblTableBQ2.Visible = True
                Case "Q3"
                    lblTableBQ3.Visible = True
                Case "Q4"
                    lblTableBQ4.Visible = True
                Case "All"
                    lblTableBQ1.Visible = True
                    lblTableBQ2.Visible = True
                    lblTableBQ3.Visible = True
                    lblTableBQ4.Visible = True
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Same pattern for the grant-type rows: the Q1 to Q4 columns are copied as plain text into
    ''' lblGTQ1 to lblGTQ4.
    ''' </summary>
    Private Sub rpGrantTypes_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpGrantTypes.ItemDataBound
        Dim drView As DataRowView
        Dim lblGTQ1, lblGTQ2, lblGTQ3, lblGTQ4 As Label

        drView = CType(e.Item.DataItem, DataRowView)

        If Not drView Is Nothing Then
            lblGTQ1 = CType(e.Item.FindControl("lblGTQ1"), Label)
            If Not lblGTQ1 Is Nothing Then
                lblGTQ1.Text = drView("Q1").ToString
            End If
            lblGTQ2 = CType(e.Item.FindControl("lblGTQ2"), Label)
            If Not lblGTQ2 Is Nothing Then
                lblGTQ2.Text = drView("Q2").ToString
            End If
            lblGTQ3 = CType(e.Item.FindControl("lblGTQ3"), Label)
            If Not lblGTQ3 Is Nothing Then
                lblGTQ3.Text = drView("Q3").ToString
            End If
            lblGTQ4 = CType(e.Item.FindControl("lblGTQ4"), Label)
            If Not lblGTQ4 Is Nothing Then
                lblGTQ4.Text = drView("Q4").ToString
            End If

            'Visible option
            Select Case strQuarter

                ' Shows only the chosen quarter's grant-type label, or all four for All.
                Case "Q1"
                    lblGTQ1.Visible = True
                Case "Q2"
                    lblGTQ2.Visible = True
                Case "Q3"
                    lblGTQ3.Visible = True
                Case "Q4"
                    lblGTQ4.Visible = True
                Case "All"
                    lblGTQ1.Visible = True
                    lblGTQ2.Visible = True
                    lblGTQ3.Visible = True
                    lblGTQ4.Visible = True
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Unlike the table handlers, this formats each quarter with #,###.00. So 1234.5 shows as
    ''' "1,234.50", and 0 shows as ".00" because the pattern has no required digit before the point.
    ''' </summary>
    Private Sub rpGCDetails_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpGCDetails.ItemDataBound
        Dim drView As DataRowView
        Dim lblGCDQ1, lblGCDQ2, lblGCDQ3, lblGCDQ4 As Label

        drView = CType(e.Item.DataItem, DataRowView)

        If Not drView Is Nothing Then
            lblGCDQ1 = CType(e.Item.FindControl("lblGCDQ1"), Label)
            If Not lblGCDQ1 Is Nothing Then
                lblGCDQ1.Text = String.Format("{0:#,###.00}", drView("Q1"))
            End If
            lblGCDQ2 = CType(e.Item.FindControl("lblGCDQ2"), Label)
            If Not lblGCDQ2 Is Nothing Then
                lblGCDQ2.Text = String.Format("{0:#,###.00}", drView("Q2"))
            End If
            lblGCDQ3 = CType(e.Item.FindControl("lblGCDQ3"), Label)
            If Not lblGCDQ3 Is Nothing Then
                lblGCDQ3.Text = String.Format("{0:#,###.00}", drView("Q3"))
            End If
            lblGCDQ4 = CType(e.Item.FindControl("lblGCDQ4"), Label)
            If Not lblGCDQ4 Is Nothing Then
                lblGCDQ4.Text = String.Format("{0:#,###.00}", drView("Q4"))
            End If

            'Visible option
            Select Case strQuarter

                ' Same visibility rule, driven by the strQuarter value set in FillReport.
                Case "Q1"
                    lblGCDQ1.Visible = True
                Case "Q2"
                    lblGCDQ2.Visible = True
                Case "Q3"
                    lblGCDQ3.Visible = True
                Case "Q4"
                    lblGCDQ4.Visible = True
                Case "All"
                    lblGCDQ1.Visible = True
                    lblGCDQ2.Visible = True
                    lblGCDQ3.Visible = True
                    lblGCDQ4.Visible = True
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Formats each quarter like the GC details and appends a percent sign, so a stored 42.5
    ''' appears as "42.50%". The value is printed as it stands, with no scaling by 100.
    ''' </summary>
    Private Sub rpPerVisitsComp_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpPerVisitsComp.ItemDataBound
        Dim drView As DataRowView
        Dim lblPVCQ1, lblPVCQ2, lblPVCQ3, lblPVCQ4 As Label

        drView = CType(e.Item.DataItem, DataRowView)

        If Not drView Is Nothing Then
            lblPVCQ1 = CType(e.Item.FindControl("lblPVCQ1"), Label)
            If Not lblPVCQ1 Is Nothing Then
                lblPVCQ1.Text = String.Format("{0:#,###.00}", drView("Q1")) & "%"
            End If
            lblPVCQ2 = CType(e.Item.FindControl("lblPVCQ2"), Label)
            If Not lblPVCQ2 Is Nothing Then
                lblPVCQ2.Text = String.Format("{0:#,###.00}", drView("Q2")) & "%"
            End If
            lblPVCQ3 = CType(e.Item.FindControl("lblPVCQ3"), Label)
            If Not lblPVCQ3 Is Nothing Then
                lblPVCQ3.Text = String.Format("{0:#,###.00}", drView("Q3")) & "%"
            End If
            lblPVCQ4 = CType(e.Item.FindControl("lblPVCQ4"), Label)
            If Not lblPVCQ4 Is Nothing Then
                lblPVCQ4.Text = String.Format("{0:#,###.00}", drView("Q4")) & "%"
            End If

            'Visible option
            Select Case strQuarter

                ' The visibility rule matches the other handlers: one column for a single quarter,
                ' four for All.
                Case "Q1"
                    lblPVCQ1.Visible = True
                Case "Q2"
                    lblPVCQ2.Visible = True
                Case "Q3"
                    lblPVCQ3.Visible = True
                Case "Q4"
                    lblPVCQ4.Visible = True
                Case "All"
                    lblPVCQ1.Visible = True
                    lblPVCQ2.Visible = True
                    lblPVCQ3.Visible = True
                    lblPVCQ4.Visible = True
            End Select

        End If
    End Sub
End Class
