''' <summary>
''' Exercises the case search pages through a logged-in WebSession: lookup by case id, the all-cases
''' search with its filters, paging, row selection and export, and the list an HA gets of his own
''' cases. Each test stores its own clients and cases through Db, keyed by Uid values, so filters on
''' those values match only that test's rows even in a shared database. A search is a Post of form
''' fields on a page fetched first, and filters posted once stay in force for the next Post, as the
''' second HA search relies on. AssertShown then checks the record count label and which case ids
''' appear as whole table cells.
''' </summary>
Public Class SearchTests

    Private Shared Function Uid() As String
        ' Q plus the first seven hex digits of a new GUID, upper-cased: eight characters, unlike
        ' from call to call in practice, and upper case so tests can type them in lower case to
        ' show that matching ignores case.
        Return "Q" & Guid.NewGuid.ToString("N").Substring(0, 7).ToUpper
    End Function

    ''' <summary>Stores a client with the surname (address "1 [surname] Road", postcode = surname) and a case of it; returns the case id.</summary>
    Private Shared Function AddCase(ByVal surname As String, ByVal status As String, Optional ByVal ha As Object = Nothing) As String
        Dim id As String = Uid()
        ' @p1 serves three times, as the surname, inside the address and as the postcode, so a
        ' search by any of them finds the same client.
        Db.Exec("insert into clients(applidn, surname, name, address, postcode) values(@p0, @p1, 'Ann', '1 ' || @p1 || ' Road', @p1)", id, surname)
        ' The case shares the client's applidn, and its id comes back from the database through
        ' returning.
        Return CStr(Db.Scalar("insert into cases(applidn, status, ha) values(@p0, @p1, @p2) returning caseid", id, status, ha))
    End Function

    Private Shared Sub AssertShown(ByVal web As WebSession, ByVal total As Integer, ByVal shown() As String, Optional ByVal hidden() As String = Nothing)
        Assert.Equal(total.ToString, web.Text("lblTotalRecords"))
        For Each id As String In shown
            ' Matching the whole cell keeps an id from counting when it only appears inside a
            ' longer cell.
            Assert.Contains("<td>" & id & "</td>", web.Html)
        Next
        ' hidden may be omitted; If then yields an empty array and no absence is checked.
        For Each id As String In If(hidden, {})
            Assert.DoesNotContain("<td>" & id & "</td>", web.Html)
        Next
    End Sub

    <Fact>
    Public Sub AStoredCaseIsFoundByIdAndOpened()
        Dim id As String = Uid()
        Db.Exec("insert into cases(caseid) values(@p0)", id)
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("Search/frmByCaseId.aspx")
        ' Lower case with a trailing space: the lookup must trim and ignore case, yet the redirect
        ' keeps the typed case while the opened form shows the stored id.
        web.Post("txtCaseId", id.ToLower & " ", "hdEvent", "search")
        Assert.Equal("/CAMS/New/frmCase.aspx?action=u&caseid=" & id.ToLower, web.Url.PathAndQuery)
        Assert.Equal(id, web.Field("txtCaseId"))
    End Sub

    <Fact>
    Public Sub AnUnknownCaseIdGivesTheMessage()
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("Search/frmByCaseId.aspx")
        ' The NO prefix keeps the id unlike any Uid, which starts with Q.
        web.Post("txtCaseId", "NO" & Uid(), "hdEvent", "search")
        Assert.EndsWith("/Search/frmByCaseId.aspx", web.Url.AbsolutePath)
        Assert.Equal("Invalid Case ID", web.Text("lblValCaseId"))
    End Sub

    <Fact>
    Public Sub TheHomeButtonLandsOnAllCases()
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("frmHome.aspx")
        web.Post("btnSCases", "Search Cases")
        Assert.Equal("/CAMS/Search/frmAllCases.aspx", web.Url.AbsolutePath)
        Assert.Contains("ddlContractor", web.Html)
    End Sub

    <Fact>
    Public Sub AllCasesBySurnamePageThroughTwoPagesAndOpenTheChosenCase()
        Dim surname As String = Uid()
        Dim ids() As String = {AddCase(surname, "N"), AddCase(surname, "A"), AddCase(surname, "CL")}
        ' A case under another surname that the filter must leave out.
        AddCase(Uid(), "N")
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("Search/frmAllCases.aspx")
        ' Two records a page for three matches gives two pages, the third case alone on page 2.
        web.Post("txtSurname", surname.ToLower, "txtRecordsPerPage", "2", "btnSearch", "Search")
        AssertShown(web, 3, {ids(0), ids(1)}, {ids(2)})
        Assert.Equal("2", web.Text("lblTotalPages"))
        web.PostBack("PagingBar1", "__EVENTARGUMENT", "2")
        AssertShown(web, 3, {ids(2)}, {ids(0), ids(1)})
        ' hdRowId counts rows on the current page, so row 0 on page 2 is ids(2).
        web.Post("hdEvent", "selrow", "hdRowId", "0")
        Assert.Equal(ids(2), web.Field("hdItemID"))
        Assert.Contains("PAGE_GRID_ITEM_SELECTED", web.Html)
        web.Post("hdEvent", "openclient")
        Assert.Equal("/CAMS/New/frmCase.aspx?action=u&caseid=" & ids(2), web.Url.PathAndQuery)
    End Sub

    <Fact>
    Public Sub AllCasesByHAAndByStatus()
        Dim ha As Integer = Db.AddUser(Uid(), "pw", "HA")
        Dim normal As String = AddCase(Uid(), "N", ha)
        Dim immediate As String = AddCase(Uid(), "IA", ha)
        Dim other As String = AddCase(Uid(), "IA")
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("Search/frmAllCases.aspx")
        ' other has no HA, so only the HA filter separates it from the two cases of this HA.
        web.Post("ddlHA", ha.ToString, "btnSearch", "Search")
        AssertShown(web, 2, {normal, immediate}, {other})
        ' ddlHA is not posted again but still applies, leaving the one IA case of this HA.
        web.Post("ddlStatus", "IA", "btnSearch", "Search")
        AssertShown(web, 1, {immediate}, {normal, other})
        ' Clearing the HA with a fresh surname matches nothing, and the message replaces the grid
        ' and its count label.
        web.Post("ddlHA", "", "ddlStatus", "CL", "txtSurname", Uid(), "btnSearch", "Search")
        Assert.Contains("No cases found.", web.Html)
        Assert.DoesNotContain("lblTotalRecords", web.Html)
    End Sub

    <Fact>
    Public Sub TheOtherFiltersAndTheSimultaneousOptions()
        Dim u As String = Uid()
        Dim ta As Integer = Db.AddUser(Uid(), "pw", "TA")
        Dim contractor As Integer = CInt(Db.Scalar("insert into contractors(companyname) values(@p0) returning contractorid", u))
        Db.Exec("insert into grantoffices(grantofficeid, name) values(@p0, @p0)", u)
        Db.Exec("insert into granttypes(granttypeid) values(@p0 || '1'), (@p0 || '2')", u)
        Dim a As String = AddCase(u, "N")
        ' b copies a's applidn, so both cases share the client, address and postcode, and only the
        ' fields set below tell them apart.
        Dim b As String = CStr(Db.Scalar("insert into cases(applidn) select applidn from cases where caseid = @p0 returning caseid", a))
        Dim sql As String = "update cases set granttypeid = @p1 || @p2, ogsgranttypeid = @p1 || @p3, ogrefnum = 'R' || @p2 || @p1, ogsrefnum = 'R' || @p3 || @p1, " &
                            "stage = 'SL21', grantofficeid = @p1, ta = @p4, contractorid = @p5 where caseid = @p0"
        ' For a: granttypeid u1, ogsgranttypeid u2, ogrefnum R1u, ogsrefnum R2u; b gets the
        ' reverse, so granttypeid u2 and ogrefnum R2u.
        Db.Exec(sql, a, u, "1", "2", ta, contractor)
        Db.Exec(sql, b, u, "2", "1", ta, contractor)
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("Search/frmAllCases.aspx")
        ' Ref number 2u matches inside R2u and the address is typed in lower case with a leading
        ' space; on the main fields only b has R2u and type u2.
        web.Post("txtRefNum", "2" & u, "ddlGrantType", u & "2", "txtAddress", " " & u.ToLower & " road", "txtPostcode", u,
                 "ddlGO", u, "ddlStage", "SL21", "ddlTA", ta.ToString, "ddlContractor", contractor.ToString, "btnSearch", "Search")
        AssertShown(web, 1, {b}, {a})
        ' With these options the ref number and grant type are matched against the ogs fields
        ' instead, where a holds R2u and u2 and b does not.
        web.Post("chkSimRefNum", "on", "chkSimGrantType", "on", "btnSearch", "Search")
        AssertShown(web, 1, {a}, {b})
        web.GetPage("Search/frmAllCases.aspx")
        ' A fresh page clears the earlier filters, so the case id alone picks b.
        web.Post("txtCaseID", b, "btnSearch", "Search")
        AssertShown(web, 1, {b}, {a})
    End Sub

    <Fact>
    Public Sub TheExportHoldsTheSearchedCasesWithTheFilterLabels()
        Dim login As String = Uid()
        Dim ha As Integer = Db.AddUser(login, "pw", "HA")
        Dim surname As String = Uid()
        Dim ids() As String = {AddCase(surname, "N", ha), AddCase(surname, "N", ha), AddCase(surname, "A", ha)}
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("Search/frmAllCases.aspx")
        ' One record a page, yet the export lists both N cases, so it follows the search filters
        ' and not the paging.
        web.Post("txtSurname", surname, "ddlHA", ha.ToString, "ddlStatus", "N", "txtRecordsPerPage", "1", "btnSearch", "Search")
        web.GetPage("Search/frmPrintAllCases.aspx")
        Assert.Contains("&nbsp;" & ids(0) & "<", web.Html)
        Assert.Contains("&nbsp;" & ids(1) & "<", web.Html)
        Assert.DoesNotContain(ids(2), web.Html)
        Assert.Equal(surname, web.Text("lblSurname"))
        ' The HA label is the HA's login followed by Tester.
        Assert.Equal(login & " Tester", web.Text("lblHA"))
        Assert.Equal("Normal", web.Text("lblStatusText"))
        Assert.Equal("Ref. Num", web.Text("lblRefNumLabel"))
        Assert.Equal("System Administrator", web.Text("lblUser"))
    End Sub

    <Fact>
    Public Sub AnHASeesOnlyHisCasesOfTheStatusAsked()
        Dim login As String = Uid()
        Dim ha As Integer = Db.AddUser(login, "pw", "HA")
        Dim normal() As String = {AddCase(Uid(), "N", ha), AddCase(Uid(), "N", ha)}
        Dim immediate As String = AddCase(Uid(), "IA", ha)
        Dim others As String = AddCase(Uid(), "N", Db.AddUser(Uid(), "pw", "HA"))
        Dim web As WebSession = WebSession.LoggedIn(login, "pw")
        web.GetPage("Search/frmMyCases.aspx?status=N")
        Assert.Equal("Normal", web.Text("lblStatus"))
        AssertShown(web, 2, normal, {immediate, others})
        web.GetPage("Search/frmMyCases.aspx?status=IA")
        AssertShown(web, 1, {immediate}, {normal(0), normal(1), others})
        ' An administrator asking for an HA's own list gets a script sending the whole frameset to
        ' login with errid 11.
        Assert.Contains("window.parent.location=""/CAMS/frmLogin.aspx?errid=11""", WebSession.LoggedIn("admin", "admin").GetPage("Search/frmMyCases.aspx?status=N"))
    End Sub

End Class
