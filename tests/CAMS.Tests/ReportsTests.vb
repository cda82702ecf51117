''' <summary>
''' The reports over cases stored for them in the financial year April 1987 - March 1988 (Q1 and Q2),
''' in two grant offices of their own, two grant types of their own and one contractor of their own.
''' </summary>
Public Class ReportsTests
    ''' <summary>
    ''' The low 20 bits of the tick count, written as five upper-case hex digits, end every key and
    ''' name this class stores, so that the grant type and area rows looked up below belong to this
    ''' run and not to rows left by earlier runs, as long as the suffix differs.
    ''' </summary>
    Private Shared ReadOnly Sfx As String = (Environment.TickCount And &HFFFFF).ToString("X5")
    Private Shared ReadOnly GOA As String = "RA" & Sfx, GOB As String = "RB" & Sfx
    Private Shared ReadOnly GT1 As String = "T1" & Sfx, GT2 As String = "T2" & Sfx
    ''' <summary>
    ''' ByArea finds its columns by these exact names in a caption row, so the two must differ from
    ''' each other and from any other area shown.
    ''' </summary>
    Private Shared ReadOnly AreaA As String = "RPT AREA A " & Sfx, AreaB As String = "RPT AREA B " & Sfx
    Private Shared ReadOnly Contractor As String = "RPT CONTRACTOR " & Sfx
    ''' <summary>
    ''' Shared initializers run in the order written, so Setup runs once, after the keys above are
    ''' set; placed above them it would insert Nothing. The value kept is the new contractor's id.
    ''' </summary>
    Private Shared ReadOnly ContractorId As Integer = Setup()
    ''' <summary>
    ''' Tests append All, Q1 or Q2 after quarter=.
    ''' </summary>
    Private Const Period As String = "yearini=1987&yearend=1988&quarter="

    Private Shared Function Setup() As Integer
        Db.Exec("insert into grantoffices(grantofficeid, name) values(@p0, @p1), (@p2, @p3)", GOA, AreaA, GOB, AreaB)
        ' Thresholds 2 and 3 are the months added to an approval date to give the completion
        ' target: C6, approved 1987-03-01 under GT1, has its target 1987-05-01 in Q1, and its
        ' completion on 1987-04-10 meets it.
        Db.Exec("insert into granttypes(granttypeid, description, threshold) values(@p0, 'RPT', 2), (@p1, 'RPT', 3)", GT1, GT2)
        Dim id As Integer = CInt(Db.Scalar("insert into contractors(companyname) values(@p0) returning contractorid", Contractor))
        ' Eighteen columns, in the order of the eighteen values of each row and of @p0 to @p17; C1
        ' to C7 below are the rows in the order given.
        Dim cols As String = "grantofficeid, granttypeid, stage, status, dateadded, ogccontact, ogrefsche, ogcvisited, ogamdsche, appdate, appaproval, appsl21, sl21onsite, wccos, wccomp, wcgrant, wcovercost, contractorid"
        ' Visits on time: C1, C3 (Q1), C4 (Q2); late: C2. Application targets met: C1, C4; not met: C2, C3.
        ' Completion targets (approval + threshold months) met: C6 (Q1); not met: C2, C5 (Q2), C4 (Q3).
        Dim rows()() As Object = {
            New Object() {GOA, GT1, "APP", "N", "1987-04-10", "1987-04-01", "1987-04-20", "1987-04-15", "1987-05-10", "1987-05-01", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing},
            New Object() {GOA, GT1, "APQ", "N", "1987-05-10", "1987-04-05", "1987-04-25", "1987-05-05", "1987-06-10", "1987-06-20", "1987-06-25", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing},
            New Object() {GOB, GT1, "OG", "N", "1987-06-01", "1987-05-20", "1987-06-10", "1987-06-01", "1987-06-15", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing},
            New Object() {GOB, GT2, "SL21", "N", "1987-07-05", "1987-06-20", "1987-07-10", "1987-07-01", "1987-08-01", "1987-07-30", "1987-08-10", "1987-08-20", Nothing, Nothing, Nothing, Nothing, Nothing, id},
            New Object() {GOA, GT2, "OS", "N", "1987-08-01", Nothing, Nothing, Nothing, Nothing, Nothing, "1987-04-15", "1987-05-20", "1987-06-10", Nothing, Nothing, Nothing, Nothing, id},
            New Object() {GOB, GT1, "COMP", "CL", "1987-09-01", Nothing, Nothing, Nothing, Nothing, Nothing, "1987-03-01", Nothing, Nothing, "1987-04-10", "1987-04-20", 1000, 150, id},
            New Object() {GOA, GT1, "SL21", "N", "1987-09-10", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "1987-09-05", Nothing, Nothing, Nothing, Nothing, Nothing, id}}
        For Each r As Object() In rows
            ' Each Object() is passed whole as the parameter values, and the casts turn the date
            ' strings into a timestamp and dates.
            Db.Exec("insert into cases(" & cols & ") values(@p0, @p1, @p2, @p3, @p4::timestamp, @p5::date, @p6::date, @p7::date, @p8::date, @p9::date, @p10::date, @p11::date, @p12::date, @p13::date, @p14::date, @p15, @p16, @p17)", r)
        Next
        Return id
    End Function

    ''' <summary>The part of the page from the first marker up to the second.</summary>
    Private Shared Function Part(ByVal html As String, ByVal after As String, ByVal before As String) As String
        ' The result starts at the first marker and stops just before the first end marker after
        ' it; if either is absent, IndexOf gives -1 and Substring throws instead of returning an
        ' empty part.
        Dim start As Integer = html.IndexOf(after)
        Return html.Substring(start, html.IndexOf(before, start) - start)
    End Function

    ''' <summary>The texts of the cells of the first table row, after the marker, whose first cell is the given text.</summary>
    Private Shared Function Row(ByVal html As String, ByVal first As String, Optional ByVal after As String = "") As String()
        ' With the default empty marker IndexOf returns 0 and the whole page is searched; an
        ' absent marker gives -1 and Substring throws. Each row is matched lazily, up to the first
        ' </tr> after its start.
        For Each tr As Match In Regex.Matches(html.Substring(html.IndexOf(after)), "<tr[^>]*>(.*?)</tr>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim cells As New List(Of String)
            For Each td As Match In Regex.Matches(tr.Groups(1).Value, "<td[^>]*>(.*?)</td>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                ' Inner tags are stripped before entities are decoded and the text trimmed, so a
                ' cell holding a link or &nbsp; compares as its plain text.
                cells.Add(System.Web.HttpUtility.HtmlDecode(Regex.Replace(td.Groups(1).Value, "<[^>]*>", "")).Trim)
            Next
            ' Only the first matching row counts, and a row of th cells only is skipped; Nothing
            ' means no row began with the text.
            If cells.Count > 0 AndAlso cells(0) = first Then Return cells.ToArray
        Next
        Return Nothing
    End Function

    ''' <summary>The cells of the row under the columns of the two areas (found in the caption row).</summary>
    Private Shared Function ByArea(ByVal html As String, ByVal first As String, ByVal corner As String, Optional ByVal after As String = "") As String
        ' The caption row is the first after the same marker whose first cell is the corner text,
        ' so captions and data come from the same section.
        Dim captions As String() = Row(html, corner, after)
        Dim cells As String() = Row(html, first, after)
        ' An area missing from the captions gives index -1 and the lookup throws. Example: a Total
        ' row with 4 under AreaA's caption and 3 under AreaB's gives "4,3".
        Return cells(Array.IndexOf(captions, AreaA)) & "," & cells(Array.IndexOf(captions, AreaB))
    End Function

    <Fact>
    Public Sub ThePeriodPagesOfferYearsAndQuartersExportAndCancel()
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        Dim today As Date = Date.Today
        ' April to December map to Q1 to Q3 through (month - 1) \ 3, e.g. August gives 7 \ 3 = 2;
        ' January to March are Q4 of the financial year that began the calendar year before, hence
        ' yearIni one lower.
        Dim q As Integer = If(today.Month >= 4, (today.Month - 1) \ 3, 4)
        Dim yearIni As Integer = If(q = 4, today.Year - 1, today.Year)
        For Each page As String In {"TargetsMet", "QSummary", "WorkByAreas", "GTByAreas"}
            web.GetPage("Reports/frm" & page & ".aspx")
            Dim fields As Dictionary(Of String, String) = WebSession.FormFields(web.Html)
            Assert.Equal(yearIni.ToString, fields("txtYearIni"))
            Assert.Equal((yearIni + 1).ToString, fields("txtYearEnd"))
            Assert.Equal("Q" & q, fields("ddlQuarter"))
            ' Exactly these five option values may appear on the page, so the quarter list must be
            ' its only list whose options carry values.
            Assert.Equal({"All", "Q1", "Q2", "Q3", "Q4"}, Regex.Matches(web.Html, "<option[^>]*value=""([^""]*)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray)
            web.Post("btnCancel", "Cancel")
            Assert.EndsWith("/CAMS/frmHome.aspx", web.Url.AbsolutePath)
        Next
    End Sub

    <Fact>
    Public Sub TheContractorPagesOfferTheContractorsExportAndCancel()
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("Reports/frmContractorStage.aspx")
        Assert.Contains("<option value="""">Select...</option>", web.Html)
        Assert.Contains("<option value=""" & ContractorId & """>" & Contractor & "</option>", web.Html)
        ' Without Singleline the dot stops at a line break, so both links must sit on one line of
        ' the page, Workload first.
        Assert.Matches("Workload</a>.*Stage Analysis</a>", web.Html)
        web.Post("btnCancel", "Cancel")
        Assert.EndsWith("/CAMS/frmHome.aspx", web.Url.AbsolutePath)
        web.GetPage("Reports/frmContractorWorkload.aspx")
        web.Post("btnCancel", "Cancel")
        Assert.EndsWith("/CAMS/frmHome.aspx", web.Url.AbsolutePath)
        web.GetPage("Reports/frmContractorWork.aspx")
        web.Post("btnCancel", "Cancel")
        Assert.EndsWith("/CAMS/frmHome.aspx", web.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub TargetsMetCountsTheTargetsOfThePeriodPerGrantType()
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        Dim html As String = web.GetPage("Reports/frmPrintTargetsMet.aspx?" & Period & "All")
        Assert.Equal("System Administrator", web.Text("lblUser"))
        Assert.Equal("1987 - 1988", web.Text("lblYears"))
        Assert.Equal("All Quarters: April 87 -  March 88", web.Text("lblQuarter"))
        ' Only the application table, from dgApp up to dgCOMP, is searched, so the grant type rows
        ' of the completion table cannot answer these lookups.
        Dim app As String = Part(html, "id=""dgApp""", "id=""dgCOMP""")
        ' GT1 has C1, C2 and C3, and only C1 applied by its scheduled date: 3 cases, 1 met, 2 not,
        ' 1 / 3 = 33.33%.
        Assert.Equal({GT1, "3", "1", "2", "33.33%"}, Row(app, GT1))
        Assert.Equal({GT2, "1", "1", "0", "100.00%"}, Row(app, GT2))
        ' Completion targets: GT1's C6 met and C2 not, 50.00%; GT2's C4 and C5 both unmet, and
        ' zero prints as .00% with no leading zero.
        Assert.Equal({GT1, "2", "1", "1", "50.00%"}, Row(html, GT1, "id=""dgCOMP"""))
        Assert.Equal({GT2, "2", "0", "2", ".00%"}, Row(html, GT2, "id=""dgCOMP"""))
    End Sub

    <Fact>
    Public Sub AQuarterLeavesOutTheCasesOutsideIt()
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        Dim html As String = web.GetPage("Reports/frmPrintTargetsMet.aspx?" & Period & "Q2")
        Assert.Equal("Quarter 2: July 87 -  September 87", web.Text("lblQuarter"))
        Dim app As String = Part(html, "id=""dgApp""", "id=""dgCOMP""")
        ' All three GT1 application cases were added and scheduled in Q1, so Q2 has no GT1 row at
        ' all rather than a row of zeros.
        Assert.Null(Row(app, GT1))
        Assert.Equal({GT2, "1", "1", "0", "100.00%"}, Row(app, GT2))
        html = web.GetPage("Reports/frmPrintWorkbyAreas.aspx?" & Period & "Q1")
        ' By date added, Q1 (April to June) holds C1 and C2 of area A and C3 of area B, and none
        ' of them is at stage SL21.
        Assert.Equal("2,1", ByArea(html, "Total", "Area"))
        Assert.Equal("0,0", ByArea(html, "SL21 issued", "Area"))
    End Sub

    <Fact>
    Public Sub TheQuarterlySummaryCountsEachQuarter()
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        Dim html As String = web.GetPage("Reports/frmPrintQSummary.aspx?" & Period & "All")
        Assert.Equal("All Quarters: April 87 -  March 88", web.Text("lblQuarter"))
        ' C1, C2 and C3 were visited in Q1 and C4 in July; the four number columns are Q1 to Q4.
        Assert.Equal({"Visits", "3", "1", "0", "0"}, Row(html, "Visits"))
        Assert.Equal({"Applications", "2", "1", "0", "0"}, Row(html, "Applications"))
        ' Approvals: C2 and C5 in Q1, C4 in Q2; C6, approved in March 1987, falls before the year.
        Assert.Equal({"Approvals", "2", "1", "0", "0"}, Row(html, "Approvals"))
        ' SL21s: C5 in May, C4 and C7 in August and September.
        Assert.Equal({"SL21s issued", "1", "2", "0", "0"}, Row(html, "SL21s issued"))
        Assert.Equal({"Completions", "1", "0", "0", "0"}, Row(html, "Completions"))
        ' Only C6 completed, 150 over cost on a grant of 1000, so 150 / 1000 gives 15.00%; empty
        ' quarters print .00 and .00%.
        Assert.Equal({"Over cost", "150.00", ".00", ".00", ".00"}, Row(html, "Over cost"))
        Assert.Equal({"Grant", "1,000.00", ".00", ".00", ".00"}, Row(html, "Grant"))
        Assert.Equal({"Over cost as % of grant", "15.00%", ".00%", ".00%", ".00%"}, Row(html, "Over cost as % of grant"))
        ' These grant type rows agree with the approvals split by type: GT1 has C2 in Q1, GT2 has
        ' C5 in Q1 and C4 in Q2.
        Assert.Equal({GT1, "1", "0", "0", "0"}, Row(html, GT1))
        Assert.Equal({GT2, "1", "1", "0", "0"}, Row(html, GT2))
        ' Two of the three Q1 visits were on or before the scheduled date, with C2 visited ten
        ' days late, giving 66.67%; quarters without visits show only the sign.
        Assert.Equal({"Visits made on time", "66.67%", "100.00%", "%", "%"}, Row(html, "Visits made on time"))
        html = web.GetPage("Reports/frmPrintQSummary.aspx?" & Period & "Q2")
        ' For a single quarter only its own column is filled and the others stay empty.
        Assert.Equal({"Visits", "", "1", "", ""}, Row(html, "Visits"))
    End Sub

    <Fact>
    Public Sub WorkByAreasCountsTheCasesOfEachAreaByStage()
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        Dim html As String = web.GetPage("Reports/frmPrintWorkbyAreas.aspx?" & Period & "All")
        Assert.Equal("All Quarters: April 87 -  March 88", web.Text("lblQuarter"))
        ' By stage over the whole year: SL21 has C7 in A and C4 in B, on site only C5 in A,
        ' completed and paid only C6 in B.
        Assert.Equal("1,1", ByArea(html, "SL21 issued", "Area"))
        Assert.Equal("1,0", ByArea(html, "On site", "Area"))
        Assert.Equal("0,1", ByArea(html, "Completed and paid", "Area"))
        ' Area A holds C1, C2, C5 and C7, area B holds C3, C4 and C6.
        Assert.Equal("4,3", ByArea(html, "Total", "Area"))
        Dim totals As String() = Row(html, "Total")
        ' The last total covers every area, other tests' cases included, so it is compared with a
        ' live count of cases with an office added in the year.
        Assert.Equal(Db.Scalar("select count(*) from cases where grantofficeid is not null and dateadded >= '1987-04-01' and dateadded < '1988-04-01'").ToString, totals(totals.Length - 1))
    End Sub

    <Fact>
    Public Sub GrantTypesByAreasCountTheWorkloadAndTheStagesOfThePeriod()
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        Dim html As String = web.GetPage("Reports/frmPrintGTByAreas.aspx?" & Period & "All")
        Assert.Equal("1987 - 1988", web.Text("lblYears"))
        ' Workload 3,1 agrees with counting only cases not closed: GT1 has C1, C2 and C7 in A and
        ' C3 in B, while C6, status CL, drops out.
        Assert.Equal("3,1", ByArea(html, GT1, "Grant Type", "Workload"))
        Assert.Equal("1,1", ByArea(html, GT2, "Grant Type", "Workload"))
        ' SL21 dates in the year: GT1 has C7 in A; GT2 has C5 in A and C4 in B. C5 also went on
        ' site in June, and C6 completed on site in April in B.
        Assert.Equal("1,0", ByArea(html, GT1, "Grant Type", "SL21 issued in"))
        Assert.Equal("1,1", ByArea(html, GT2, "Grant Type", "SL21 issued in"))
        Assert.Equal("1,0", ByArea(html, GT2, "Grant Type", "On site in"))
        Assert.Equal("0,1", ByArea(html, GT1, "Grant Type", "Completed on site in"))
    End Sub

    <Fact>
    Public Sub ContractorWorkloadGivesEachContractorsShareOfTheOpenCases()
        Dim closed As String = "RPT CLOSED " & Sfx
        ' A second contractor whose only cases are cancelled (CA) and closed (CL), so it must show
        ' no open cases.
        Dim closedId As Object = Db.Scalar("insert into contractors(companyname) values(@p0) returning contractorid", closed)
        Db.Exec("insert into cases(stage, status, contractorid) values('SL21', 'CA', @p0), ('OS', 'CL', @p0)", closedId)
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        Dim html As String = web.GetPage("Reports/frmPrintContractorWorkload.aspx")
        ' Totals are read from the page and checked against the database, because other tests add
        ' contractor cases too.
        Dim sl21 As Integer = CInt(web.Text("lblTotSL21")), os As Integer = CInt(web.Text("tblTotOs"))
        Dim open As String = " and contractorid is not null and status not in ('CL', 'CA')"
        Assert.Equal(Db.Scalar("select count(*) from cases where stage = 'SL21'" & open).ToString, sl21.ToString)
        Assert.Equal(Db.Scalar("select count(*) from cases where stage = 'OS'" & open).ToString, os.ToString)
        ' This contractor has SL21 cases C4 and C7 and on-site case C5 open, C6 being closed; its
        ' share is 3 of all open cases, 300 / total as a percent, e.g. 6 open cases give 50.00%.
        Assert.Equal({Contractor, "2", "1", Format(300 / (sl21 + os), "#,###.00") & "%"}, Row(html, Contractor))
        ' Take(3) skips the share cell, whose text for zero is not checked.
        Assert.Equal({closed, "0", "0"}, Row(html, closed).Take(3).ToArray)
    End Sub

    <Fact>
    Public Sub StageAnalysisCountsTheContractorsCasesByStage()
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        Dim html As String = web.GetPage("Reports/frmPrintContractorWork.aspx?id=" & ContractorId)
        Assert.Equal(Contractor, web.Text("lblContractor"))
        Assert.Equal({"Preliminary", "0"}, Row(html, "Preliminary"))
        ' C4 and C7 are at SL21, C5 on site, C6 completed; C1 to C3 have no contractor, so
        ' Preliminary stays 0.
        Assert.Equal({"SL21 issued", "2"}, Row(html, "SL21 issued"))
        Assert.Equal({"On site", "1"}, Row(html, "On site"))
        Assert.Equal({"Completed and paid", "1"}, Row(html, "Completed and paid"))
    End Sub

End Class
