Imports System.IO
Imports System.Runtime.CompilerServices

''' <summary>
''' Drives spreadsheet import, export and offline work through the web pages, checking the import
''' log text and the rows left in the database.
''' </summary>
Public Class SpreadsheetTests

    ' A workbook of tests/CAMS.Tests/data (made with a spreadsheet program).
    Private Shared Function DataFile(ByVal name As String, <CallerFilePath> Optional ByVal source As String = "") As Byte()
        ' CallerFilePath supplies this source file's compile-time path, so the data folder beside
        ' it must exist where the tests run.
        Return File.ReadAllBytes(Path.Combine(Path.GetDirectoryName(source), "data", name))
    End Function

    <Fact>
    Public Sub ImportingAWorkbookAddsAndUpdatesCasesAndLogsTheRowWithAnUnknownHA()
        ' Ids fixed by this test are removed first, so a rerun starts from the same state and the
        ' counts below hold.
        Db.Exec("delete from cases where caseid in ('XA9001', 'XA9002', 'XA9003')")
        Db.Exec("delete from clients where applidn in ('XA900001A', 'XA900002B', 'XA900003C')")
        Dim ha As Integer = Db.AddUser("sheetha", "pw", "HA")
        ' The HA gets the abbreviation X9; the expected XA9001 row below has this user as HA and
        ' X9 as grant office.
        Db.Exec("update users set abbreviation = 'X9' where userid = @p0", ha)
        ' Both inserts skip themselves when the row already exists, so reruns do not fail on
        ' duplicates.
        Db.Exec("insert into grantoffices(grantofficeid, name) values('X9', 'Import office') on conflict do nothing")
        Db.Exec("insert into contractors(companyname) select 'XA9 Builders' where not exists (select 1 from contractors where companyname = 'XA9 Builders')")
        Db.Exec("insert into clients(applidn, surname) values('XA900002B', 'Oldfield')")
        ' XA9002 exists beforehand with comments 'before', so the import must update it rather
        ' than add it.
        Db.Exec("insert into cases(caseid, applidn, status, ha, comments) values('XA9002', 'XA900002B', 'N', @p0, 'before')", ha)

        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("Spreadsheet/frmImport.aspx")
        Assert.Contains("multipart/form-data", web.Html)
        web.Upload("fileField", "import.xls", DataFile("import.xls"), "btnImport", "Import")

        Assert.Equal("File has been uploaded successfully.", web.Text("lblMsgImport"))
        Dim log As String = web.Text("txtLog")
        ' The log ends lines with vbCr alone and follows each label with tabs, a colon and two
        ' spaces.
        Assert.Contains("File Name" & vbTab & vbTab & ":  import.xls" & vbCr, log)
        Assert.Contains("Total Records" & vbTab & ":  3" & vbCr & "Total Records Added" & vbTab & ":  1" & vbCr &
                        "Total Records Updated" & vbTab & ":  1" & vbCr & "Total Records Failed" & vbTab & ":  1" & vbCr, log)
        ' The failed case's id comes last, on its own line after a tab.
        Assert.EndsWith(vbCr & "CASE NOT PROCESSED: Unknown HA" & vbCr & vbTab & "XA9003", log)

        Assert.Equal("XA900001A|Newsome|Mrs|" & ha & "|X9|DFG|XA9 Builders|2024-02-01|2500.50|N|admin",
                     Db.Scalar("select c.applidn || '|' || cl.surname || '|' || t.description || '|' || c.ha || '|' || c.grantofficeid || '|' || c.granttypeid || '|' || co.companyname || '|' || c.appdate || '|' || c.wcovercost || '|' || c.status || '|' || c.addedby from cases c join clients cl on cl.applidn = c.applidn join titles t on t.idsequence = cl.title join contractors co on co.contractorid = c.contractorid where c.caseid = 'XA9001'"))
        ' The completion-paid date closes the updated case, whatever status the sheet gives.
        Assert.Equal("CL|COMP|2024-03-20|Imported update|admin", Db.Scalar("select status || '|' || stage || '|' || wccomp || '|' || comments || '|' || changedby from cases where caseid = 'XA9002'"))
        ' The failed row leaves no case behind.
        Assert.Equal(0L, Db.Scalar("select count(*) from cases where caseid = 'XA9003'"))
    End Sub

    ''' <summary>Sets cell col (0-based) of the case's row in an HTML sheet; a new case id (col 0) goes into a copy of the row added after it.</summary>
    Private Shared Function SetCell(ByVal sheet As String, ByVal caseId As String, ByVal col As Integer, ByVal value As String) As String
        ' The row is found by its first cell, &nbsp; plus the case id, and ends at the first </tr>
        ' after it; if the id is absent, row is empty and taking the cell below throws.
        Dim row As String = Regex.Match(sheet, "<tr[^>]*>\s*<td>&nbsp;" & caseId & "</td>.*?</tr>", RegexOptions.Singleline).Value
        ' col counts td cells from 0 within that row.
        Dim cell As Match = Regex.Matches(row, "<td>.*?</td>", RegexOptions.Singleline)(col)
        Dim changed As String = row.Substring(0, cell.Index) & "<td>" & value & "</td>" & row.Substring(cell.Index + cell.Length)
        ' For col 0 the untouched row is kept and the changed copy follows it, so the sheet gains
        ' a row; for other columns the row is replaced. Replace swaps every identical copy of the
        ' row text.
        Return sheet.Replace(row, If(col = 0, row, "") & changed)
    End Function

    <Fact>
    Public Sub TheWorkOfflineSheetImportsBackAndRowsTheDatabaseRefusesAreLogged()
        ' upper with the single-character wildcard _ also removes a lower-case id left by an
        ' earlier run.
        Db.Exec("delete from cases where upper(caseid) like 'XR900_'")
        Dim ha As Integer = Db.AddUser("xrha", "pw", "HA")
        Db.Exec("update users set abbreviation = 'XR' where userid = @p0", ha)
        Db.Exec("insert into cases(caseid, status, stage, ha, ogccontact) values('XR9001', 'N', 'OG', @p0, '2024-02-01'), ('XR9002', 'N', 'OG', @p0, null), ('XR9003', 'N', 'OG', @p0, null)", ha)
        ' The sheet is exported as the HA who owns the three cases.
        Dim sheet As String = WebSession.LoggedIn("xrha", "pw").GetPage("Spreadsheet/frmPrintWorkOffline.aspx")
        ' The comment is set before the copy is made, so the new row xr9004 carries it too, as the
        ' final check shows.
        sheet = SetCell(sheet, "XR9001", 32, "Back from offline")
        sheet = SetCell(sheet, "XR9001", 0, "&nbsp;xr9004")
        ' X in cell 29 makes XR9002 fail with Unknown Status.
        sheet = SetCell(sheet, "XR9002", 29, "X")
        ' 21 nines in cell 17 make XR9003 fail with Value Too Long.
        sheet = SetCell(sheet, "XR9003", 17, New String("9"c, 21))

        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("Spreadsheet/frmImport.aspx")
        ' The edited page HTML is uploaded as UTF-8 bytes under an .xls name.
        web.Upload("fileField", "WorkOffline.xls", System.Text.Encoding.UTF8.GetBytes(sheet), "btnImport", "Import")
        Dim log As String = web.Text("txtLog")
        ' Four rows: XR9004 added, XR9001 updated, XR9002 and XR9003 failed.
        Assert.Contains("Total Records" & vbTab & ":  4" & vbCr & "Total Records Added" & vbTab & ":  1" & vbCr &
                        "Total Records Updated" & vbTab & ":  1" & vbCr & "Total Records Failed" & vbTab & ":  2" & vbCr, log)
        Assert.Contains(vbCr & "CASE NOT PROCESSED: Unknown Status" & vbCr & vbTab & "XR9002" & vbCr, log)
        Assert.EndsWith(vbCr & "CASE NOT PROCESSED: Value Too Long" & vbCr & vbTab & "XR9003", log)
        ' The lower-case xr9004 is stored as XR9004 with XR9001's values, and the failed rows keep
        ' theirs.
        Assert.Equal("XR9001|Back from offline|2024-02-01|OG;XR9002||OG;XR9003||OG;XR9004|Back from offline|2024-02-01|OG",
                     Db.Scalar("select string_agg(concat_ws('|', caseid, comments, ogccontact, stage), ';' order by caseid) from cases where upper(caseid) like 'XR900_'"))
    End Sub

    <Fact>
    Public Sub TheImportRefusesAnEmptyUploadAFileThatIsNotXlsAndAWrongHeaderRow()
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("Spreadsheet/frmImport.aspx")
        ' The import log count is taken before the three refused uploads and must not change.
        Dim logs As Object = Db.Scalar("select count(*) from importlog")
        web.Upload("fileField", "empty.xls", New Byte() {}, "btnImport", "Import")
        Assert.Equal("Please select a file to import.", web.Text("lblMsgImport"))
        ' The valid workbook under a .txt name is refused by its name alone.
        web.Upload("fileField", "cases.txt", DataFile("import.xls"), "btnImport", "Import")
        Assert.Equal("Please select a valid Excel file.", web.Text("lblMsgImport"))
        web.Upload("fileField", "wrongheader.xls", DataFile("wrongheader.xls"), "btnImport", "Import")
        Assert.Equal("File not standarized. Please verify the number of columns of the spreadsheet.", web.Text("lblMsgImport"))
        Assert.Equal(logs, Db.Scalar("select count(*) from importlog"))
    End Sub

    <Fact>
    Public Sub ExportingAQuarterGivesItsCasesWithTheCaseIdAndPersonalColumnsHiddenWhenAsked()
        Db.Exec("delete from cases where caseid in ('XE9001', 'XE9002', 'XE9003')")
        Db.Exec("insert into clients(applidn, surname) values('XE900001A', 'Exportsurname') on conflict do nothing")
        ' XE9001 (May) and the cancelled XE9003 (June) fall in Q1 of 2001 to 2002, XE9002 (August)
        ' in Q2.
        Db.Exec("insert into cases(caseid, applidn, status, ogrefnum, dateadded) values('XE9001', 'XE900001A', 'N', 'XE/1', '2001-05-10'), " &
                "('XE9002', 'XE900001A', 'N', 'XE/2', '2001-08-10'), ('XE9003', 'XE900001A', 'CA', 'XE/3', '2001-06-30')")
        Dim web As WebSession = WebSession.LoggedIn("admin", "admin")
        web.GetPage("Spreadsheet/frmExportCases.aspx")
        Assert.Contains("frmPrintExportCases.aspx?yearini=", web.Html)
        Dim status As String = web.Field("ddlStatus")
        ' The status list defaults to All, which goes into the query as is.
        Assert.Equal("All", status)

        Dim query As String = "Spreadsheet/frmPrintExportCases.aspx?yearini=2001&yearend=2002&quarter=Q1&status="
        Dim all As String = web.GetPage(query & status & "&remid=false&perinfo=false")
        Assert.Contains("&nbsp;XE9001", all)
        Assert.Contains("&nbsp;XE9003", all)
        Assert.DoesNotContain("XE9002", all)
        Assert.Contains("Exportsurname", all)
        ' Status N leaves out the cancelled XE9003.
        Assert.DoesNotContain("XE9003", web.GetPage(query & "N&remid=false&perinfo=false"))
        ' remid and perinfo hide the case id and the personal columns, header included, while the
        ' ref number stays.
        Dim hidden As String = web.GetPage(query & "N&remid=true&perinfo=true")
        Assert.Contains("XE/1", hidden)
        Assert.DoesNotContain("XE9001", hidden)
        Assert.DoesNotContain("Exportsurname", hidden)
        Assert.DoesNotContain("Surname", hidden)
    End Sub

    <Fact>
    Public Sub WorkingOfflineAnHAGetsOnlyHisOpenCasesInHAStages()
        Db.Exec("delete from cases where caseid in ('XW9001', 'XW9002', 'XW9003', 'XW9004')")
        Dim ha As Integer = Db.AddUser("xwone", "pw", "HA")
        Dim other As Integer = Db.AddUser("xwtwo", "pw", "HA")
        ' Only XW9001 is open, at stage OG and this HA's; XW9002 is at SL21, XW9003 is closed and
        ' XW9004 belongs to another HA.
        Db.Exec("insert into cases(caseid, status, stage, ha) values('XW9001', 'N', 'OG', @p0), ('XW9002', 'N', 'SL21', @p0), " &
                "('XW9003', 'CL', 'APP', @p0), ('XW9004', 'IA', 'OG', @p1)", ha, other)
        Dim web As WebSession = WebSession.LoggedIn("xwone", "pw")
        ' The page's script sits in encoded HTML, hence decoding before the search.
        Assert.Contains("window.open('frmPrintWorkOffline.aspx')", System.Web.HttpUtility.HtmlDecode(web.GetPage("Spreadsheet/frmWorkOffline.aspx")))
        Dim sheet As String = web.GetPage("Spreadsheet/frmPrintWorkOffline.aspx")
        Assert.Contains("&nbsp;XW9001", sheet)
        Assert.Contains("Completed on Site", sheet)
        For Each caseId As String In {"XW9002", "XW9003", "XW9004"}
            Assert.DoesNotContain(caseId, sheet)
        Next
    End Sub

End Class
