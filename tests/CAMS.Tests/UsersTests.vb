''' <summary>Settings > Users (Settings/frmUsers.aspx): list, select, add, update, delete users as an MA user.</summary>
Public Class UsersTests

    ''' <summary>
    ''' Every caller gets a fresh admin session already on the Users page, so its Html and Url are
    ''' what Post, Field and Rows read next.
    ''' </summary>
    Private Shared Function OpenUsers() As WebSession
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("Settings/frmUsers.aspx")
        Return web
    End Function

    ''' <summary>The grid's rows on the current page, as their cells' text (0 select, 1 surname, ..., 4 login).</summary>
    Private Shared Function Rows(ByVal web As WebSession) As List(Of String())
        Dim result As New List(Of String())
        ' Singleline lets the lazy .*? run across lines, so the whole dgResults table is cut out
        ' before its rows are read.
        Dim grid As String = Regex.Match(web.Html, "<table[^>]*id=""dgResults"".*?</table>", RegexOptions.Singleline).Value
        ' Only rows with a class attribute are taken; a row without one is left out of the list.
        For Each tr As Match In Regex.Matches(grid, "<tr class=[^>]*>(.*?)</tr>", RegexOptions.Singleline)
            Dim cells As New List(Of String)
            ' Cells are decoded text, so index 4 is the login and index 5 the group's display name
            ' (such as Technical Advisor).
            For Each td As Match In Regex.Matches(tr.Groups(1).Value, "<td>(.*?)</td>", RegexOptions.Singleline)
                cells.Add(System.Web.HttpUtility.HtmlDecode(td.Groups(1).Value))
            Next
            result.Add(cells.ToArray)
        Next
        Return result
    End Function

    ''' <summary>Clicks the select link of the user's row, as fnSelRow(i) does.</summary>
    Private Shared Sub SelectUser(ByVal web As WebSession, ByVal login As String)
        ' The index is the row's position on the current grid page, not the user id, so the user
        ' must be on the page being shown.
        Dim index As Integer = Rows(web).FindIndex(Function(r) r(4) = login)
        Assert.True(index >= 0, login & " is not listed")
        ' After the post, the form is expected to be filled with the row's user, which the
        ' txtLogin check confirms.
        web.Post("hdRowId", index.ToString, "hdEvent", "selrow")
        Assert.Equal(login, web.Field("txtLogin"))
    End Sub

    ''' <summary>Saves the form as btnSave does; the page's script has put the hidden password into the password box.</summary>
    Private Shared Function Save(ByVal web As WebSession, ByVal ParamArray pairs() As String) As String
        ' These pairs come first and the caller's pairs are added after, so FormFields lets a
        ' caller override even txtPassword or hdEvent.
        Dim all As New List(Of String)({"txtPassword", web.Field("hdPassword"), "hdEvent", "save"})
        all.AddRange(pairs)
        Return web.Post(all.ToArray)
    End Function

    Private Shared Function Group(ByVal login As String) As String
        Return CStr(Db.Scalar("select accessgroup from users where login = @p0", login))
    End Function

    Private Shared Function StoredPassword(ByVal login As String) As String
        ' The column holds bytes, read back as UTF-8 so they can be compared with Util.Encrypt's
        ' string.
        Return System.Text.Encoding.UTF8.GetString(CType(Db.Scalar("select password from users where login = @p0", login), Byte()))
    End Function

    ''' <summary>The Util.Encrypt form of 5stars holds character 0, which neither a text column nor XML takes.</summary>
    <Fact>
    Public Sub AUserAddedThroughThePageLogsIn()
        ' The login is fixed, so a row left by an earlier run is removed before the add.
        Db.Exec("delete from users where login = 'u3new'")
        Dim web As WebSession = OpenUsers()
        ' A freshly opened page is in insert mode ("I"), so saving adds a user.
        Assert.Equal("I", web.Field("hdAction"))
        web.Post("txtSurname", "Newman", "txtName", "Nora", "txtAbbr", "nn3", "txtLogin", "u3new", "txtPassword", "5stars",
                 "txtEmail", " nora@example.org ", "ddlAccessGroup", "TA", "chkAllowInternetCnn", "on", "hdEvent", "save")
        ' After a successful add, the form is cleared, so txtLogin is empty.
        Assert.Equal("", web.Field("txtLogin"))
        Assert.Contains(Rows(web), Function(r) r(4) = "u3new" AndAlso r(1) = "NEWMAN" AndAlso r(5) = "Technical Advisor")
        ' Surname, name and abbreviation come back upper-cased and the email without its spaces.
        ' chkActNotification was not posted, giving N. addedby is the logged-in admin.
        Assert.Equal("NEWMAN|NORA|NN3|TA|nora@example.org|N|Y|admin", Db.Scalar("select concat_ws('|', surname, name, abbreviation, accessgroup, email, emailnotif, connectoutside, addedby) from users where login = 'u3new'"))
        Assert.Equal(CAMS.Util.Encrypt("5stars"), StoredPassword("u3new"))
        ' A real login as the new user proves the stored password works, not just that a row
        ' exists.
        Dim newUser As WebSession = WebSession.LoggedIn("u3new", "5stars")
        Assert.EndsWith("/CAMS/default.htm", newUser.Url.AbsolutePath)
        newUser.GetPage("Search/frmAllCases.aspx")
        Assert.EndsWith("/CAMS/Search/frmAllCases.aspx", newUser.Url.AbsolutePath)
        ' Reaching a protected page without the login form showing means the session holds.
        Assert.DoesNotContain("frmLogin.aspx", newUser.Html)
        web.Post("hdEvent", "cancel")
        Assert.EndsWith("/CAMS/frmHome.aspx", web.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub ASelectedUserIsShownAndUpdated()
        ' AddUser returns the new userid, which the form's hdItemID must match after selection.
        Dim id As Integer = Db.AddUser("u3edit", "secret1", "TA")
        Db.Exec("update users set email = 'old@example.org', emailnotif = 'Y' where userid = @p0", id)
        Dim web As WebSession = OpenUsers()
        SelectUser(web, "u3edit")
        Assert.Equal("U", web.Field("hdAction"))
        Assert.Equal(id.ToString, web.Field("hdItemID"))
        ' The plain password sits in hdPassword, which Save copies into txtPassword.
        Assert.Equal("secret1", web.Field("hdPassword"))
        Assert.Equal("TA", web.Field("ddlAccessGroup"))
        Assert.Equal("old@example.org", web.Field("txtEmail"))
        ' A checked checkbox without a value attribute posts "on", so "on" here means emailnotif Y
        ' was loaded.
        Assert.Equal("on", web.Field("chkActNotification"))
        Assert.Equal("on", web.Field("chkAllowInternetCnn"))
        Assert.Contains("class=""PAGE_GRID_ITEM_SELECTED""", web.Html)
        Save(web, "txtEmail", "new@example.org", "ddlAccessGroup", "AO")
        Assert.Equal("new@example.org|AO|admin", Db.Scalar("select concat_ws('|', email, accessgroup, changedby) from users where userid = @p0", id))
        ' Saving re-posts the password from hdPassword, so the stored encrypted value stays the
        ' same.
        Assert.Equal(CAMS.Util.Encrypt("secret1"), StoredPassword("u3edit"))
        Assert.Equal("new@example.org", web.Field("txtEmail"))
        ' This plain post skips Save's password copy, yet the stored password must still be
        ' unchanged.
        web.Post("hdEvent", "save", "txtEmail", "newer@example.org")
        Assert.Equal("newer@example.org", Db.Scalar("select email from users where userid = @p0", id))
        Assert.Equal(CAMS.Util.Encrypt("secret1"), StoredPassword("u3edit"))
        ' "add" resets the form to insert mode with no item id.
        web.Post("hdEvent", "add")
        Assert.Equal("", web.Field("txtLogin"))
        Assert.Equal("", web.Field("hdItemID"))
        Assert.Equal("I", web.Field("hdAction"))
    End Sub

    <Fact>
    Public Sub ATakenLoginOrAbbreviationOrAChangedLoginIsRefused()
        Db.AddUser("u3login", "pw", "HA")
        Dim web As WebSession = OpenUsers()
        ' The login admin is already taken, so the insert is refused with a validation label.
        web.Post("txtSurname", "Twin", "txtAbbr", "TW3", "txtLogin", "admin", "txtPassword", "x", "ddlAccessGroup", "HA", "hdEvent", "save")
        Assert.Equal("Login exists in database", web.Text("lblValLogin"))
        web.Post("txtSurname", "Twin", "txtAbbr", "adm", "txtLogin", "u3twin", "txtPassword", "x", "ddlAccessGroup", "MA", "hdEvent", "save")
        Assert.StartsWith("Abbrev. exists for", web.Text("lblValAbbrev"))
        ' count(*) comes back as a 64-bit integer, so the expected value is 0L; a boxed Integer
        ' would not be equal.
        Assert.Equal(0L, Db.Scalar("select count(*) from users where login = 'u3twin'"))
        SelectUser(web, "u3login")
        ' Changing the login of a selected user is refused, and the email sent with it is not
        ' saved either.
        Save(web, "txtLogin", "u3renamed", "txtEmail", "renamed@example.org")
        Assert.Equal("Login cannot be modified", web.Text("lblValLogin"))
        Assert.Equal(0L, Db.Scalar("select count(*) from users where login = 'u3renamed' or email = 'renamed@example.org'"))
    End Sub

    <Fact>
    Public Sub TheGroupOfAnAdvisorOnACaseOrGrantOfficeStays()
        Dim ha As Integer = Db.AddUser("u3haon", "pw", "HA")
        Dim ta As Integer = Db.AddUser("u3taon", "pw", "TA")
        Dim go As Integer = Db.AddUser("u3goon", "pw", "HA")
        Db.Exec("insert into cases(ha, ta) values(@p0, @p1)", ha, ta)
        ' "on conflict do nothing" keeps the office insert from failing when a run is repeated.
        Db.Exec("insert into grantoffices(grantofficeid, name) values('U3GO', 'Users test office') on conflict do nothing")
        Db.Exec("insert into grantoffice_advisors(grantofficeid, userid, accessgroup) values('U3GO', @p0, 'HA')", go)
        Dim cases As New Dictionary(Of String, String) From {
            {"u3haon", "The Housing Advisor is related to a case and his/her access group cannot be modified."},
            {"u3taon", "The Technical Advisor is related to a case and his/her access group cannot be modified."},
            {"u3goon", "The user is related to a grant office and he can be updated modifying it."}}
        For Each item As KeyValuePair(Of String, String) In cases
            ' Each case gets its own session, because a refused save leaves the page on
            ' frmMessage.aspx.
            Dim web As WebSession = OpenUsers()
            ' The group is read before the save, so the check after it shows the save changed
            ' nothing.
            Dim before As String = Group(item.Key)
            SelectUser(web, item.Key)
            Save(web, "ddlAccessGroup", "AO")
            Assert.EndsWith("/CAMS/frmMessage.aspx", web.Url.AbsolutePath)
            Assert.Equal(item.Value, web.Text("lblMessage"))
            Assert.Equal(before, Group(item.Key))
        Next
    End Sub

    <Fact>
    Public Sub AUserIsDeletedUnlessACaseRefersToHim()
        Dim gone As Integer = Db.AddUser("u3gone", "pw", "AO")
        Dim kept As Integer = Db.AddUser("u3kept", "pw", "TA")
        Db.Exec("insert into cases(ta) values(@p0)", kept)
        Dim web As WebSession = OpenUsers()
        SelectUser(web, "u3gone")
        ' Deletion is the save event with hdAction set to D, as no separate delete event is
        ' posted.
        web.Post("hdAction", "D", "hdEvent", "save")
        Assert.Equal(0L, Db.Scalar("select count(*) from users where userid = @p0", gone))
        Assert.DoesNotContain(Rows(web), Function(r) r(4) = "u3gone")
        ' After a delete, the form returns to insert mode.
        Assert.Equal("I", web.Field("hdAction"))
        ' u3kept is the ta of a case, so its delete must fail.
        SelectUser(web, "u3kept")
        web.Post("hdAction", "D", "hdEvent", "save")
        Assert.Equal("The user could not be deleted.", web.Text("lblMessage"))
        Assert.Equal(1L, Db.Scalar("select count(*) from users where userid = @p0", kept))
    End Sub

    <Fact>
    Public Sub TheListPagesThroughThePagingBar()
        Db.AddUser("u3pga", "pw", "AO")
        Db.AddUser("u3pgb", "pw", "AO")
        ' Counted after the two inserts, so there are at least two users and the pages below are
        ' not empty.
        Dim total As Long = CLng(Db.Scalar("select count(*) from users"))
        Dim web As WebSession = OpenUsers()
        ' Image buttons are skipped by FormFields, so the refresh click must supply its .x/.y
        ' coordinates itself.
        web.Post("txtRecordsPerPage", "2", "imgBtnRefresh.x", "1", "imgBtnRefresh.y", "1")
        Assert.Equal(total.ToString, web.Text("lblTotalRecords"))
        ' Integer division rounds up here: for 5 users, (5 + 1) \ 2 = 3 pages.
        Assert.Equal(((total + 1) \ 2).ToString, web.Text("lblTotalPages"))
        Assert.Equal(2, Rows(web).Count)
        ' PostBack's empty __EVENTARGUMENT is overridden by this "2", asking the paging bar for
        ' page 2.
        web.PostBack("PagingBar1", "__EVENTARGUMENT", "2")
        Dim expected As New List(Of String)
        ' Page 2 of two-row pages holds the third and fourth logins in login order, hence offset 2
        ' and limit 2.
        For Each login As String In CStr(Db.Scalar("select string_agg(login, ' ') from (select login from users order by login limit 2 offset 2) p")).Split(" "c)
            expected.Add(login)
        Next
        Assert.Equal(expected, Rows(web).ConvertAll(Function(r) r(4)))
    End Sub

    <Fact>
    Public Sub OnlyAnMAUserSavesTheForm()
        Dim id As Integer = Db.AddUser("u3kept2", "pw", "AO")
        Db.AddUser("u3notma", "pw", "TA")
        Dim admin As WebSession = OpenUsers()
        SelectUser(admin, "u3kept2")
        Dim other As WebSession = WebSession.LoggedIn("u3notma", "pw")
        ' Copying the admin's page lets Post send the admin's form and hidden fields under the
        ' non-MA user's cookie.
        other.Html = admin.Html
        other.Url = admin.Url
        other.Post("hdAction", "D", "hdEvent", "save")
        ' The row still exists, so the delete was refused for a session whose user is not MA.
        Assert.Equal(1L, Db.Scalar("select count(*) from users where userid = @p0", id))
    End Sub

    <Fact>
    Public Sub AnHAGetsAccessDenied()
        Db.AddUser("u3deny", "pw", "HA")
        Dim web As WebSession = WebSession.LoggedIn("u3deny", "pw")
        web.GetPage("Settings/frmUsers.aspx")
        ' An HA user is sent to the message page instead of the Users form.
        Assert.EndsWith("/CAMS/frmMessage.aspx", web.Url.AbsolutePath)
        Assert.Equal("Access Denied", web.Text("lblMessage"))
    End Sub

End Class
