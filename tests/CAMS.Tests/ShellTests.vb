''' <summary>
''' Checks the shell around the pages: login and its refusals, the frameset and header, the home
''' page's case totals and run message, logout and the error page. Each test logs in through
''' WebSession and reads labels by id, and the totals are compared with live database counts from
''' CountCases, because other tests keep adding cases.
''' </summary>
Public Class ShellTests

    Private Shared Function CountCases(ByVal status As String) As String
        Return Db.Scalar("select count(*) from cases where status = @p0", status).ToString
    End Function

    <Fact>
    Public Sub AdminLogsInToTheFramesetWithHeaderMenuAndTotals()
        ' One case of each status that the home page totals, so none of the counts is zero.
        Db.Exec("insert into cases(status) values('N'), ('N'), ('A'), ('IA'), ('CL'), ('CA')")
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        Dim frameset As String = web.Html
        Assert.EndsWith("/CAMS/default.htm", web.Url.AbsolutePath)
        Assert.Contains("frmHeader.aspx", frameset)
        web.GetPage("frmHeader.aspx")
        Assert.Equal("System Administrator", web.Text("lblUserName"))
        web.GetPage("frmHome.aspx")
        Assert.Contains("ShowWarning('/CAMS/Settings/frmUsers.aspx')", web.Html)
        Assert.Equal(CountCases("N"), web.Text("lblTotNormal"))
        Assert.Equal(CountCases("A"), web.Text("lblTotAtt"))
        Assert.Equal(CountCases("IA"), web.Text("lblTotImAtt"))
        Assert.Equal(CountCases("CL"), web.Text("lblTotClosed"))
        Assert.Equal(CountCases("CA"), web.Text("lblTotCanc"))
        ' An administrator gets no HA totals at all.
        Assert.DoesNotContain("lblAGNormal", web.Html)
    End Sub

    <Fact>
    Public Sub AnHASeesHisOwnCounts()
        Dim ha As Integer = Db.AddUser("shellha", "pw", "HA")
        Db.Exec("insert into cases(status, ha) values('N', @p0), ('IA', @p0), ('IA', @p0)", ha)
        Dim web As WebSession = WebSession.LoggedIn("shellha", "pw")
        web.GetPage("frmHome.aspx")
        ' The HA counts are his own, one N, no A and two IA from the rows just inserted, while
        ' lblTotImAtt below still counts every IA case.
        Assert.Equal("1", web.Text("lblAGNormal"))
        Assert.Equal("0", web.Text("lblAGAtt"))
        Assert.Equal("2", web.Text("lblAGImAtt"))
        Assert.Equal(CountCases("IA"), web.Text("lblTotImAtt"))
    End Sub

    <Fact>
    Public Sub AWrongPasswordOrLoginIsRefused()
        Dim web As WebSession = WebSession.LoggedIn("admin", "wrong")
        Assert.Equal("Invalid password, please try again.", web.Text("lblMsgPassword"))
        web = WebSession.LoggedIn("nobody", "admin")
        Assert.Equal("Invalid User.", web.Text("lblMsgUser"))
    End Sub

    <Fact>
    Public Sub AnInsideOnlyUserIsRefusedFromOutside()
        Db.AddUser("insider", "pw", "TA", "N")
        Dim web As WebSession = WebSession.LoggedIn("insider", "pw", WebSession.BaseUrl & "frmLogin.aspx", WebSession.BaseUrl.Replace("127.0.0.1", "localhost") & "frmLogin.aspx")
        Assert.Equal("User not allowed to login outside Fold.", web.Text("lblMsgUser"))
        Dim inside As WebSession = WebSession.LoggedIn("insider", "pw")
        Assert.EndsWith("/CAMS/default.htm", inside.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub AfterLogoutPagesSendTheBrowserToLogin()
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("frmHome.aspx")
        Assert.Contains("window.parent.location=""/CAMS/frmLogin.aspx""", web.PostBack("mnuCams$lnbLogout"))
        ' After logout any page sends the parent frame to login, this time with errid 13.
        Assert.Contains("window.parent.location=""/CAMS/frmLogin.aspx?errid=13""", web.GetPage("frmHome.aspx"))
    End Sub

    <Fact>
    Public Sub TheHomePageReportsTheStatusChangeRun()
        ' With no run logged, the home page reports the process as not run.
        Db.Exec("delete from batchlog")
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("frmHome.aspx")
        Assert.Contains("The process did not run as scheduled", web.Text("lblMessage"))
        ' A run at 06:30 today that changed 7 cases; the message shows the date as dd/MM/yyyy.
        Db.Exec("insert into batchlog(runtime, caseschanged) values(current_date + time '06:30', 7)")
        web.GetPage("frmHome.aspx")
        Assert.Equal("Case status change process run on: " & Date.Today.ToString("dd/MM/yyyy") & " 06:30 - 7 Cases had their status changed.", web.Text("lblMessage"))
    End Sub

    <Fact>
    Public Sub AnErrorOnAPageInAFolderShowsTheErrorPage()
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("Settings/frmUsers.aspx")
        ' A bogus view state makes the save postback fail, and a page in a folder redirects to the
        ' root error page.
        web.Post("__VIEWSTATE", "broken", "hdEvent", "save")
        Assert.EndsWith("/CAMS/frmErrorMsg.aspx", web.Url.AbsolutePath)
        Assert.Contains("An unexpected error has occurred.", web.Html)
    End Sub

End Class
