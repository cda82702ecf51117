''' <summary>
''' Tests the reminders settings page and the database functions that use its settings. The page
''' edits grant-type thresholds and reminder weeks in two grids, whose fields end in _GTT and _RS,
''' and keeps edits in the page until btnSave writes them. RowIndex finds a row's select index by
''' the text of its key cell, Box returns an input's raw tag so its attributes can be checked, and
''' Status reads a case's status. The tests on case_status_change insert cases whose dates place
''' them before, within or past their target.
''' </summary>
Public Class RemindersTests

    ''' <summary>The ItemIndex the select link of the grid row whose cell holds the key posts back.</summary>
    Private Shared Function RowIndex(ByVal html As String, ByVal fn As String, ByVal key As String) As String
        For Each row As Match In Regex.Matches(html, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline)
            ' A row counts only when it has the select call and a cell whose entire text is the
            ' key; otherwise an exception names the missing key.
            Dim m As Match = Regex.Match(row.Value, fn & "\((\d+)\)")
            If m.Success AndAlso row.Value.Contains(">" & key & "</td>") Then Return m.Groups(1).Value
        Next
        Throw New Exception(key & " is not in the grid")
    End Function

    Private Shared Function Box(ByVal web As WebSession, ByVal id As String) As String
        Return Regex.Match(web.Html, "<input[^>]*id=""" & id & """[^>]*>").Value
    End Function

    Private Shared Function Status(ByVal caseId As Object) As String
        Return Db.Scalar("select status from cases where caseid = @p0", caseId).ToString
    End Function

    <Fact>
    Public Sub AnAdminChangesAGrantTypeAndAReminderThatTheTargetsThenUse()
        ' RM7's description contains an ampersand to check that it survives the page and the save;
        ' RM8 has an empty description.
        Db.Exec("insert into granttypes(granttypeid, description, threshold) values('RM7', 'RM7 & TEST GRANT', 2), ('RM8', '', 1)")
        ' Reminder 3 is a shared row, so its threshold and TTTRBRT are kept as "threshold|tttrbrt"
        ' and put back in the Finally block.
        Dim weeks As String = Db.Scalar("select threshold || '|' || tttrbrt from reminders where reminderid = 3").ToString
        Try
            Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
            web.GetPage("Settings/frmReminders.aspx")
            web.Post("hdEvent", "selrow_GTT", "hdRowId_GTT", RowIndex(web.Html, "fnSelRow_GTT", "RM7"))
            Assert.Contains("value=""2""", Box(web, "txtThresholdM"))
            ' update_GTT changes only the grid; the database keeps the old threshold until
            ' btnSave.
            web.Post("hdEvent", "update_GTT", "txtThresholdM", "9")
            ' The application and completion weeks come from the grant types: read-only.
            web.Post("hdEvent", "selrow_RS", "hdRowId_RS", RowIndex(web.Html, "fnSelRow_RS", "2"))
            ' Reminder 2's week box is read-only, while reminder 3's is editable and shows its
            ' stored values.
            Assert.Contains("readonly", Box(web, "txtThresholdW"))
            web.Post("hdEvent", "selrow_RS", "hdRowId_RS", RowIndex(web.Html, "fnSelRow_RS", "3"))
            Assert.DoesNotContain("readonly", Box(web, "txtThresholdW"))
            Assert.Equal(weeks, web.Field("txtThresholdW") & "|" & web.Field("txtTTTRBRT"))
            web.Post("hdEvent", "update_RS", "txtThresholdW", "10", "txtTTTRBRT", "3")
            Assert.Equal("2|RM7 & TEST GRANT", Db.Scalar("select threshold || '|' || description from granttypes where granttypeid = 'RM7'").ToString)
            web.Post("btnSave", "Save")
            Assert.Equal("9|RM7 & TEST GRANT", Db.Scalar("select threshold || '|' || description from granttypes where granttypeid = 'RM7'").ToString)
            ' The RM8 row, left unedited, is still stored with threshold 1 and an empty
            ' description after the save.
            Assert.Equal("1|", Db.Scalar("select threshold || '|' || description from granttypes where granttypeid = 'RM8'").ToString)
            Assert.Equal("10|3", Db.Scalar("select threshold || '|' || tttrbrt from reminders where reminderid = 3").ToString)
            ' Checks the database target functions against fixed results once RM7's threshold and
            ' reminder 3's weeks have been saved.
            Assert.Equal("2024-10-10|2024-03-20", Db.Scalar("select application_target(date '2024-01-10', null, 'RM7', null) || '|' || sl21_target(date '2024-01-10', null)").ToString)
            web.Post("btnCancel", "Cancel")
            Assert.EndsWith("/CAMS/frmHome.aspx", web.Url.AbsolutePath)
        Finally
            ' Splits the saved "threshold|tttrbrt" text at the pipe; @p0 is used for both columns.
            Db.Exec("update reminders set threshold = split_part(@p0, '|', 1)::int, tttrbrt = split_part(@p0, '|', 2)::int where reminderid = 3", weeks)
        End Try
    End Sub

    <Fact>
    Public Sub AnHASeesTheGridsWithoutSaveOrEditControls()
        ' An HA user can still see both grids, but the page leaves out the save button, the edit
        ' boxes and the refresh buttons, and keeps only Cancel.
        Db.AddUser("remha", "pw", "HA")
        Dim web As WebSession = WebSession.LoggedIn("remha", "pw")
        web.GetPage("Settings/frmReminders.aspx")
        Assert.Contains(">DFG</td>", web.Html)
        Assert.Contains(">Visit</td>", web.Html)
        For Each id As String In {"btnSave", "txtThresholdM", "btnRefreshGTT", "txtThresholdW", "txtTTTRBRT", "btnRefreshRS"}
            Assert.DoesNotContain("id=""" & id & """", web.Html)
        Next
        Assert.Contains("id=""btnCancel""", web.Html)
    End Sub

    <Fact>
    Public Sub AnOverdueCaseTurnsIAAndTheRunIsLogged()
        ' A case with reminder 1, contacted 30 days ago, whose referral schedule passed yesterday.
        Dim overdue As Object = Db.Scalar("insert into cases(reminder, ogccontact, ogrefsche) values('1', current_date - 30, current_date - 1) returning caseid")
        ' Returns how many cases changed. Other cases in the database may also change, so the
        ' count is only required to be at least 1, and it must equal the caseschanged value in the
        ' newest batchlog row.
        Dim n As Integer = CInt(Db.Scalar("select case_status_change()"))
        Assert.Equal("IA", Status(overdue))
        Assert.True(n >= 1)
        Assert.Equal(n, CInt(Db.Scalar("select caseschanged from batchlog order by batchid desc limit 1")))
    End Sub

    <Fact>
    Public Sub ACaseWithinTTTRBRTTurnsAWhileClosedAndUnflaggedCasesAreLeftAlone()
        ' Reminder 1 (visit) is raised one TTTRBRT week before its target; the amended schedule keeps the application target far.
        Dim soon As Object = Db.Scalar("insert into cases(reminder, ogccontact, ogrefsche) values('1', current_date - 20, current_date + 3) returning caseid")
        ' Already visited, with an amended schedule 100 days ahead, so its IA status becomes N.
        Dim done As Object = Db.Scalar("insert into cases(reminder, status, ogccontact, ogrefsche, ogcvisited, ogamdsche) values('1', 'IA', current_date - 60, current_date - 30, current_date - 31, current_date + 100) returning caseid")
        Dim closed As Object = Db.Scalar("insert into cases(reminder, status, ogccontact, ogrefsche) values('1', 'CL', current_date - 30, current_date - 1) returning caseid")
        ' Reminder 0 marks an unflagged case, which ends with status N even though its referral
        ' date has passed.
        Dim off As Object = Db.Scalar("insert into cases(reminder, ogccontact, ogrefsche) values('0', current_date - 30, current_date - 1) returning caseid")
        Db.Scalar("select case_status_change()")
        Assert.Equal("A", Status(soon))
        Assert.Equal("N", Status(done))
        Assert.Equal("CL", Status(closed))
        Assert.Equal("N", Status(off))
    End Sub

End Class
