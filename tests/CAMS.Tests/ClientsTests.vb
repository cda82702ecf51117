''' <summary>
''' Drives the client entry, client search, popup and print pages through a logged-in WebSession,
''' and checks each outcome both in the returned HTML and directly in the database through Db. Each
''' test builds its own rows from a fresh Tag, so its NI numbers and surnames differ from those of
''' any other test or run. AddClient and SearchThree seed clients, and Count and Rows read results
''' back. The tests drive the pages through hidden fields: hdEvent names the server action (save,
''' close, cancel, selrow, openclient, updcontrol), and hdAction D turns a save into a delete. A
''' session keeps the last page's Html and Url, so each Post submits the form that was loaded last.
''' </summary>
Public Class ClientsTests

    Private Shared Function Tag() As String
        ' Formats a new GUID as 32 hex digits with "N", then keeps the first eight uppercased, for
        ' example "3F9A0C1B", which tests append to keys and surnames.
        Return Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper
    End Function

    Private Shared Sub AddClient(ByVal ni As String, ByVal surname As String, Optional ByVal address As String = "1 TEST ROAD")
        ' Inserts straight into the table without going through the page, always with the name
        ' ANN; the @p0..@p2 markers bind by position to Db's p0, p1, p2 parameters.
        Db.Exec("insert into clients(applidn, surname, name, address) values(@p0, @p1, 'ANN', @p2)", ni, surname, address)
    End Sub

    Private Shared Function Count(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        ' count(*) comes back from PostgreSQL as a boxed 64-bit integer, so it is converted to let
        ' asserts compare it with plain Integer literals.
        Return Convert.ToInt32(Db.Scalar(sql, values))
    End Function

    Private Shared Function Rows(ByVal web As WebSession) As Integer
        ' Counts grid rows by their fnSelRow( call followed by a digit; popup rows call
        ' fnSetClient instead, so they count as zero.
        Return Regex.Matches(web.Html, "fnSelRow\(\d").Count
    End Function

    <Fact>
    Public Sub ANewClientIsSavedAndOpensAgainWithEveryField()
        Dim t As String = Tag()
        ' Gives the OT professional a full address and postcode, so selecting it on the client
        ' page has values to copy into the D-client fields.
        Dim ot As Integer = CInt(Db.Scalar("insert into professionals(surname, name, profession, address, postcode, email, telephone) values(@p0, 'OT', 'OT', '9 CARE ST', 'OT1 1AA', 'ot@x.org', '0111') returning professionalid", "OT" & t))
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("New/frmClients.aspx")
        ' Opening a blank client page reserves an id of TMP plus six digits and records it in
        ' generatedclientids, exactly once.
        Dim generated As String = web.Field("txtAppNINumber")
        Assert.Matches("^TMP\d{6}$", generated)
        Assert.Equal(1, Count("select count(*) from generatedclientids where clientid = @p0", generated))
        ' The OT option text shows the name and then the surname, here "OT OT" followed by the
        ' tag.
        Assert.Contains(">OT OT" & t & "<", web.Html)
        ' The auto postback on ddlOTName copies the chosen professional's address into
        ' txtDClientsAddress.
        web.PostBack("ddlOTName", "ddlOTName", ot.ToString)
        Assert.Equal("9 CARE ST", web.Field("txtDClientsAddress"))
        ' Simulates a professional added after the page loaded: updcontrol with the new id in
        ' hdTemp rebinds the list, selects that id, fills its address and clears hdEvent so later
        ' posts do not repeat the event.
        Dim added As Integer = CInt(Db.Scalar("insert into professionals(surname, profession, address) values(@p0, 'OT', '7 NEW ST') returning professionalid", "NEWOT" & t))
        web.Post("hdEvent", "updcontrol", "hdTemp", added.ToString)
        Assert.Equal(added.ToString, web.Field("ddlOTName"))
        Assert.Equal("7 NEW ST", web.Field("txtDClientsAddress"))
        Assert.Equal("", web.Field("hdEvent"))

        Dim ni As String = "NI" & t
        ' Pairs of field name and posted value; the read-back loop below steps through it two at a
        ' time, so it must keep an even length.
        Dim values() As String = {"ddlTitle", "MRS", "ddlGender", "F", "txtSurname", "SMITH" & t, "txtName", "JANE",
            "ddlEthnicity", "2", "ddlReligion", "3", "ddlMaritalStatus", "6", "txtAppNINumber", ni,
            "txtAddress", "12 High Street", "txtPostcode", "AB1 2CD", "txtPartnerNINumber", "PN123", "txtMobile", "0777",
            "txtTelephone", "0123", "txtAppEmail", "j@x.org", "txtAppBirthDate", "05/03/1940", "txtPartBirthDate", "06/04/1942",
            "chkPension", "on", "chkPensionCredit", "on", "chkOccupPension", "on", "chkIncomeSupport", "on", "chkOtherIncome", "on",
            "Savings", "rbLessThan", "txtMoreLessThan", "1234.50", "ddlOTName", ot.ToString, "txtAgeProperty", "80",
            "ddlGenProType", "5", "ddlTenure", "1", "chkMortgage", "on", "chkLoftInsulation", "on", "chkClientWithOccup", "on",
            "txtNameOnDeeds", "Jane Smith", "txtWhereHeld", "Bank", "chkProveTitle", "on", "chkMortgageConsent", "on",
            "chkLandlordConsent", "on", "chkTenancyAgree", "on", "Deeds", "rbClient",
            "txtContact1", "SON", "txtContact2", "DAUGHTER", "txtContact3", "GP", "txtComments", "Needs a stairlift"}
        Dim post As New List(Of String)(values)
        ' The save event is added only to the posted list, not to values, because hdEvent is not
        ' expected to come back with that value when the client is reopened.
        post.AddRange({"hdEvent", "save"})
        web.Post(post.ToArray)
        Assert.Equal("Client has been created successfully", web.Text("lblMessage"))
        ' Reads the href of the lnkReturn anchor tag.
        Dim back As String = WebSession.Attr(Regex.Match(web.Html, "<a[^>]*id=""lnkReturn""[^>]*>").Value, "href")
        ' The return link reopens the client in update mode under the posted NI number, not under
        ' the generated TMP id.
        Assert.Equal("/CAMS/New/frmClients.aspx?action=u&clientid=" & ni, back)
        ' addedby is filled from the logged-in user's login.
        Assert.Equal("admin", Db.Scalar("select addedby from clients where applidn = @p0", ni))

        web.GetPage(back)
        ' Reopens the saved client and checks that every posted field comes back with the same
        ' value.
        Dim fields As Dictionary(Of String, String) = WebSession.FormFields(web.Html)
        For i As Integer = 0 To values.Length - 1 Step 2
            Assert.True(fields.ContainsKey(values(i)), values(i))
            ' The field name is prefixed to both sides so a failure shows which field differs; a
            ' leading CR or LF is trimmed because a textarea's value can come back starting with a
            ' line break.
            Assert.Equal(values(i) & "=" & values(i + 1), values(i) & "=" & fields(values(i)).TrimStart(ChrW(13), ChrW(10)))
        Next
        ' The postcode was never posted; it is filled from the selected OT professional's record.
        Assert.Equal("OT1 1AA", fields("txtDClientsPostcode"))
        Assert.Equal(ni, fields("hdClientId"))
    End Sub

    <Fact>
    Public Sub ASameNINumberOrSameSurnameAndAddressIsRefused()
        Dim t As String = Tag()
        AddClient("ID" & t, "DUP" & t, "5 Mill Lane")
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("New/frmClients.aspx")
        ' The lowercase "id" prefix still matches the stored "ID" one, so the NI number check
        ' ignores case.
        web.Post("txtAppNINumber", "id" & t, "txtSurname", "OTHER" & t, "hdEvent", "save")
        Assert.Equal("There is a client using the same Applicant NI number", web.Text("lblMessage"))
        web.GetPage("New/frmClients.aspx")
        ' A new NI number with the same surname and address, differing only in case, is still
        ' caught as a likely duplicate.
        web.Post("txtAppNINumber", "NEW" & t, "txtSurname", "dup" & t, "txtAddress", "5 MILL LANE", "hdEvent", "save")
        Assert.Equal("There is a client with similar address and surname. Verify these fields", web.Text("lblMessage"))
        ' Neither refused attempt stored a client.
        Assert.Equal(0, Count("select count(*) from clients where applidn = @p0", "NEW" & t))
    End Sub

    <Fact>
    Public Sub AnUpdateMayChangeTheNINumberUnlessItIsTakenOrTheClientIsGone()
        Dim t As String = Tag()
        AddClient("OLD" & t, "UPD" & t)
        AddClient("TKN" & t, "TAKEN" & t)
        ' A case linked to the old NI number, used below to check that renaming the client carries
        ' its cases along.
        Dim caseId As String = Db.Scalar("insert into cases(applidn) values(@p0) returning caseid", "OLD" & t).ToString
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("New/frmClients.aspx?action=u&clientid=OLD" & t)
        Assert.Equal("UPD" & t, web.Field("txtSurname"))
        ' Changing the NI number to one that another client already uses is refused.
        web.Post("txtAppNINumber", "TKN" & t, "hdEvent", "save")
        Assert.StartsWith("Applicant NI number already exists", web.Text("lblMessage"))

        web.GetPage("New/frmClients.aspx?action=u&clientid=OLD" & t)
        ' Saving with a free NI number renames the client, so no row is left under the old number
        ' and the new name is stored.
        web.Post("txtAppNINumber", "NEW" & t, "txtName", "BOB", "hdEvent", "save")
        Assert.Equal("Client has been updated successfully", web.Text("lblMessage"))
        Assert.Equal(0, Count("select count(*) from clients where applidn = @p0", "OLD" & t))
        Assert.Equal("BOB", Db.Scalar("select name from clients where applidn = @p0", "NEW" & t))
        ' The linked case now points at the new NI number.
        Assert.Equal("NEW" & t, Db.Scalar("select applidn from cases where caseid = @p0", caseId))

        ' The page is loaded first and the client is renamed behind its back, so the save refers
        ' to an NI number that is gone.
        web.GetPage("New/frmClients.aspx?action=u&clientid=TKN" & t)
        Db.Exec("update clients set applidn = @p0 where applidn = @p1", "GONE" & t, "TKN" & t)
        web.Post("hdEvent", "save")
        Assert.Equal("Client ID does not exist in database. Make sure you have selected a client properly", web.Text("lblMessage"))
    End Sub

    <Fact>
    Public Sub AClientIsDeletedOnceAndItsCasesKeepIt()
        Dim t As String = Tag()
        AddClient("DEL" & t, "DEL" & t)
        AddClient("CAS" & t, "CAS" & t)
        Db.Exec("insert into cases(applidn) values(@p0)", "CAS" & t)
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("New/frmClients.aspx?action=u&clientid=DEL" & t)
        ' Keeps the update page's HTML so the same delete can be submitted a second time after it
        ' has succeeded.
        Dim page As String = web.Html
        web.Post("hdAction", "D", "hdEvent", "save")
        Assert.Equal("Client has been deleted successfully", web.Text("lblMessage"))
        Assert.Equal(0, Count("select count(*) from clients where applidn = @p0", "DEL" & t))
        ' Restoring both Html and Url makes the next Post resubmit the old form, as a stale
        ' browser tab would.
        web.Html = page
        web.Url = New Uri(New Uri(WebSession.BaseUrl), "New/frmClients.aspx?action=u&clientid=DEL" & t)
        web.Post("hdAction", "D", "hdEvent", "save")
        Assert.StartsWith("Client ID does not exist", web.Text("lblMessage"))
        web.GetPage("New/frmClients.aspx?action=u&clientid=CAS" & t)
        ' A client that still has a case cannot be deleted: the page shows its generic error and
        ' the row stays.
        web.Post("hdAction", "D", "hdEvent", "save")
        Assert.Equal("Unexpected error has occurred during the origin page process", web.Text("lblMessage"))
        Assert.Equal(1, Count("select count(*) from clients where applidn = @p0", "CAS" & t))
    End Sub

    <Fact>
    Public Sub CancelAndCloseReleaseOnlyTheGeneratedID()
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("New/frmClients.aspx")
        Dim first As String = web.Field("txtAppNINumber")
        ' Closing a blank client page deletes its reserved generated id.
        web.Post("hdEvent", "close")
        Assert.Equal(0, Count("select count(*) from generatedclientids where clientid = @p0", first))
        web.GetPage("New/frmClients.aspx")
        Dim second As String = web.Field("txtAppNINumber")
        ' Each new page reserves a different id.
        Assert.NotEqual(first, second)
        web.Post("hdEvent", "cancel")
        ' Cancel on a new client redirects home and also releases that page's reserved id.
        Assert.EndsWith("/CAMS/frmHome.aspx", web.Url.AbsolutePath)
        Assert.Equal(0, Count("select count(*) from generatedclientids where clientid = @p0", second))

        Dim t As String = Tag()
        AddClient("KEEP" & t, "KEEP" & t)
        web.GetPage("New/frmClients.aspx?action=u&clientid=KEEP" & t)
        ' Cancel on an existing client's page leaves the stored client untouched.
        web.Post("hdEvent", "cancel")
        Assert.Equal(1, Count("select count(*) from clients where applidn = @p0", "KEEP" & t))
    End Sub

    ''' <summary>
    ''' Seeds SA, SB and SC with surnames SRCH plus the tag plus A, B or C, and SX with a surname
    ''' that does not match, then searches the lowercase "srch" prefix at two rows per page. Three
    ''' clients match across two pages, and the HTML of the search result is returned.
    ''' </summary>
    Private Shared Function SearchThree(ByVal web As WebSession, ByVal t As String) As String
        For Each c As String In {"A", "B", "C"}
            AddClient("S" & c & t, "SRCH" & t & c)
        Next
        ' SB is the only seeded client with pension set to Y and a savings amount, used by the
        ' pension filter and the currency format check.
        Db.Exec("update clients set pension = 'Y', savings = 'M', savingamount = 2500 where applidn = @p0", "SB" & t)
        AddClient("SX" & t, "OTHER" & t)
        web.GetPage("Search/frmSClient.aspx")
        Return web.Post("txtSurname", "srch" & t, "txtRecordsPerPage", "2", "btnSearch", "Search")
    End Function

    <Fact>
    Public Sub TheClientSearchFiltersAndPages()
        Dim t As String = Tag()
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        SearchThree(web, t)
        ' Three matches at two per page give two pages, with two rows on the first.
        Assert.Equal("3", web.Text("lblTotalRecords"))
        Assert.Equal("2", web.Text("lblTotalPages"))
        Assert.Equal(2, Rows(web))
        Assert.Contains("SRCH" & t & "A", web.Html)
        ' SB's 2500 savings amount is shown in pounds with a thousands separator and two decimals.
        Assert.Contains("£2,500.00", web.Html)
        ' The PagingBar1 postback with argument 2 shows page two, which holds only the third
        ' client, C.
        web.Post("__EVENTTARGET", "PagingBar1", "__EVENTARGUMENT", "2")
        Assert.Equal(1, Rows(web))
        Assert.Contains("SRCH" & t & "C", web.Html)
        Assert.DoesNotContain("SRCH" & t & "A", web.Html)

        ' SA's birth date becomes 81 × 365 days back, so its age is over 79 and only SA passes the
        ' older-than-79 filter. The surname filter still applies, because the earlier form values
        ' are posted again.
        Db.Exec("update clients set appldob = current_date - 365 * 81 where applidn = @p0", "SA" & t)
        Db.Exec("insert into cases(applidn, ogcvisited) values(@p0, '2020-03-15')", "SC" & t)
        web.Post("OYThan", "rbOlder", "txtAppAge", "79", "btnSearch", "Search")
        Assert.Equal("1", web.Text("lblTotalRecords"))
        Assert.Contains("SRCH" & t & "A", web.Html)
        ' Clearing the age filter and giving a visited-date range that covers SC's case leaves
        ' only SC.
        web.Post("OYThan", "", "txtAppAge", "", "txtFchVisitedIni", "01/03/2020", "txtFchVisitedFin", "31/03/2020", "btnSearch", "Search")
        Assert.Equal("1", web.Text("lblTotalRecords"))
        Assert.Contains("SRCH" & t & "C", web.Html)
        ' With the date range cleared, the pension filter leaves only SB.
        web.Post("txtFchVisitedIni", "", "txtFchVisitedFin", "", "chkWPension", "on", "btnSearch", "Search")
        Assert.Equal("1", web.Text("lblTotalRecords"))
        Assert.Contains("SRCH" & t & "B", web.Html)
        web.GetPage("Search/frmSClient.aspx")
        ' On a fresh search page, the savings-less filter with 3000 matches none of these clients,
        ' and the results grid is not rendered at all.
        web.Post("txtSurname", "SRCH" & t, "Saving", "rbLess", "txtMoreLessThan", "3000", "btnSearch", "Search")
        Assert.Contains("No clients found", web.Html)
        Assert.DoesNotContain("id=""dgResults""", web.Html)
    End Sub

    <Fact>
    Public Sub ARowIsOpenedOrPickedInThePopup()
        Dim t As String = Tag()
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        SearchThree(web, t)
        ' Row index 1 is the second row of the first page, which is SB; the page puts its id in
        ' hdItemID and marks the selection.
        web.Post("hdEvent", "selrow", "hdRowId", "1")
        Assert.Equal("SB" & t, web.Field("hdItemID"))
        Assert.Contains("PAGE_GRID_ITEM_SELECTED", web.Html)
        ' openclient redirects to the client page for the selected id.
        web.Post("hdEvent", "openclient")
        Assert.Contains("/CAMS/New/frmClients.aspx", web.Url.AbsolutePath)
        Assert.Equal("SRCH" & t & "B", web.Field("txtSurname"))

        ' In popup mode, rows call fnSetClient with the client id instead of fnSelRow, there is no
        ' open button, and cancel answers with a script that closes the window.
        web.GetPage("Search/frmSClient.aspx?event=popup")
        web.Post("txtSurname", "SRCH" & t & "A", "btnSearch", "Search")
        Assert.Contains("fnSetClient('SA" & t & "')", web.Html)
        Assert.Equal(0, Rows(web))
        Assert.DoesNotContain("id=""btnOpen""", web.Html)
        Assert.Contains("window.close()", web.Post("hdEvent", "cancel"))
    End Sub

    <Fact>
    Public Sub TheDownloadHoldsTheSearchedRows()
        Dim t As String = Tag()
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        SearchThree(web, t)
        ' The print page takes no criteria in its URL; it lists the rows of the last search made
        ' in this same session.
        web.GetPage("Search/frmPrintSClients.aspx")
        For Each c As String In {"A", "B", "C"}
            Assert.Contains("&nbsp;S" & c & t, web.Html)
        Next
        Assert.DoesNotContain("SX" & t, web.Html)
        Assert.Contains("£2,500.00", web.Html)
        ' The criterion is echoed in lblSurname as it was typed, in lowercase.
        Assert.Equal("srch" & t, web.Text("lblSurname"))
    End Sub

End Class
