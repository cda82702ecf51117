'VALIDATION
'1. VALIDATE FORMAT DATE
'2. VALIDATE FORMAT NUMBER
'3. VALIDATE LENGTH
Public Class frmImport
    Inherits CAMSBasePage

    ''' <summary>
    ''' Multi-line box that holds the import results log; it is hidden and emptied at the start of
    ''' every request and shown again only by ShowLog after the business layer accepts an import.
    ''' </summary>
    Protected WithEvents txtLog As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtLogImport As System.Web.UI.WebControls.TextBox



#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    Protected WithEvents btnImport As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Upload control read by btnImport_Click; its posted file is the only input to the import.
    ''' </summary>
    Protected WithEvents fileField As System.Web.UI.HtmlControls.HtmlInputFile
    ''' <summary>
    ''' Carries one status line per request; Page_Load clears it before the click handler runs, so
    ''' only the current request's outcome is shown.
    ''' </summary>
    Protected WithEvents lblMsgImport As System.Web.UI.WebControls.Label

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
    ''' Menu whose group and item are set on every load so the spreadsheet import entry stays
    ''' highlighted across postbacks.
    ''' </summary>
    Protected WithEvents mnuCams As Menu
    ''' <summary>
    ''' Collects one tab-prefixed line for each cell that fails ValidateFormatDate,
    ''' ValidateFormatNumber or ValidateLength, across all rows of one upload; ShowLog prints it.
    ''' ASP.NET builds a new page instance per request, so it starts as Nothing on each request.
    ''' </summary>
    Dim InvalidCell As String
    ''' <summary>
    ''' Parsing rules shared by validation and XML building, so a date that passes validation is
    ''' parsed the same way when it is converted; its ShortDatePattern is set in Page_Load.
    ''' </summary>
    Dim myDTFI As New Globalization.DateTimeFormatInfo
    ''' <summary>
    ''' Display pattern expected in spreadsheet date cells, for example 05-Mar-2004.
    ''' </summary>
    Dim strDateFormat As String = "dd-MMM-yyyy"
    ''' <summary>
    ''' Pattern written into the XML, so 05-Mar-2004 becomes 03/05/2004.
    ''' </summary>
    Dim strDBDateFormat As String = "MM/dd/yyyy"

    ''' <summary>
    ''' Runs before btnImport_Click on a postback, so anything it resets here can still be filled by
    ''' the click handler in the same request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Must run on postbacks too, because the click handler parses dates with myDTFI after this
        ' point.
        myDTFI.ShortDatePattern = strDateFormat
        ' The access check runs only on the first request; when the session holds no user, this
        ' block redirects nobody.
        If Not IsPostBack Then
            Dim userSession As CAMS_ADMIN.EC_User = Me.GetUserFromSession
            If Not userSession Is Nothing Then
                If Not Me.HasAccessTo(GetControlID("frmImport.aspx"), userSession.AccessGroup) Then
                    ' A user whose access group lacks this page is sent to the access-denied
                    ' message page.
                    RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "")
                End If
            End If
        End If

        mnuCams.CurrentGroup = Constants.MENU_SPREADSHEET_ID
        mnuCams.CurrentItem = Constants.MENU_SPREADSHEET_IMPORT_ID

        ' Clears the previous outcome so a postback shows only what this request produces.
        lblMsgImport.Text = String.Empty
        txtLog.Text = String.Empty
        txtLog.Visible = False

        ' Only on the first request, writes a script that sets the breadcrumb label lblPath in the
        ' first frame of the parent window; Response.Write emits it before the page markup.
        If Not IsPostBack Then
            Dim stbScript As New Text.StringBuilder
            stbScript.Append("<script language='Javascript'>")
            stbScript.Append("var pag = window.parent.frames(0);")
            stbScript.Append("pag.document.all.lblPath.innerHTML='Spreadsheet/Import'")
            stbScript.Append("</script>")
            Response.Write(stbScript.ToString)
        End If

    End Sub

    ''' <summary>
    ''' Checks that a file was posted and that its name ends in .xls, saves it under a unique name,
    ''' then hands it to ValidateFile; otherwise it only sets a message.
    ''' </summary>
    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Dim sFileName As String
        Dim sLoadedFile As String

        txtLog.Visible = False
        txtLog.Text = String.Empty
        Try

            ' A missing upload and an empty zero-byte upload get the same prompt.
            If Not fileField.PostedFile Is Nothing AndAlso fileField.PostedFile.ContentLength > 0 Then

                ' Drops any client-side folder part; this bare name is the one recorded with the
                ' import.
                sFileName = System.IO.Path.GetFileName(fileField.PostedFile.FileName)

                ' The test is on the last four characters and is case-sensitive, so cases.xls
                ' passes while cases.XLS and cases.xlsx are rejected.
                If Microsoft.VisualBasic.Right(sFileName, 4) = ".xls" Then
                    ' Session ID plus the current tick count keeps concurrent and repeated uploads
                    ' from overwriting each other in the folder named by the FolderName app
                    ' setting.
                    sLoadedFile = Server.MapPath(System.Configuration.ConfigurationSettings.AppSettings("FolderName")) & "\" & Session.SessionID & DateTime.Now.Ticks.ToString & ".xls"
                    fileField.PostedFile.SaveAs(sLoadedFile)

                    ' ValidateFile deletes this saved copy itself once processing finishes without
                    ' an exception.
                    ValidateFile(sLoadedFile, sFileName)
                Else
                    lblMsgImport.Text = "Please select a valid Excel file."
                End If
            Else
                lblMsgImport.Text = "Please select a file to import."
            End If
        Catch eX As Exception
            ' Rethrows the exception unchanged, so errors reach the page's normal error handling.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Opens the saved copy in a hidden Excel instance and checks the 33 header cells A1 to AG1. It
    ''' then reformats and sorts the data rows, validates each row, and builds one XML document of
    ''' the valid rows. It sends that document with the row counts to EnviarXML, releases every COM
    ''' object and deletes the file.
    ''' </summary>
    Private Sub ValidateFile(ByVal sLocation As String, ByVal sFileName As String)
        Dim oSheet As Excel.Worksheet
        Dim oBook As Excel.Workbook
        Dim oExcel As Excel.Application
        Dim xRange As Excel.Range
        Dim yRange As Excel.Range
        Dim i As Integer
        Dim dDate As DateTime
        Dim sDate As String
        Dim bSent As Boolean
        Try
            ' Failures before bSent is set are reported as an unreadable file; failures after it
            ' propagate to the caller.
            Try
                ' Each upload starts its own Excel process; every exit path below must close the
                ' workbook, quit and release the objects through DeleteReferences, or the process
                ' stays alive.
                oExcel = New Excel.Application
                oExcel.Visible = False

                oBook = oExcel.Workbooks.Open(sLocation)
                ' Only the first worksheet is read; any other sheets are ignored.
                oSheet = oBook.Worksheets(1)

                ' A leading blank row is removed so the header row sits in row 1 before the header
                ' checks below.
                If oSheet.Range("A1:AG1").Text Is String.Empty Then
                    oSheet.Range("A1").EntireRow.Delete()
                End If

                ' Each header cell is trimmed, uppercased and compared by prefix (by suffix for O,
                ' Q, X, Z and AB), so "Case ID" satisfies A1 and "Grant Type" satisfies O1. A
                ' single mismatch among the 33 columns rejects the whole file.
                If (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("A1").Text, String)), 3).ToUpper() <> "CAS") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("B1").Text, String)), 3).ToUpper() <> "SUR") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("C1").Text, String)), 3).ToUpper() <> "NAM") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("D1").Text, String)), 3).ToUpper() <> "TIT") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("E1").Text, String)), 3).ToUpper() <> "ADD") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("F1").Text, String)), 1).ToUpper() <> "D") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("G1").Text, String)), 3).ToUpper() <> "TEL") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("H1").Text, String)), 3).ToUpper() <> "APP") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("I1").Text, String)), 2).ToUpper() <> "HA") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("J1").Text, String)), 3).ToUpper() <> "SCH") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("K1").Text, String)), 3).ToUpper() <> "CLI") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("L1").Text, String)), 3).ToUpper() <> "VIS") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("M1").Text, String)), 3).ToUpper() <> "AME") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("N1").Text, String)), 2).ToUpper() <> "GO") Or _
                   (Microsoft.VisualBasic.Right(Trim(CType(oSheet.Range("O1").Text, String)), 4).ToUpper() <> "TYPE") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("P1").Text, String)), 3).ToUpper() <> "REF") Or _
                   (Microsoft.VisualBasic.Right(Trim(CType(oSheet.Range("Q1").Text, String)), 4).ToUpper() <> "TYPE") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("R1").Text, String)), 1).ToUpper() <> "S") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("S1").Text, String)), 4).ToUpper() <> "APPL") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("T1").Text, String)), 4).ToUpper() <> "APPR") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("U1").Text, String)), 3).ToUpper() <> "REV") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("V1").Text, String)), 4).ToUpper() <> "CONT") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("W1").Text, String)), 2).ToUpper() <> "ON") Or _
                   (Microsoft.VisualBasic.Right(Trim(CType(oSheet.Range("X1").Text, String)), 4).ToUpper() <> "SITE") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("Y1").Text, String)), 4).ToUpper() <> "COMP") Or _
                   (Microsoft.VisualBasic.Right(Trim(CType(oSheet.Range("Z1").Text, String)), 4).ToUpper() <> "COST") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("AA1").Text, String)), 3).ToUpper() <> "GRA") Or _
                   (Microsoft.VisualBasic.Right(Trim(CType(oSheet.Range("AB1").Text, String)), 4).ToUpper() <> "COST") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("AC1").Text, String)), 1).ToUpper() <> "S") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("AD1").Text, String)), 3).ToUpper() <> "STA") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("AE1").Text, String)), 4).ToUpper() <> "CANC") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("AF1").Text, String)), 3).ToUpper() <> "REA") Or _
                   (Microsoft.VisualBasic.Left(Trim(CType(oSheet.Range("AG1").Text, String)), 4).ToUpper() <> "COMM") Then

                    ' Rejection path: release order is sheet, then close the workbook without
                    ' saving, then book, then quit, then application, and a final collection
                    ' finalizes any leftover runtime wrappers.
                    lblMsgImport.Text = "File not standarized. Please verify the number of columns of the spreadsheet."
                    If Not oBook Is Nothing Then
                        DeleteReferences(oSheet)
                        oExcel.Workbooks(1).Close(False)
                        DeleteReferences(oBook)
                        oExcel.Quit()
                        DeleteReferences(oExcel)
                        GC.Collect()
                    End If
                Else
                    With oSheet
                        ' Column 30 is AD; its header is rewritten as STATUS, which already passed
                        ' the STA prefix check.
                        .Cells(1, 30) = "STATUS"

                        ' Z to AC use a two-decimal display, so .Text later reads 1234.5 as
                        ' 1234.50; the listed text columns are set to text format.
                        .Range("A:E, G:I, N:R, V:V, AD:AD, AF:AG").NumberFormat = "@"
                        .Range("Z:AC").NumberFormat = "0.00"

                        xRange = .Range("AD1")
                        ' Sorts the region around AD1 ascending by status with row 1 treated as a
                        ' header. Excel puts blank cells last in an ascending sort, so all rows
                        ' with a status come first. For statuses OP, blank, CL the order becomes
                        ' CL, OP, blank, and the loop below stops at the blank.
                        xRange.Sort(xRange, Excel.XlSortOrder.xlAscending, , , Excel.XlSortOrder.xlAscending, , Excel.XlSortOrder.xlAscending, Excel.XlYesNoGuess.xlYes, , , Excel.XlSortOrientation.xlSortColumns, Excel.XlSortMethod.xlPinYin, Excel.XlSortDataOption.xlSortNormal, Excel.XlSortDataOption.xlSortNormal, Excel.XlSortDataOption.xlSortNormal)

                        ' Renames the sheet and saves, but only to the temporary copy that is
                        ' deleted at the end.
                        .Name = "Cases"
                        oBook.Save()
                    End With

                    Dim sbFinal As New Text.StringBuilder
                    ' The XML declares ISO-8859-1 and wraps one TABLA element per valid row in a
                    ' single ROOT element.
                    sbFinal.Append("<?xml version=""1.0"" encoding=""iso-8859-1"" ?>" + vbCrLf)
                    sbFinal.Append("<ROOT>" + vbCrLf)

                    sDate = ""
                    Dim nValid As Integer
                    Dim nInvalid As Integer

                    ' i is zero-based, so the sheet row is always i + 1; the loop nominally spans
                    ' every sheet row but leaves at the first blank status cell.
                    For i = 0 To oSheet.Rows.Count - 1

                        yRange = oSheet.Range("AD" & (i + 1))
                        sDate = ""
                        If yRange.Text <> String.Empty Then

                            ' Row 1 is the header and is never validated or exported.
                            If (i + 1) <> 1 Then
                                ' The validators are joined with And, not AndAlso, so every check
                                ' runs and every failing cell in the row is logged. Each check
                                ' receives the column's header text as its label. For example, a
                                ' Case ID of 1234567 is seven characters, over the limit of 6, so
                                ' the row fails.
                                If (ValidateLength(oSheet.Range("A1").Text, oSheet.Range("A" & (i + 1)).Text, 6) And _
                                    ValidateFormatDate(oSheet.Range("F1").Text, oSheet.Range("F" & (i + 1)).Text) And _
                                    ValidateFormatDate(oSheet.Range("J1").Text, oSheet.Range("J" & (i + 1)).Text) And _
                                    ValidateLength(oSheet.Range("G1").Text, oSheet.Range("G" & (i + 1)).Text, 12) And _
                                    ValidateLength(oSheet.Range("H1").Text, oSheet.Range("H" & (i + 1)).Text, 9) And _
                                    ValidateLength(oSheet.Range("I1").Text, oSheet.Range("I" & (i + 1)).Text, 2) And _
                                    ValidateFormatDate(oSheet.Range("K1").Text, oSheet.Range("K" & (i + 1)).Text) And _
                                    ValidateFormatDate(oSheet.Range("L1").Text, oSheet.Range("L" & (i + 1)).Text) And _
                                    ValidateFormatDate(oSheet.Range("M1").Text, oSheet.Range("M" & (i + 1)).Text) And _
                                    ValidateLength(oSheet.Range("N1").Text, oSheet.Range("N" & (i + 1)).Text, 2) And _
                                    ValidateFormatDate(oSheet.Range("S1").Text, oSheet.Range("S" & (i + 1)).Text) And _
                                    ValidateLength(oSheet.Range("O1").Text, oSheet.Range("O" & (i + 1)).Text, 3) And _
                                    ValidateLength(oSheet.Range("P1").Text, oSheet.Range("P" & (i + 1)).Text, 10) And _
                                    ValidateLength(oSheet.Range("Q1").Text, oSheet.Range("Q" & (i + 1)).Text, 3) And _
                                    ValidateFormatDate(oSheet.Range("T1").Text, oSheet.Range("T" & (i + 1)).Text) And _
                                    ValidateFormatDate(oSheet.Range("U1").Text, oSheet.Range("U" & (i + 1)).Text) And _
                                    ValidateFormatDate(oSheet.Range("W1").Text, oSheet.Range("W" & (i + 1)).Text) And _
                                    ValidateFormatDate(oSheet.Range("X1").Text, oSheet.Range("X" & (i + 1)).Text) And _
                                    ValidateFormatDate(oSheet.Range("Y1").Text, oSheet.Range("Y" & (i + 1)).Text) And _
                                    ValidateFormatDate(oSheet.Range("AE1").Text, oSheet.Range("AE" & (i + 1)).Text) And _
                                    ValidateFormatNumber(oSheet.Range("Z1").Text, oSheet.Range("Z" & (i + 1)).Text) And _
                                    ValidateFormatNumber(oSheet.Range("AA1").Text, oSheet.Range("AA" & (i + 1)).Text) And _
                                    ValidateFormatNumber(oSheet.Range("AB1").Text, oSheet.Range("AB" & (i + 1)).Text) And _
                                    ValidateFormatNumber(oSheet.Range("AC1").Text, oSheet.Range("AC" & (i + 1)).Text) And _
                                    ValidateLength(oSheet.Range("AD1").Text, oSheet.Range("AD" & (i + 1)).Text, 2) And _
                                    ValidateLength(oSheet.Range("AF1").Text, oSheet.Range("AF" & (i + 1)).Text, 2)) Then

                                    'Begin Generate Table XML
                                    sbFinal.Append("<TABLA")
                                    ' Every exported value passes through TestString so it cannot
                                    ' break out of its double-quoted attribute.
                                    sbFinal.Append(" CASEID=""" & TestString(oSheet.Range("A" & (i + 1)).Text) & """")    '1 Case ID
                                    sbFinal.Append(" SURNAME=""" & TestString(oSheet.Range("B" & (i + 1)).Text) & """")    '2 Surname
                                    sbFinal.Append(" NAME=""" & TestString(oSheet.Range("C" & (i + 1)).Text) & """")   '3 Name
                                    sbFinal.Append(" TITLEDESC=""" & TestString(oSheet.Range("D" & (i + 1)).Text) & """")  '4 title
                                    sbFinal.Append(" ADDRESS=""" & TestString(oSheet.Range("E" & (i + 1)).Text) & """")    '5 case address
                                    ' Each date column follows one pattern: blank gives an empty
                                    ' attribute, otherwise the text is parsed with myDTFI and
                                    ' rewritten, for example 05-Mar-2004 to 03/05/2004.
                                    If TestString(oSheet.Range("F" & (i + 1)).Text).Trim.Equals(String.Empty) Then     '6 dob
                                        sDate = ""
                                    Else
                                        dDate = Date.Parse(TestString(oSheet.Range("F" & (i + 1)).Text), myDTFI)
                                        sDate = dDate.ToString(strDBDateFormat)
                                    End If
                                    sbFinal.Append(" DOB=""" & sDate & """")   '6 dob
                                    sbFinal.Append(" TEL=""" & TestString(oSheet.Range("G" & (i + 1)).Text) & """")    '7 telephone
                                    sbFinal.Append(" APPLIDN=""" & TestString(oSheet.Range("H" & (i + 1)).Text) & """")   '8 applicantid
                                    sbFinal.Append(" HA=""" & TestString(oSheet.Range("I" & (i + 1)).Text).Trim & """")    '9 ha
                                    If TestString(oSheet.Range("J" & (i + 1)).Text).Trim.Equals(String.Empty) Then        '10 Schedule
                                        sDate = ""
                                    Else
                                        dDate = Date.Parse(TestString(oSheet.Range("J" & (i + 1)).Text), myDTFI)
                                        sDate = dDate.ToString(strDBDateFormat)
                                    End If
                                    sbFinal.Append(" SCHEDULE=""" & sDate & """")   '10 Schedule
                                    If TestString(oSheet.Range("K" & (i + 1)).Text).Trim.Equals(String.Empty) Then        '11 client
                                        sDate = ""
                                    Else
                                        dDate = Date.Parse(TestString(oSheet.Range("K" & (i + 1)).Text), myDTFI)
                                        sDate = dDate.ToString(strDBDateFormat)
                                    End If
                                    sbFinal.Append(" CLIENT=""" & sDate & """")   '11 client
                                    If TestString(oSheet.Range("L" & (i + 1)).Text).Trim.Equals(String.Empty) Then        '12 visit
                                        sDate = ""
                                    Else
                                        dDate = Date.Parse(TestString(oSheet.Range("L" & (i + 1)).Text), myDTFI)
                                        sDate = dDate.ToString(strDBDateFormat)
                                    End If
                                    sbFinal.Append(" VISIT=""" & sDate & """")   '12 visit
                                    If TestString(oSheet.Range("M" & (i + 1)).Text).Trim.Equals(String.Empty) Then       '13 Amended
                                        sDate = ""
                                    Else
                                        dDate = Date.Parse(TestString(oSheet.Range("M" & (i + 1)).Text), myDTFI)
                                        sDate = dDate.ToString(strDBDateFormat)
                                    End If
                                    sbFinal.Append(" AMENDED=""" & sDate & """")    '13 Amended

                                    sbFinal.Append(" GO=""" & TestString(oSheet.Range("N" & (i + 1)).Text) & """")    '14 go
                                    sbFinal.Append(" GTYPE=""" & TestString(oSheet.Range("O" & (i + 1)).Text) & """")   '15 GTYPE
                                    sbFinal.Append(" REFNUM=""" & TestString(oSheet.Range("P" & (i + 1)).Text) & """")    '16 refnum
                                    sbFinal.Append(" SGTYPE=""" & TestString(oSheet.Range("Q" & (i + 1)).Text) & """")    '17 sgtype
                                    sbFinal.Append(" SREFNUM=""" & TestString(oSheet.Range("R" & (i + 1)).Text) & """")    '18 srefnum
                                    If TestString(oSheet.Range("S" & (i + 1)).Text).Trim.Equals(String.Empty) Then     '19 application
                                        sDate = ""
                                    Else
                                        dDate = Date.Parse(TestString(oSheet.Range("S" & (i + 1)).Text), myDTFI)
                                        sDate = dDate.ToString(strDBDateFormat)
                                    End If
                                    sbFinal.Append(" APPLICATION=""" & sDate & """") '19 application
                                    If TestString(oSheet.Range("T" & (i + 1)).Text).Trim.Equals(String.Empty) Then     '20 approved
                                        sDate = ""
                                    Else
                                        dDate = Date.Parse(TestString(oSheet.Range("T" & (i + 1)).Text), myDTFI)
                                        sDate = dDate.ToString(strDBDateFormat)
                                    End If
                                    sbFinal.Append(" APPROVED=""" & sDate & """") '20 approved
                                    If TestString(oSheet.Range("U" & (i + 1)).Text).Trim.Equals(String.Empty) Then     '21 revised
                                        sDate = ""
                                    Else
                                        dDate = Date.Parse(TestString(oSheet.Range("U" & (i + 1)).Text), myDTFI)
                                        sDate = dDate.ToString(strDBDateFormat)
                                    End If
                                    sbFinal.Append(" REVISED=""" & sDate & """")    '21 revised

                                    sbFinal.Append(" CONTRACTORNAME=""" & TestString(oSheet.Range("V" & (i + 1)).Text) & """")    '22 <contractorname>
                                    If TestString(oSheet.Range("W" & (i + 1)).Text).Trim.Equals(String.Empty) Then     '23 <onsite>
                                        sDate = ""
                                    Else
                                        dDate = Date.Parse(TestString(oSheet.Range("W" & (i + 1)).Text), myDTFI)
                                        sDate = dDate.ToString(strDBDateFormat)
                                    End If
                                    sbFinal.Append(" ONSITE=""" & sDate & """") '23 <onsite>
                                    If TestString(oSheet.Range("X" & (i + 1)).Text).Trim.Equals(String.Empty) Then        '24 coms
                                        sDate = ""
                                    Else
                                        dDate = Date.Parse(TestString(oSheet.Range("X" & (i + 1)).Text), myDTFI)
                                        sDate = dDate.ToString(strDBDateFormat)
                                    End If
                                    sbFinal.Append(" COMS=""" & sDate & """")   '24 coms
                                    If TestString(oSheet.Range("Y" & (i + 1)).Text).Trim.Equals(String.Empty) Then        '25 comp
                                        sDate = ""
                                    Else
                                        dDate = Date.Parse(TestString(oSheet.Range("Y" & (i + 1)).Text), myDTFI)
                                        sDate = dDate.ToString(strDBDateFormat)
                                    End If
                                    sbFinal.Append(" COMP=""" & sDate & """")   '25 comp

                                    ' The four money columns are copied as displayed text, so the
                                    ' two-decimal format set earlier fixes their shape.
                                    sbFinal.Append(" OVCOST=""" & TestString(oSheet.Range("Z" & (i + 1)).Text) & """")    '26 <ovcost>
                                    sbFinal.Append(" CGRANT=""" & TestString(oSheet.Range("AA" & (i + 1)).Text) & """")   '27 <cgrant>
                                    sbFinal.Append(" SOVCOST=""" & TestString(oSheet.Range("AB" & (i + 1)).Text) & """")   '28 <sovcost>
                                    sbFinal.Append(" SCGRANT=""" & TestString(oSheet.Range("AC" & (i + 1)).Text) & """")   '29 <scgrant>

                                    ' STATUS is never empty here, because a blank AD cell ends the
                                    ' loop before this branch.
                                    sbFinal.Append(" STATUS=""" & TestString(oSheet.Range("AD" & (i + 1)).Text) & """")  '30 <status>
                                    If TestString(oSheet.Range("AE" & (i + 1)).Text).Trim.Equals(String.Empty) Then        '31 <canc_date>
                                        sDate = ""
                                    Else
                                        dDate = Date.Parse(TestString(oSheet.Range("AE" & (i + 1)).Text), myDTFI)
                                        sDate = dDate.ToString(strDBDateFormat)
                                    End If

                                    sbFinal.Append(" CANCDATE=""" & sDate & """")   '31 <canc_date>

                                    sbFinal.Append(" REASONCODE=""" & TestString(oSheet.Range("AF" & (i + 1)).Text) & """")   '32 <reason_code>
                                    sbFinal.Append(" COMMENT=""" & TestString(oSheet.Range("AG" & (i + 1)).Text) & """")  '33 <comment>

                                    ' Every value is an attribute, so each row is an empty TABLA
                                    ' element on its own line.
                                    sbFinal.Append("></TABLA>" + vbCrLf)
                                    'End Genrate Table XML
                                    nValid = nValid + 1

                                Else
                                    ' Invalid rows are counted but not exported; their failing
                                    ' cells have already been added to InvalidCell.
                                    nInvalid = nInvalid + 1
                                End If
                            End If
                        Else

                            ' ROOT is closed here, on the first blank status after the sorted
                            ' data.
                            sbFinal.Append("</ROOT>")
                            Exit For
                        End If

                    Next

                    Dim sValue As String

                    sValue = sbFinal.ToString
                    ' Empties the builder once its text has been copied out.
                    sbFinal.Length = 0

                    ' Set before sending, so an exception from EnviarXML or the cleanup is
                    ' rethrown instead of being reported as an unreadable file.
                    bSent = True
                    ' The total passed is valid plus invalid, meaning every data row with a
                    ' status, whether or not it was exported.
                    EnviarXML(sValue, sFileName, nValid + nInvalid, nInvalid)

                    If Not oBook Is Nothing Then
                        DeleteReferences(oSheet)
                        oExcel.Workbooks(1).Close(False)
                        DeleteReferences(oBook)
                        oExcel.Quit()
                        DeleteReferences(oExcel)
                        GC.Collect()
                    End If
                End If

                ' The temporary copy is removed on both the rejection and the success paths, but
                ' only when no exception occurred.
                If System.IO.File.Exists(sLocation) Then
                    System.IO.File.Delete(sLocation)
                End If

            Catch ex As Exception
                ' After the send has started, the original exception is kept; before it, the user
                ' sees a generic message.
                If bSent Then Throw
                lblMsgImport.Text = "The file can not be read. Please verify that it is a valid Excel file."
            End Try
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' ReleaseComObject returns the remaining reference count, so the loop repeats until it drops
    ''' to zero and the wrapper is fully released. Any exception it throws is ignored, and the ByRef
    ''' parameter sets the caller's variable to Nothing either way.
    ''' </summary>
    Private Sub DeleteReferences(ByRef References As Object)
        Try
            Do Until System.Runtime.InteropServices.Marshal.ReleaseComObject(References) <= 0
            Loop
        Catch
        Finally
            References = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' A blank cell is valid; other text is trimmed and parsed with myDTFI, and a parse exception
    ''' logs the cell and returns False. For example, 05-Mar-2004 passes while abc fails.
    ''' </summary>
    Public Function ValidateFormatDate(ByVal sColumn As String, ByVal sCell As String) As Boolean
        Try
            If Not sCell.Trim.Equals(String.Empty) Then
                DateTime.Parse(sCell.Trim, myDTFI)
            End If
            Return True
        Catch
            ' Log line format: a tab, then COLUMN [uppercased header] VALUE [raw cell text], then
            ' a carriage return.
            InvalidCell = InvalidCell & "	COLUMN [" & sColumn.ToUpper & "] VALUE [" & sCell & "]" & vbCr
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Blank passes; otherwise the trimmed text must satisfy IsNumeric, so 12.50 passes and 12,5O
    ''' fails.
    ''' </summary>
    Public Function ValidateFormatNumber(ByVal sColumn As String, ByVal sCell As String) As Boolean
        If IsNumeric(sCell.Trim) Or sCell.Trim.Equals(String.Empty) Then
            Return True
        Else
            InvalidCell = InvalidCell & "	COLUMN [" & sColumn.ToUpper & "] VALUE [" & sCell & "]" & vbCr
            Return False
        End If
    End Function

    ''' <summary>
    ''' Compares the length of the trimmed text with the limit; with a limit of 2, AB passes and ABC
    ''' fails, and a blank always passes.
    ''' </summary>
    Public Function ValidateLength(ByVal sColumn As String, ByVal sCell As String, ByVal sLength As Integer) As Boolean
        If Len(sCell.Trim) <= sLength Or sCell.Trim.Equals(String.Empty) Then
            Return True
        Else
            InvalidCell = InvalidCell & "	COLUMN [" & sColumn.ToUpper & "] VALUE [" & sCell & "]" & vbCr
            Return False
        End If
    End Function

    ''' <summary>
    ''' Makes cell text fit inside a double-quoted XML attribute, trimming after each step. It
    ''' replaces ' with an acute accent and &amp; with "and", drops =, &lt; and &gt;, then turns
    ''' double quotes into &amp;quot;. The ampersand step runs before the quote step, so the &amp;
    ''' inside &amp;quot; survives. For example, O'Neil &amp; "Co" becomes O´Neil and
    ''' &amp;quot;Co&amp;quot;.
    ''' </summary>
    Public Function TestString(ByVal sCell As String) As String
        If Not sCell Is String.Empty Then
            sCell = Replace(sCell, "'", "´").Trim
            If sCell.Length > 0 Then
                sCell = Replace(sCell, "&", "and").Trim
            End If
            If sCell.Length > 0 Then
                sCell = Replace(sCell, "=", "").Trim
            End If
            If sCell.Length > 0 Then
                sCell = Replace(sCell, "<", "").Trim
            End If
            If sCell.Length > 0 Then
                sCell = Replace(sCell, ">", "").Trim
            End If
            If sCell.Length > 0 Then
                sCell = Replace(sCell, """", "&quot;").Trim
            End If
            If sCell.Length > 0 Then
                Return sCell
            Else : Return ""
            End If
        Else : Return ""
        End If
    End Function

    ''' <summary>
    ''' Passes the XML and row counts with the session user's access group, ID and login to the
    ''' business layer. On success, the string that ImportCases fills is read as the import log ID
    ''' and passed to ShowLog. On failure, that same string is shown as the message.
    ''' </summary>
    Private Sub EnviarXML(ByVal sXML As String, ByVal sFileName As String, ByVal nRows As Integer, ByVal nInvalid As Integer)
        Dim userSession As CAMS_ADMIN.EC_User = Me.GetUserFromSession
        Dim bcCase As New CAMS_BL.CC_Case
        Dim sIdLogImport As String
        If bcCase.ImportCases(sXML, userSession.AccessGroup, userSession.UserID, userSession.Login, sFileName, nRows, nInvalid, sIdLogImport) Then
            lblMsgImport.Text = "File has been uploaded successfully."
            ShowLog(CType(sIdLogImport, Integer))
        Else
            lblMsgImport.Text = sIdLogImport
        End If
    End Sub

    ''' <summary>
    ''' Builds the results text in three parts. First come the totals from the first row of the
    ''' summary dataset, then the locally rejected cells from InvalidCell. Last, for each error
    ''' reported by the business layer, its description followed by one tab-indented line per detail
    ''' row.
    ''' </summary>
    Private Sub ShowLog(ByVal nLogImportId As Integer)
        Dim dataCase As DataSet
        Dim dsImportLog As DataSet
        Dim dsImportErrors As DataSet
        Dim i, j As Integer

        Dim bc As New CAMS_BL.CC_Case
        dsImportLog = bc.GetSummaryImport(nLogImportId)
        Dim sLog As String
        ' sLog starts as Nothing, which VB string concatenation treats as empty.
        sLog = sLog & vbCr & "---------------------------- Results ----------------------------------" & vbCr
        sLog = sLog & "File Name" & vbTab & vbTab & ":  " & dsImportLog.Tables(0).Rows(0)("FileName").ToString & vbCr
        sLog = sLog & "Total Records" & vbTab & ":  " & dsImportLog.Tables(0).Rows(0)("TOTAL").ToString & vbCr
        sLog = sLog & "Total Records Added" & vbTab & ":  " & dsImportLog.Tables(0).Rows(0)("ADDED").ToString & vbCr
        sLog = sLog & "Total Records Updated" & vbTab & ":  " & dsImportLog.Tables(0).Rows(0)("UPDATED").ToString & vbCr
        sLog = sLog & "Total Records Failed" & vbTab & ":  " & dsImportLog.Tables(0).Rows(0)("FAILED").ToString & vbCr
        sLog = sLog & "------------------------------------------------------------------------" & vbCr

        dsImportErrors = bc.GetErrorImport(nLogImportId)

        ' The local validation section appears only when at least one cell failed in this request.
        If Not InvalidCell Is String.Empty And Not InvalidCell Is Nothing Then
            sLog = sLog & "CASE NOT PROCESSED: Invalid Format" & vbCr
            sLog = sLog & InvalidCell
        End If

        For i = 0 To dsImportErrors.Tables(0).Rows.Count - 1
            sLog = sLog & vbCr & dsImportErrors.Tables(0).Rows(i)("description") & vbCr
            ' Detail rows are fetched per error ID; only the first column of each is printed.
            dataCase = bc.GetDetailErrorsImport(nLogImportId, CType(dsImportErrors.Tables(0).Rows(i)("errorid"), Integer))
            For j = 0 To dataCase.Tables(0).Rows.Count - 1
                sLog = sLog & vbTab & dataCase.Tables(0).Rows(j).Item(0).ToString & vbCr
            Next
        Next

        ' Making the log visible here reverses the hiding done in Page_Load and btnImport_Click.
        txtLog.Visible = True
        txtLog.Text = sLog
    End Sub

    ''' <summary>
    ''' Leaves the page without importing anything.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        RedirectToHome()

    End Sub

End Class
