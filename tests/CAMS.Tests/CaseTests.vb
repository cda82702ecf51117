Imports System.Globalization
Imports System.IO

Public Class CaseTests

#Region "Helpers"

    ''' <summary>
    ''' Six hex digits of a fresh GUID follow the prefix, for example "CT" plus six upper-case hex
    ''' digits. This makes logins and keys from repeated runs against the same database unlikely to
    ''' collide.
    ''' </summary>
    Private Shared Function Unique(ByVal prefix As String) As String
        Return prefix & Guid.NewGuid.ToString("N").Substring(0, 6).ToUpper
    End Function

    ''' <summary>Today plus days, as the page writes dates.</summary>
    Private Shared Function Day(ByVal days As Integer) As String
        ' Negative values give past dates. The pattern pads day and month to two digits, and the
        ' invariant culture keeps "/" as the separator whatever the machine's locale.
        Return Date.Today.AddDays(days).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function IsDisabled(ByVal web As WebSession, ByVal id As String) As Boolean
        ' a disabled list is only marked aspNetDisabled; the page's script disables it
        Return Regex.Match(web.Html, "<(input|select|textarea)[^>]*id=""" & id & """[^>]*>").Value.ToLower.Contains("disabled")
    End Function

    ''' <summary>The comment history as the page's script leaves it to post (without the rendered indent).</summary>
    Private Shared Function History(ByVal web As WebSession) As String
        ' Later saves post this back as txtComm_PrevComm. The update test compares it with the
        ' stored comments column, so only leading whitespace may be removed.
        Return web.Field("txtComm_PrevComm").TrimStart
    End Function

    Private Shared Function AddClient() As String
        ' The surname is "SURN" plus the unique key, so tests can check that the page looked the
        ' client up. The fixed name and postcode are what the create test expects the page to fill
        ' in.
        Dim nin As String = Unique("CT")
        Db.Exec("insert into clients(applidn, name, surname, address, postcode) values(@p0, 'ANN', @p1, '1 HIGH ST', 'AB1 2CD')", nin, "SURN" & nin)
        Return nin
    End Function

    ''' <summary>A case stored directly: columns and values alternate, e.g. "ha", 5, "stage", "APQ".</summary>
    Private Shared Function AddCase(ByVal ParamArray pairs() As Object) As String
        ' Column names and @pN markers are built in step, so marker N always matches values(N).
        ' Stepping to Length - 2 ignores an odd trailing element. For example, AddCase("ha", 5,
        ' "stage", "APQ") runs "insert into cases(ha,stage) values(@p0,@p1) returning caseid" with
        ' {5, "APQ"}.
        Dim cols As New List(Of String), marks As New List(Of String), values As New List(Of Object)
        For i As Integer = 0 To pairs.Length - 2 Step 2
            cols.Add(pairs(i).ToString) : marks.Add("@p" & values.Count) : values.Add(pairs(i + 1))
        Next
        Return Db.Scalar("insert into cases(" & String.Join(",", cols) & ") values(" & String.Join(",", marks) & ") returning caseid", values.ToArray).ToString
    End Function

    Private Shared Function OpenCase(ByVal web As WebSession, ByVal caseId As String) As String
        ' Loads the case page in update mode. Every caller ignores the return value and reads the
        ' page through the session's Field, Text and Html instead.
        Return web.GetPage("New/frmCase.aspx?action=u&caseid=" & caseId)
    End Function

    Private Shared Function Mails(ByVal subject As String) As String()
        ' Every file in that directory is read, including mail left by earlier runs. Callers
        ' therefore put the unique case id in the subject so that Assert.Single sees only this
        ' test's mail.
        Dim dir As String = Environment.GetEnvironmentVariable("CAMS_MAIL_DIR")
        Return Directory.GetFiles(dir).Select(Function(f) File.ReadAllText(f)).Where(Function(t) t.Contains(subject)).ToArray
    End Function

#End Region

    <Fact>
    Public Sub ACaseIsCreatedThroughThePageAndOpensWithItsFieldsEstimatesAndStage()
        ' Everything the page will offer is created first: an HA user assigned to a new grant
        ' office, a uniquely named contractor and a client.
        Dim ha As Integer = Db.AddUser(Unique("h"), "pw", "HA")
        Dim go As String = Unique("G")
        Db.Exec("insert into grantoffices(grantofficeid, name, postcode) values(@p0, @p0, 'AB1 2CD')", go)
        Db.Exec("insert into grantoffice_advisors(grantofficeid, userid, accessgroup) values(@p0, @p1, 'HA')", go, ha)
        Dim company As String = Unique("Builders ")
        Dim contractor As String = Db.Scalar("insert into contractors(companyname) values(@p0) returning contractorid", company).ToString
        Dim nin As String = AddClient()

        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("New/frmCase.aspx")
        ' A case that is not yet saved starts with status N.
        Assert.Equal("N", web.Field("ddlStatus"))
        ' The NIN is sent in lower case, and the client stored under the upper-case key is still
        ' expected to be found.
        web.Post("hdEvent", "bring_client", "txtApplNIN", nin.ToLower)
        Assert.Equal("SURN" & nin, web.Field("txtApplSurname"))
        Assert.Equal("AB1 2CD", web.Field("txtPostcode"))
        ' the advisor brings his grant offices; the office brings the reference prefix from its postcode
        web.PostBack("ddlVisit_HA", "hdEvent", "", "ddlVisit_HA", ha.ToString)
        Assert.Contains("value=""" & go & """", web.Html)
        ' The office is posted together with grant type DFG, and the test expects the reference
        ' number field to be pre-filled with "12-".
        web.PostBack("ddlVisit_GO", "hdEvent", "", "ddlVisit_GO", go, "ddlVisit_GT", "DFG")
        Assert.Equal("12-", web.Field("txtVisit_RefNum"))
        ' one estimate per contractor
        web.Post("hdEvent", "onest_add", "ddlEst_Contractor", contractor, "txtEst_Req", Day(-20), "txtEst_Rec", Day(-10))
        web.Post("hdEvent", "onest_add", "ddlEst_Contractor", contractor, "txtEst_Req", Day(-5))
        ' The second onest_add names the same contractor, yet the company name must appear in
        ' exactly one table cell.
        Assert.Equal(1, Regex.Matches(web.Html, "<td>" & company & "</td>").Count)
        ' The save posts the visit, funding, checkbox and comment fields together. The checkbox
        ' value "on" is what a browser sends for a ticked box.
        web.Post("hdEvent", "save", "txtVisit_RefNum", "12-345", "txtVisit_ClientContact", Day(-30), "txtFA_AppDate", Day(-1),
                 "txtFA_PortionAmount", "250.5", "chkDR_LndCons", "on", "txtComm_NewComm", "opened")
        Assert.Equal("The case has been created successfully", web.Text("lblMessage"))
        ' The case id is taken from the first "caseid=" link that the saved page renders.
        Dim caseId As String = Regex.Match(web.Html, "caseid=(\w+)").Groups(1).Value

        OpenCase(web, caseId)
        Assert.Equal(caseId, web.Field("txtCaseId"))
        Assert.Equal("ANN", web.Field("txtApplName"))
        ' txtStage was never posted, so the test expects the page to have set APP from the saved
        ' data.
        Assert.Equal("APP", web.Field("txtStage"))
        Assert.Equal("N", web.Field("ddlStatus"))
        Assert.Equal(go, web.Field("ddlVisit_GO"))
        Assert.Equal("12-345", web.Field("txtVisit_RefNum"))
        Assert.Equal(Day(-30), web.Field("txtVisit_ClientContact"))
        ' A posted "250.5" must come back formatted with two decimals.
        Assert.Equal("250.50", web.Field("txtFA_PortionAmount"))
        Assert.Equal("on", web.Field("chkDR_LndCons"))
        ' The estimate keeps the first add's dates (20 and 10 days ago), so the second add for the
        ' same contractor did not replace them.
        Assert.Matches(company & "</td><td>" & Day(-20) & "</td><td>" & Day(-10) & "</td><td>N</td>", web.Html)
        Assert.Contains("opened", web.Field("txtComm_PrevComm"))
    End Sub

    <Fact>
    Public Sub AnUpdateKeepsTheCommentHistoryWithTheStatusChanges()
        ' an id stored in lower case, which the page writes back upper-cased
        Dim caseId As String = AddCase("caseid", Unique("lc").ToLower, "applidn", AddClient(), "comments", "-- 1/1/2020 - someone --" & vbCrLf & "old note")
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        OpenCase(web, caseId)
        ' The first save adds a note and posts the history unchanged, as the page's script would.
        web.Post("hdEvent", "save", "txtComm_NewComm", "first note", "txtComm_PrevComm", History(web))
        Assert.Equal("The case has been updated successfully", web.Text("lblMessage"))
        OpenCase(web, caseId)
        ' The second save also changes the status from N to CA and gives a reason.
        web.Post("hdEvent", "save", "ddlStatus", "CA", "ddlReason", "01", "txtComm_NewComm", "second note", "txtComm_PrevComm", History(web))
        ' Day and month here have no leading zeros, unlike Day(). The "-*" in the pattern below
        ' allows any run of extra dashes after this header.
        Dim header As String = "-- " & Date.Today.Day & "/" & Date.Today.Month & "/" & Date.Today.Year & " - admin ---"
        Dim stored As String = Db.Scalar("select comments from cases where caseid = @p0", caseId).ToString
        ' The stored history puts the newest entry first. The status-change entry comes ahead of
        ' the second note from the same save and ends with an extra blank line. Next come the
        ' first note and then the original text.
        Assert.Matches("^" & header & "-*\r\nStatus has changed from Normal to Cancelled\r\n\r\n\r\n" & header & "-*\r\nsecond note\r\n\r\n" &
                       header & "-*\r\nfirst note\r\n\r\n-- 1/1/2020 - someone --\r\nold note$", stored)
        OpenCase(web, caseId)
        Assert.Equal("CA", web.Field("ddlStatus"))
        Assert.Equal("01", web.Field("ddlReason"))
        ' The reopened page must show the stored text exactly, once leading whitespace is trimmed.
        Assert.Equal(stored, History(web))
    End Sub

    <Fact>
    Public Sub ACaseIsDeleted()
        Dim contractor As Object = Db.Scalar("insert into contractors(companyname) values('Del Co') returning contractorid")
        Dim caseId As String = AddCase("applidn", AddClient())
        Db.Exec("insert into coestimates(caseid, contractorid) values(@p0, @p1)", caseId, contractor)
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        OpenCase(web, caseId)
        ' The delete is a save event with hdAction set to D.
        web.Post("hdEvent", "save", "hdAction", "D")
        Assert.Equal("The case has been deleted successfully", web.Text("lblMessage"))
        ' The expected value is 0L because count(*) comes back as a 64-bit integer, and a boxed
        ' Integer 0 would not compare equal. The next check shows the case's estimates go with it.
        Assert.Equal(0L, Db.Scalar("select count(*) from cases where caseid = @p0", caseId))
        Assert.Equal(0L, Db.Scalar("select count(*) from coestimates where caseid = @p0", caseId))
    End Sub

    <Fact>
    Public Sub ATAOpeningANewCaseIsDenied()
        Dim ta As String = Unique("t")
        Db.AddUser(ta, "pw", "TA")
        Dim web As WebSession = WebSession.LoggedIn(ta, "pw")
        web.GetPage("New/frmCase.aspx")
        Assert.Equal("Access Denied", web.Text("lblMessage"))
    End Sub

    <Fact>
    Public Sub AnHAEditsOnlyHisCasesInHisStages()
        Dim haLogin As String = Unique("h")
        Dim ha As Integer = Db.AddUser(haLogin, "pw", "HA")
        Dim other As Integer = Db.AddUser(Unique("h"), "pw", "HA")
        ' Three cases: one of this HA's in stage APP, one of another HA's in APP, and one of this
        ' HA's in SL21.
        Dim own As String = AddCase("applidn", AddClient(), "ha", ha, "stage", "APP")
        Dim others As String = AddCase("applidn", AddClient(), "ha", other, "stage", "APP")
        Dim taStage As String = AddCase("applidn", AddClient(), "ha", ha, "stage", "SL21")
        Dim web As WebSession = WebSession.LoggedIn(haLogin, "pw")

        OpenCase(web, own)
        ' On his own APP case the HA may edit the visit section, but the HA list itself stays
        ' locked and the delete button is offered.
        Assert.False(IsDisabled(web, "ddlVisit_GT"))
        Assert.True(IsDisabled(web, "ddlVisit_HA"))
        Assert.Contains("id=""btnDelete""", web.Html)

        OpenCase(web, others)
        ' On another HA's case every input is locked, no save button is rendered and hdAccess
        ' holds all zeros.
        Assert.True(IsDisabled(web, "ddlVisit_GT"))
        Assert.True(IsDisabled(web, "txtComm_NewComm"))
        Assert.DoesNotContain("id=""btnSave""", web.Html)
        Assert.Equal("00000000", web.Field("hdAccess"))

        OpenCase(web, taStage)
        ' In SL21 the visit and funding sections are locked, but comments stay open and the case
        ' can still be saved, though not deleted.
        Assert.True(IsDisabled(web, "ddlVisit_GT"))
        Assert.True(IsDisabled(web, "chkFA_A"))
        Assert.False(IsDisabled(web, "txtComm_NewComm"))
        Assert.Contains("id=""btnSave""", web.Html)
        Assert.DoesNotContain("id=""btnDelete""", web.Html)
        Assert.Equal("00000001", web.Field("hdAccess"))
    End Sub

    <Fact>
    Public Sub TheCompletionPaidDateClosesTheCaseUnlessCancelled()
        Dim caseId As String = AddCase("applidn", AddClient())
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        OpenCase(web, caseId)
        ' Setting the completion paid date is expected to give status CL and stage COMP. The ||
        ' concatenation checks both in one value.
        web.Post("hdEvent", "save", "txtWC_CompPaid", Day(0))
        Assert.Equal("CL|COMP", Db.Scalar("select status || '|' || stage from cases where caseid = @p0", caseId))
        OpenCase(web, caseId)
        ' Clearing the date again must drop the case back to N and PRELIM.
        web.Post("hdEvent", "save", "txtWC_CompPaid", "")
        Assert.Equal("N|PRELIM", Db.Scalar("select status || '|' || stage from cases where caseid = @p0", caseId))
        OpenCase(web, caseId)
        ' When the same save also sets CA, the cancelled status must win over the closing.
        web.Post("hdEvent", "save", "txtWC_CompPaid", Day(0), "ddlStatus", "CA")
        Assert.Equal("CA", Db.Scalar("select status from cases where caseid = @p0", caseId))
    End Sub

    <Fact>
    Public Sub TheTargetsAreShownWithTheirMetMarks()
        ' visit: contacted 60 days ago + 4 weeks, visited 10 days ago: late. Application: the amended
        ' schedule is the target, not reached yet. Completion: approval + 6 months (DFG), paid in time.
        Dim caseId As String = AddCase("applidn", AddClient(), "granttypeid", "DFG", "ogsgranttypeid", "MW",
            "ogccontact", Date.Today.AddDays(-60), "ogcvisited", Date.Today.AddDays(-10), "ogamdsche", Date.Today.AddDays(5),
            "appaproval", Date.Today.AddDays(-20), "wccomp", Date.Today)
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        OpenCase(web, caseId)
        ' Day(-60 + 28) is 32 days ago, which is before the visit 10 days ago, hence the N mark.
        Assert.Equal(Day(-60 + 28), web.Field("txtVisit_VisitTarget"))
        Assert.Equal("N", web.Field("txtPMFirst"))
        Assert.Equal(Day(5), web.Field("txtFA_TargetApp"))
        Assert.Equal("", web.Field("txtPMAmended"))
        ' Day(-20 + 42) is 22 days ahead: 42 days after the approval 20 days ago.
        Assert.Equal(Day(-20 + 42), web.Field("txtFA_TargetIssue"))
        ' The completion target adds calendar months to the approval date rather than a day count,
        ' so it is built with AddMonths in Day()'s format.
        Assert.Equal(Date.Today.AddDays(-20).AddMonths(6).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), web.Field("txtWC_Target"))
        ' Completion today falls before that target, so the mark is Y.
        Assert.Equal("Y", web.Field("txtPMComp"))
    End Sub

    <Fact>
    Public Sub ACaseWithRemindersOnListsItsDueMilestones()
        ' visit target a week ago (overdue); SL21 target in 2 days (within its TTTRBRT of a week);
        ' completion target in months (not yet)
        Dim pairs() As Object = {"applidn", AddClient(), "granttypeid", "DFG", "ogccontact", Date.Today.AddDays(-35), "appaproval", Date.Today.AddDays(-40)}
        ' Both cases share the same base pairs and differ only in the reminder flag.
        Dim withReminders As String = AddCase(pairs.Concat({"reminder", "1"}).ToArray)
        Dim without As String = AddCase(pairs.Concat({"reminder", "0"}).ToArray)
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        OpenCase(web, withReminders)
        Dim list As String = web.Text("dlReminders")
        Assert.Contains("Visit due " & Day(-7), list)
        Assert.Contains("SL21 due " & Day(2), list)
        Assert.DoesNotContain("Completion", list)
        OpenCase(web, without)
        ' With reminders off, the list is not rendered at all.
        Assert.DoesNotContain("id=""dlReminders""", web.Html)
    End Sub

    <Fact>
    Public Sub SettingTheSL21IssuedDateMailsTheTAAndClearingItMailsTheHA()
        Dim haLogin As String = Unique("h"), taLogin As String = Unique("t"), manager As String = Unique("m")
        Dim ha As Integer = Db.AddUser(haLogin, "pw", "HA")
        Dim ta As Integer = Db.AddUser(taLogin, "pw", "TA")
        Db.AddUser(manager, "pw", "MA")
        ' The HA and TA get addresses built from their logins. Only the manager has emailnotif set
        ' to Y and is expected on the Cc line.
        Db.Exec("update users set email = login || '@example.org' where userid in (@p0, @p1)", ha, ta)
        Db.Exec("update users set email = login || '@example.org', emailnotif = 'Y' where login = @p0", manager)
        Dim nin As String = AddClient()
        Dim caseId As String = AddCase("applidn", nin, "ha", ha, "ta", ta, "appaproval", Date.Today.AddDays(-3), "stage", "APQ")

        Dim web As WebSession = WebSession.LoggedIn(haLogin, "pw")
        OpenCase(web, caseId)
        ' When the HA sets the issued date, the stage must move from APQ to SL21 and exactly one
        ' mail must go to the TA.
        web.Post("hdEvent", "save", "txtFA_Issued", Day(0))
        Assert.Equal("SL21", Db.Scalar("select stage from cases where caseid = @p0", caseId))
        Dim sent() As String = Mails("SL21 Issued: " & caseId & " - " & nin)
        Assert.Single(sent)
        Assert.Matches("(?m)^To: <?" & taLogin & "@example.org", sent(0))
        Assert.Matches("(?m)^Cc: .*" & manager & "@example.org", sent(0))
        Assert.Contains("Client's Surname: SURN" & nin, sent(0))

        ' A second session logs in as the TA, whose clearing of the date must mail the HA.
        web = WebSession.LoggedIn(taLogin, "pw")
        OpenCase(web, caseId)
        web.Post("hdEvent", "save", "txtFA_Issued", "")
        sent = Mails("Case unlocked: " & caseId)
        Assert.Single(sent)
        Assert.Matches("(?m)^To: <?" & haLogin & "@example.org", sent(0))
    End Sub

    <Fact>
    Public Sub TheEstimatesAreSelectedUpdatedAssignedAndRemoved()
        Dim ids As New List(Of String)
        For Each name As String In {"ALPHA", "BETA", "GAMMA"}
            ids.Add(Db.Scalar("insert into contractors(companyname) values(@p0) returning contractorid", Unique(name & " ")).ToString)
        Next
        Dim caseId As String = AddCase("applidn", AddClient())
        ' ALPHA's estimate is requested today and BETA's yesterday. The names differ at the first
        ' letter, so ALPHA sorts before BETA whatever the random suffixes.
        Db.Exec("insert into coestimates(caseid, contractorid, datereq) values(@p0, @p1, current_date), (@p0, @p2, current_date - 1)", caseId, CInt(ids(0)), CInt(ids(1)))
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        OpenCase(web, caseId)
        ' the second row (by company name): into the editor, then chosen for the SL21
        web.Post("hdEvent", "selrow", "hdRowId", "1")
        Assert.Equal(ids(1), web.Field("ddlEst_Contractor"))
        Assert.Equal(Day(-1), web.Field("txtEst_Req"))
        ' onest_asn copies the selected row's contractor into the SL21 list.
        web.Post("hdEvent", "onest_asn")
        Assert.Equal(ids(1), web.Field("ddlSL21_Contractor"))
        ' the first row becomes the third contractor's estimate
        web.Post("hdEvent", "selrow", "hdRowId", "0")
        ' ALPHA's row is rewritten as GAMMA's estimate with new request and receipt dates.
        web.Post("hdEvent", "onest_upd", "ddlEst_Contractor", ids(2), "txtEst_Req", Day(-3), "txtEst_Rec", Day(-2))
        ' removing the SL21 contractor's estimate clears that choice
        web.Post("hdEvent", "selrow", "hdRowId", "1")
        web.Post("hdEvent", "onest_rem")
        Assert.Equal("", web.Field("ddlSL21_Contractor"))
        web.Post("hdEvent", "save")
        ' string_agg joins the remaining rows with commas, so a value with no comma means exactly
        ' one estimate is left.
        Assert.Equal(ids(2) & "|" & Day(-3) & "|" & Day(-2), Db.Scalar("select string_agg(contractorid || '|' || to_char(datereq, 'DD/MM/YYYY') || '|' || to_char(daterec, 'DD/MM/YYYY'), ',') from coestimates where caseid = @p0", caseId))
    End Sub

    <Fact>
    Public Sub ThePopUpsChoicesComeBackIntoThePage()
        Dim nin As String = AddClient()
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        ' The page is loaded before the architect and contractor exist, so each updcontrol event
        ' must refresh its list for the new id to be selectable.
        web.GetPage("New/frmCase.aspx")
        Dim architect As String = Db.Scalar("insert into professionals(name, surname, profession) values('NEW', @p0, 'ARCH') returning professionalid", Unique("A")).ToString
        Dim contractor As String = Db.Scalar("insert into contractors(companyname) values(@p0) returning contractorid", Unique("NEWCO ")).ToString
        ' hdTemp carries the key chosen in the pop-up, and the event name says which control
        ' receives it.
        web.Post("hdEvent", "updcontrol_clients", "hdTemp", nin)
        Assert.Equal("SURN" & nin, web.Field("txtApplSurname"))
        web.Post("hdEvent", "updcontrol_ddlArch_Arch", "hdTemp", architect)
        Assert.Equal(architect, web.Field("ddlArch_Arch"))
        web.Post("hdEvent", "updcontrol_EST_Contractor", "hdTemp", contractor)
        Assert.Equal(contractor, web.Field("ddlEst_Contractor"))
        web.Post("hdEvent", "updcontrol_SL21_Contractor", "hdTemp", contractor)
        Assert.Equal(contractor, web.Field("ddlSL21_Contractor"))
        web.Post("hdEvent", "cancel")
        Assert.EndsWith("/CAMS/frmHome.aspx", web.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub TheSectionRightsComeFromTheSecurityRows()
        Dim ao As String = Unique("o")
        Db.AddUser(ao, "pw", "AO")
        Dim caseId As String = AddCase("applidn", AddClient())
        ' The subquery text is spliced into both the delete and the restoring insert.
        Const ARCHITECT As String = "(select controlid from controls where controlname = 'pnlArchitect')"
        ' Only the AO group's row for pnlArchitect is removed. The Finally block puts it back even
        ' when an assertion fails, so other tests and reruns see the usual rights.
        Db.Exec("delete from controlaccess where accessgroup = 'AO' and controlid = " & ARCHITECT)
        Try
            Dim web As WebSession = WebSession.LoggedIn(ao, "pw")
            OpenCase(web, caseId)
            ' Without that row the test expects this hdAccess value, a locked architect list and
            ' an estimate list that stays enabled.
            Assert.Equal("10111111", web.Field("hdAccess"))
            Assert.True(IsDisabled(web, "ddlArch_Arch"))
            Assert.False(IsDisabled(web, "ddlEst_Contractor"))
        Finally
            Db.Exec("insert into controlaccess(controlid, accessgroup) select " & ARCHITECT & ", 'AO'")
        End Try
    End Sub

End Class
