''' <summary>
''' Tests the administrator maintenance pages for professionals, contractors, grant offices and
''' grant types, plus paging on the users settings page. Each test posts through WebSession and
''' checks stored rows with Db. Most tests first delete rows with their fixed MNT-prefixed keys, so
''' a rerun starts from the same state. RowOf and SelectRow find a grid row by its visible text and
''' select it. After a selection, a save without hdAction updates that record, and with hdAction D
''' it deletes it.
''' </summary>
Public Class MaintenanceTests

    ''' <summary>Logs in as the administrator and opens the maintenance page.</summary>
    Private Shared Function Open(ByVal page As String) As WebSession
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("Maintenance/" & page)
        Return web
    End Function

    ''' <summary>The grid row index fnSelRow sends for the row showing the text.</summary>
    Private Shared Function RowOf(ByVal web As WebSession, ByVal text As String) As String
        ' Singleline lets the pattern span line breaks, and the lazy match stops each row at its
        ' own closing tag; a row matches only when some element's whole text equals the given
        ' text. Nothing is returned when no row matches.
        For Each row As Match In Regex.Matches(web.Html, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline)
            If row.Value.Contains(">" & text & "<") Then Return Regex.Match(row.Value, "fnSelRow\((\d+)\)").Groups(1).Value
        Next
        Return Nothing
    End Function

    ''' <summary>Selects the row showing the text, as its view link does.</summary>
    Private Shared Sub SelectRow(ByVal web As WebSession, ByVal text As String)
        Dim row As String = RowOf(web, text)
        Assert.NotNull(row)
        web.Post("hdEvent", "selrow", "hdRowId", row)
    End Sub

    ''' <summary>The name of the advisor check box whose hidden field holds the user id.</summary>
    Private Shared Function AdvisorBox(ByVal web As WebSession, ByVal userId As Integer) As String
        ' Matches the hidden input whose name ends in hdHAID or hdTAID and whose value is the user
        ' id. The check box name is built from the same prefix, so "prefix" plus hdTAID gives
        ' "prefix" plus chkTA. When nothing matches, the result is just "chkA".
        Dim m As Match = Regex.Match(web.Html, "<input name=""([^""]*)hd([HT])AID""[^>]*value=""" & userId & """")
        Return m.Groups(1).Value & "chk" & m.Groups(2).Value & "A"
    End Function

    <Fact>
    Public Sub AProfessionalIsAddedFoundEditedAndDeleted()
        Db.Exec("delete from professionals where surname = 'MNTSMITH'")
        Dim web As WebSession = Open("frmProfessionals.aspx")
        ' Padded, lowercase input is stored trimmed and uppercased, as the query on MNTSMITH and
        ' ANN relies on.
        web.Post("hdEvent", "save", "txtSurname", " mntsmith ", "txtName", "ann", "ddlProfession", "OT", "txtAddress", "1 Street",
                 "txtPostcode", "ab1 2cd", "txtEmail", "a@b.uk", "txtTelephone", "0123", "txtMobile", "0777")
        Assert.Equal("OT", Db.Scalar("select profession from professionals where surname = 'MNTSMITH' and name = 'ANN'"))
        SelectRow(web, "MNTSMITH")
        ' The postcode comes back uppercased, while the email keeps its case.
        Assert.Equal("AB1 2CD", web.Field("txtPostcode"))
        Assert.Equal("a@b.uk", web.Field("txtEmail"))
        Assert.Matches("<option selected=""selected"" value=""OT"">", web.Html)
        ' Only the changed fields are given; the rest of the selected record's form is posted
        ' again unchanged, so the save updates that record.
        web.Post("hdEvent", "save", "txtName", "beth", "ddlProfession", "SURV")
        Assert.Equal("SURV", Db.Scalar("select profession from professionals where surname = 'MNTSMITH' and name = 'BETH'"))
        Assert.Equal("BETH", web.Field("txtName"))
        web.Post("hdEvent", "save", "hdAction", "D")
        ' count(*) is bigint, so the expected value is the Long 0L.
        Assert.Equal(0L, Db.Scalar("select count(*) from professionals where surname = 'MNTSMITH'"))
        Assert.Null(RowOf(web, "MNTSMITH"))
        ' After the delete, the row is gone from the grid and the form is cleared.
        Assert.Equal("", web.Field("txtSurname"))
    End Sub

    <Fact>
    Public Sub AContractorKeepsTheVatRuleAndTheValueOfWork()
        Db.Exec("delete from contractors where companyname = 'MNTBUILD'")
        Dim web As WebSession = Open("frmContractors.aspx")
        web.Post("hdEvent", "save", "txtCompanyName", "mntbuild", "txtContactName", "joe", "ddlPreLocation", "2", "ddlWarranty", "3",
                 "txtVATNumber", "GB1", "txtValueWork", "1234.5", "txtPostcode", "cd3")
        ' With chkVatRegistered not posted, vatreg is N and the VAT number is stored empty even
        ' though GB1 was posted. It is empty rather than null, because a null would make the whole
        ' concatenation null. 1234.5 is stored as 1234.50.
        Assert.Equal("N|*|1234.50|2|3", Db.Scalar("select vatreg || '|*' || vatnumber || '|' || valuework || '|' || location || '|' || warrantyid from contractors where companyname = 'MNTBUILD'"))
        Assert.Contains(">£1,234.50<", web.Html)
        SelectRow(web, "MNTBUILD")
        Assert.Equal("JOE", web.Field("txtContactName"))
        Assert.Equal("1234.50", web.Field("txtValueWork"))
        ' Ticking the VAT box keeps GB2, and an empty value of work is stored as null, which
        ' coalesce turns into an empty string.
        web.Post("hdEvent", "save", "chkVatRegistered", "on", "txtVATNumber", "GB2", "txtValueWork", "")
        Assert.Equal("Y|*GB2|", Db.Scalar("select vatreg || '|*' || vatnumber || '|' || coalesce(valuework::text, '') from contractors where companyname = 'MNTBUILD'"))
        Assert.Matches("<input[^>]*id=""chkVatRegistered""[^>]*checked", web.Html)
        web.Post("hdEvent", "save", "hdAction", "D")
        Assert.Equal(0L, Db.Scalar("select count(*) from contractors where companyname = 'MNTBUILD'"))
    End Sub

    <Fact>
    Public Sub AGrantOfficeKeepsItsTickedAdvisors()
        ' Three advisor users, of which only the HA one and the TA one are ticked, so the office
        ' should have exactly those two.
        Dim ha As Integer = Db.AddUser("goha4", "pw", "HA")
        Dim ta As Integer = Db.AddUser("gota4", "pw", "TA")
        Db.AddUser("gohb4", "pw", "HA")
        Db.Exec("delete from grantoffices where grantofficeid = 'MNTGO'")
        Dim web As WebSession = Open("frmGrantOffices.aspx")
        web.Post("hdEvent", "save", "txtGrantOffice", "maint office", "txtAbbrev", "mntgo", "txtAddress", "1 Road", "txtPostcode", "ab1",
                 AdvisorBox(web, ha), "on", AdvisorBox(web, ta), "on")
        ' string_agg orders the access groups, so the result is the fixed string "HA TA".
        Assert.Equal("HA TA", Db.Scalar("select string_agg(accessgroup, ' ' order by accessgroup) from grantoffice_advisors where grantofficeid = 'MNTGO'"))
        SelectRow(web, "MNTGO")
        Assert.Equal("MAINT OFFICE", web.Field("txtGrantOffice"))
        ' Selecting the office shows exactly two checked boxes, the saved advisors.
        Assert.Equal(2, Regex.Matches(web.Html, "type=""checkbox""[^>]*checked").Count)
        web.Post("hdEvent", "save", "txtGrantOffice", "new office")
        ' Renaming the office keeps both advisor links, found here through the new name.
        Assert.Equal(2L, Db.Scalar("select count(*) from grantoffice_advisors a join grantoffices g using (grantofficeid) where g.name = 'NEW OFFICE'"))
        web.Post("hdEvent", "save", "hdAction", "D")
        Assert.Equal(0L, Db.Scalar("select count(*) from grantoffices where grantofficeid = 'MNTGO'"))
    End Sub

    <Fact>
    Public Sub AGrantTypeIsAddedFoundEditedAndDeleted()
        Db.Exec("delete from granttypes where granttypeid = 'MNTGT'")
        Dim web As WebSession = Open("frmGrantTypes.aspx")
        web.Post("hdEvent", "save", "txtGrantType", "maint grant", "txtAbbreviation", "mntgt", "txtThreshold", "5")
        Assert.Equal("MAINT GRANT|5", Db.Scalar("select description || '|' || threshold from granttypes where granttypeid = 'MNTGT'"))
        SelectRow(web, "MNTGT")
        Assert.Equal("MAINT GRANT", web.Field("txtGrantType"))
        web.Post("hdEvent", "save", "txtThreshold", "7")
        ' The threshold column comes back as an Integer, so it compares with 7 and not with a
        ' Long.
        Assert.Equal(7, Db.Scalar("select threshold from granttypes where granttypeid = 'MNTGT'"))
        Assert.Equal("7", web.Field("txtThreshold"))
        web.Post("hdEvent", "save", "hdAction", "D")
        Assert.Equal(0L, Db.Scalar("select count(*) from granttypes where granttypeid = 'MNTGT'"))
    End Sub

    <Fact>
    Public Sub ADuplicateOrVanishedAbbreviationIsReported()
        Db.Exec("delete from granttypes where granttypeid = 'MNTDUP'")
        Db.Exec("insert into granttypes(granttypeid, description, threshold) values('MNTDUP', 'DUP', 1)")
        Dim web As WebSession = Open("frmGrantTypes.aspx")
        ' The lowercase abbreviation still hits the existing MNTDUP, and the stored description is
        ' left as it was.
        web.Post("hdEvent", "save", "txtGrantType", "other", "txtAbbreviation", "mntdup", "txtThreshold", "2")
        Assert.Equal("Already exists in database", web.Text("lblValAbbrev"))
        Assert.Equal("DUP", Db.Scalar("select description from granttypes where granttypeid = 'MNTDUP'"))
        SelectRow(web, "MNTDUP")
        ' The row is removed after it was selected, so the save points at a record that no longer
        ' exists.
        Db.Exec("delete from granttypes where granttypeid = 'MNTDUP'")
        web.Post("hdEvent", "save")
        Assert.Equal("Doesn't exist in database", web.Text("lblValAbbrev"))

        Db.Exec("delete from grantoffices where grantofficeid = 'MNTDUPGO'")
        Db.Exec("insert into grantoffices(grantofficeid, name) values('MNTDUPGO', 'DUP OFFICE')")
        web.GetPage("Maintenance/frmGrantOffices.aspx")
        web.Post("hdEvent", "save", "txtGrantOffice", "other", "txtAbbrev", "mntdupgo")
        Assert.Equal("Already exists in database", web.Text("lblValAbbrev"))
        SelectRow(web, "MNTDUPGO")
        Db.Exec("delete from grantoffices where grantofficeid = 'MNTDUPGO'")
        ' For grant offices the same missing-record message comes from a delete rather than an
        ' update.
        web.Post("hdEvent", "save", "hdAction", "D")
        Assert.Equal("Doesn't exist in database", web.Text("lblValAbbrev"))
    End Sub

    <Fact>
    Public Sub TheProfessionFilterListsOnlyThatProfession()
        Db.Exec("delete from professionals where surname in ('MNTOT', 'MNTARCH')")
        Db.Exec("insert into professionals(surname, name, profession) values('MNTOT', 'A', 'OT'), ('MNTARCH', 'B', 'ARCH')")
        ' The lowercase profession in the query string filters the list, and the total matches the
        ' stored count of OT rows.
        Dim web As WebSession = Open("frmProfessionals.aspx?profession=ot")
        Assert.NotNull(RowOf(web, "MNTOT"))
        Assert.Null(RowOf(web, "MNTARCH"))
        Assert.Equal(Db.Scalar("select count(*) from professionals where profession = 'OT'").ToString, web.Text("lblTotalRecords"))
        Assert.Matches("<option selected=""selected"" value=""OT"">", web.Html)
    End Sub

    <Fact>
    Public Sub TheListPagesAndChangesItsSize()
        Dim web As WebSession = Open("frmGrantTypes.aspx")
        ' At one row per page, the page count equals the record count.
        web.Post("txtRecordsPerPage", "1")
        Dim total As String = Db.Scalar("select count(*) from granttypes").ToString
        Assert.Equal(total, web.Text("lblTotalRecords"))
        Assert.Equal(total, web.Text("lblTotalPages"))
        web.PostBack("PagingBar1", "__EVENTARGUMENT", "2")
        ' Page two shows the second row in description, then id order, which is the order the grid
        ' is expected to use.
        Assert.NotNull(RowOf(web, Db.Scalar("select granttypeid from granttypes order by description, granttypeid offset 1 limit 1").ToString))
        Assert.Equal(1, Regex.Matches(web.Html, "fnSelRow\(\d").Count)
    End Sub

    <Fact>
    Public Sub AnUpdateOnALaterPageKeepsItsRecordAndABadPageSizeIsReset()
        Db.Exec("insert into contractors(companyname) values('MNTPGA'), ('MNTPGB')")
        Db.Exec("insert into professionals(surname, name, profession) values('MNTPGA', 'A', 'OT'), ('MNTPGB', 'B', 'OT')")
        Db.Exec("insert into grantoffices(grantofficeid, name) values('MNTPGA', 'MNTPGA'), ('MNTPGB', 'MNTPGB') on conflict do nothing")
        ' Maps each page to the field that shows the selected record's id.
        Dim pages As New Dictionary(Of String, String) From {
            {"Maintenance/frmContractors.aspx", "hdItemID"}, {"Maintenance/frmProfessionals.aspx", "hdItemID"},
            {"Maintenance/frmGrantOffices.aspx", "txtAbbrev"}, {"Maintenance/frmGrantTypes.aspx", "txtAbbreviation"}, {"Settings/frmUsers.aspx", "hdItemID"}}
        For Each page As KeyValuePair(Of String, String) In pages
            Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
            web.GetPage(page.Key)
            ' An oversized page size does not fail; it is reset to 100.
            web.Post("txtRecordsPerPage", "99999999999")
            Assert.Equal("100", web.Field("txtRecordsPerPage"))
            web.Post("txtRecordsPerPage", "1")
            web.PostBack("PagingBar1", "__EVENTARGUMENT", "2")
            ' Selects row 0 of page two at one row per page, so the record is not the first one in
            ' the list.
            web.Post("hdEvent", "selrow", "hdRowId", "0")
            Dim id As String = web.Field(page.Value)
            ' The users form is saved with its password box filled from hdPassword.
            web.Post("hdEvent", "save", "txtPassword", web.Field("hdPassword"))
            ' After the save the same record is still shown, rather than the row at that index on
            ' the first page.
            Assert.Equal(id, web.Field(page.Value))
        Next
    End Sub

    <Fact>
    Public Sub APopUpPicksAProfessionalOrAContractorAndCancelCloses()
        Dim prof As Integer = CInt(Db.Scalar("insert into professionals(surname, name, profession) values('MNTPOP', 'P', 'ARCH') returning professionalid"))
        Dim web As WebSession = Open("frmProfessionals.aspx?event=popup")
        ' In popup mode each row calls fnSetProfessional with its id, and the menu mnuCams is left
        ' out.
        Assert.Contains("fnSetProfessional(" & prof & ")", web.Html)
        Assert.DoesNotContain("mnuCams", web.Html)
        Assert.Contains("window.close();", web.Post("hdEvent", "cancel"))
        Dim contractor As Integer = CInt(Db.Scalar("insert into contractors(companyname) values('MNTPOPC') returning contractorid"))
        web.GetPage("Maintenance/frmContractors.aspx?event=popup")
        Assert.Contains("fnSetContractor(" & contractor & ")", web.Html)
        Assert.DoesNotContain("mnuCams", web.Html)
        web.GetPage("Maintenance/frmContractors.aspx")
        ' Outside popup mode, no row carries the fnSetContractor call.
        Assert.DoesNotContain("fnSetContractor(" & contractor & ")", web.Html)
        web.Post("hdEvent", "cancel")
        Assert.EndsWith("/CAMS/frmHome.aspx", web.Url.AbsolutePath)
    End Sub

End Class
