Option Strict Off
Option Explicit On

Imports CAMS_ADMIN
Imports CAMS_BL
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls


''' <summary>
''' Runs a client search page: it gathers the search criteria typed into the form, asks the
''' CC_Client business object for one page of matching clients and shows them in a paged grid.
''' Page_Load gates access on the first request and switches to a stripped-down popup layout when
''' the query string has event=popup. On later postbacks it acts on the action name that the browser
''' posts in hdEvent. RefreshResults is the one path to the data. It stores the criteria in session,
''' binds the grid and sizes PagingBar1, and the search button, paging bar and page-size box all
''' route through it. strSymbol must be read in Page_Load before any DataBind, because
''' dgResults_ItemDataBound prefixes it to the two amount columns.
''' </summary>
Public Class frmSClient
    Inherits CAMSBasePage

#Region "Objects"
    Protected WithEvents txtSurname As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAddress As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPostcode As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAppNINumber As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlGender As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlReligion As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnSearch As System.Web.UI.WebControls.Button
    Protected WithEvents btnPrint As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnOpen As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnCancel As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents rbOlder As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbYounger As System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtAppAge As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFchVisitedIni As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFchVisitedFin As System.Web.UI.WebControls.TextBox
    Protected WithEvents Img1 As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents Img2 As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents Img3 As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents Img4 As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents chkWPension As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkWPensionCredit As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkWOccupPension As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkWOtherIncome As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkWIncomeSupport As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtMoreLessThan As System.Web.UI.WebControls.TextBox
    Protected WithEvents rbMore As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbLess As System.Web.UI.WebControls.RadioButton
    ''' <summary>
    ''' Columns are addressed by index throughout: 0 holds the popup pick link, 1 holds the view
    ''' link, 4 holds the client id text, and 15 and 16 hold the two formatted amounts.
    ''' </summary>
    Protected WithEvents dgResults As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblTotalRecords As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalPages As System.Web.UI.WebControls.Label
    Protected WithEvents txtRecordsPerPage As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgBtnRefresh As System.Web.UI.WebControls.ImageButton
    Protected WithEvents PagingBar1 As PACNET.WebControls.PagingBar
    Protected WithEvents pnlResults As System.Web.UI.WebControls.Panel
    Protected WithEvents lblMsgNoResults As System.Web.UI.WebControls.Label
    Protected WithEvents pnlNoResults As System.Web.UI.WebControls.Panel
    Protected WithEvents colCamsMenu As System.Web.UI.HtmlControls.HtmlTableCell
    ''' <summary>
    ''' Posted back from the browser. hdEvent names the action to run, hdRowId gives the grid row
    ''' index, and hdItemID keeps the client id of the highlighted row for OpenClientPage.
    ''' </summary>
    Protected WithEvents hdEvent As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdRowId As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdItemID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblSymbol As System.Web.UI.WebControls.Label
    Protected WithEvents mnuCams As Menu

#End Region

    ''' <summary>
    ''' Page numbers passed to GetClients and PagingBar1 start at 1.
    ''' </summary>
    Private Const FIRST_PAGE As Integer = 1
    ''' <summary>
    ''' Set on every request from the Symbol app setting, before RefreshResults can bind rows.
    ''' </summary>
    Private strSymbol As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The access check runs only on the first request, and only when a user is found in
        ' session.
        If (Not IsPostBack) Then
            Dim currentUser As EC_User = Me.GetUserFromSession
            If (Not currentUser Is Nothing) Then
                If (Not Me.HasAccessTo(GetControlID("frmSClient.aspx"), currentUser.AccessGroup)) Then
                    RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "")
                End If

            End If
        End If

        'Tab
        mnuCams.CurrentGroup = Constants.MENU_SEARCH_ID
        mnuCams.CurrentItem = Constants.MENU_SEARCH_CLIENT_ID

        ' Popup mode hides the menu and the view column, shows the pick column instead, and
        ' removes the Open and Print buttons.
        If Not (Request.QueryString("event")) Is Nothing Then
            If (Request.QueryString("event").Equals("popup")) Then
                mnuCams.Visible = False
                Me.dgResults.Columns(1).Visible = False
                Me.dgResults.Columns(0).Visible = True
                Me.colCamsMenu.Visible = False
                Me.btnOpen.Visible = False
                Me.btnPrint.Visible = False
            End If
        End If

        Me.txtRecordsPerPage.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNo')")
        Me.txtAppAge.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNo')")
        ' The amount box passes a different second argument to fnOnlyDigits than the two boxes
        ' above it.
        Me.txtMoreLessThan.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decOK')")

        ' Runs on every request so that the later CType and Convert calls on this text get a valid
        ' number. Blank, non-numeric or values below 1 become 100, so "0" or "abc" give 100.
        ' OrElse stops Convert.ToInt32 from running on text that TryParse rejected.
        If Me.txtRecordsPerPage.Text.Trim.Equals(String.Empty) OrElse Not Integer.TryParse(Me.txtRecordsPerPage.Text, Nothing) OrElse Convert.ToInt32(Me.txtRecordsPerPage.Text) < 1 Then
            Me.txtRecordsPerPage.Text = "100"
        End If

        ' The headers are HTML-encoded, so they render as S>Amount and S<Amount.
        dgResults.Columns(15).HeaderText = "S&gt;Amount"
        dgResults.Columns(16).HeaderText = "S&lt;Amount"

        strSymbol = ConfigurationSettings.AppSettings("Symbol")

        ' The first request fills the dropdowns and shows page 1 with empty criteria. Postbacks
        ' instead act on the hdEvent value.
        If (Not IsPostBack()) Then

            LoadControls()
            Me.RefreshResults(FIRST_PAGE, CType(Me.txtRecordsPerPage.Text, Integer))

        Else
            If (hdEvent.Value = "selrow") Then
                SelectRow(Convert.ToInt32(hdRowId.Value))
            ElseIf (hdEvent.Value = "openclient") Then
                OpenClientPage()
            ElseIf (hdEvent.Value = "cancel") Then
                Me.SetCancel()
            End If

        End If

        ' Writes a script ahead of the page markup that puts the path text into lblPath in the
        ' parent's first frame.
        If Not IsPostBack Then
            'Set the text in the admin menu
            Dim strScript As New System.Text.StringBuilder

            strScript.Append("<script language='Javascript'>")
            strScript.Append("var pag = window.parent.frames(0);")
            strScript.Append("pag.document.all.lblPath.innerHTML='Search/Client'")
            strScript.Append("</script>")

            Response.Write(strScript.ToString())
        End If

        lblSymbol.Text = ConfigurationSettings.AppSettings("Symbol")
    End Sub

    ''' <summary>
    ''' Gender is a fixed list. Its blank first entry sends an empty gender criterion.
    ''' </summary>
    Private Sub LoadControls()
        Dim oDataSet As DataSet
        Dim objBL As New CC_Client

        'Genders
        Me.ddlGender.Items.Clear()
        Me.ddlGender.Items.Add(New ListItem("", ""))
        Me.ddlGender.Items.Add(New ListItem("Male", "M"))
        Me.ddlGender.Items.Add(New ListItem("Female", "F"))

        Try
            ' Religion is filled from the RELIGION table, with IDSEQUENCE as the value and
            ' DESCRIPTION as the text. A null dataset is thrown deliberately so that it takes the
            ' same fallback as any other failure.
            oDataSet = objBL.GetDataForControls()
            If Not oDataSet Is Nothing Then
                Util.FillDropDownList(oDataSet.Tables("RELIGION").DefaultView, Me.ddlReligion, "IDSEQUENCE", "DESCRIPTION", True, New ListItem("", ""))
            Else
                Throw New System.Exception("No data")
            End If
        Catch ex As Exception
            ' The fallback leaves one "Empty" item with a blank value, so ddlReligion.SelectedItem
            ' in RefreshResults still has an item to read.
            Me.ddlReligion.Items.Clear()
            Me.ddlReligion.Items.Add(New ListItem("Empty", ""))
        End Try
    End Sub

    ''' <summary>
    ''' True shows the no-results panel and hides the results, Print and Open. In popup mode Print
    ''' and Open stay hidden either way.
    ''' </summary>
    Private Sub setNoRecordsFounds(ByVal bValue As Boolean)
        Me.pnlNoResults.Visible = bValue
        Me.pnlResults.Visible = Not (bValue)
        Me.btnPrint.Visible = Not (bValue)
        Me.btnOpen.Visible = Not (bValue)

        If Not (Request.QueryString("event")) Is Nothing Then
            If (Request.QueryString("event").Equals("popup")) Then
                Me.btnPrint.Visible = False
                Me.btnOpen.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' The page size used for the query and the paging bar is read from txtRecordsPerPage, which
    ''' Page_Load has already normalized.
    ''' </summary>
    Private Sub RefreshResults(ByVal nPage As Integer, ByVal nRecordsPerPage As Integer)
        Dim dsclients As DataSet
        Dim objBL As New CC_Client
        Dim objSClient As New SearchClientParameters

        With objSClient
            .Surname = Me.txtSurname.Text.Trim
            .Name = Me.txtName.Text.Trim
            .ApplNin = Me.txtAppNINumber.Text.Trim
            .Address = Me.txtAddress.Text.Trim
            .Postcode = Me.txtPostcode.Text.Trim
            .Gender = Me.ddlGender.SelectedValue.Trim
            .GenderLabel = Me.ddlGender.SelectedItem.Text
            .Religion = Me.ddlReligion.SelectedValue.Trim
            .ReligionLabel = Me.ddlReligion.SelectedItem.Text
            .Age = Me.txtAppAge.Text.Trim
            .IniDVisited = Me.txtFchVisitedIni.Text.Trim
            .FinDVisited = Me.txtFchVisitedFin.Text.Trim
            .SavAmount = Me.txtMoreLessThan.Text.Trim

            ' Each income checkbox becomes a "Y" or "N" flag for the query.
            If chkWPension.Checked Then
                .WPension = "Y"
            Else
                .WPension = "N"
            End If

            If chkWOccupPension.Checked Then
                .WOCCPen = "Y"
            Else
                .WOCCPen = "N"
            End If

            If chkWIncomeSupport.Checked Then
                .WIncSup = "Y"
            Else
                .WIncSup = "N"
            End If

            If chkWOtherIncome.Checked Then
                .WOthInc = "Y"
            Else
                .WOthInc = "N"
            End If

            If chkWPensionCredit.Checked Then
                .WPenCred = "Y"
            Else
                .WPenCred = "N"
            End If


            ' Saving is "M", "L" or empty. When neither button is checked, SavingLabel is left
            ' unset.
            If (Me.rbMore.Checked) Then
                .Saving = "M"
                .SavingLabel = "More than"
            ElseIf (Me.rbLess.Checked) Then
                .Saving = "L"
                .SavingLabel = "Less than"
            Else
                .Saving = String.Empty

            End If

            ' OYThan follows the same pattern for the age comparison: "O", "Y" or empty, with
            ' OYThanLabel set only when a button is checked.
            If (Me.rbOlder.Checked) Then
                .OYThan = "O"
                .OYThanLabel = "Older than"
            ElseIf (Me.rbYounger.Checked) Then
                .OYThan = "Y"
                .OYThanLabel = "Younger than"
            Else
                .OYThan = String.Empty

            End If

        End With


        ' Replaces any earlier criteria under "SClientParams". This happens before the query runs,
        ' so the criteria are stored even if the query fails.
        Session.Add("SClientParams", objSClient)


        Try
            With objSClient
                ' The arguments are positional, so their order must match the GetClients
                ' signature.
                dsclients = objBL.GetClients(nPage, CType(Me.txtRecordsPerPage.Text, Integer), .Surname, .Name, _
                                                                .ApplNin, _
                                                                .Address, _
                                                                .Postcode, _
                                                                .Gender, _
                                                                .Religion, _
                                                                .OYThan, _
                                                                .Age, _
                                                                .IniDVisited, _
                                                                .FinDVisited, _
                                                                .Saving, _
                                                                .SavAmount, _
                                                                .WPension, _
                                                                .WOCCPen, _
                                                                .WIncSup, _
                                                                .WPenCred, _
                                                                .WOthInc)
            End With

            If Not dsclients Is Nothing Then
                If (dsclients.Tables(0).Rows.Count = 0) Then
                    setNoRecordsFounds(True)
                ElseIf dsclients.Tables(0).Rows(0).Item("record_count") < Convert.ToInt32(Me.txtRecordsPerPage.Text) Then
                    Me.PagingBar1.TotalNPages = 1
                Else
                    Dim pagesRatio As Object
                    Dim roundedPages As Object
                    Dim totalPages As Integer
                    ' This is a ceiling division. With 250 records at 100 per page, the ratio is
                    ' 2.5, which Decimal.Round makes 2. Since 2.5 > 2, the total is 3 pages. With
                    ' 200 records the ratio is 2, so there are 2 pages. With 350 the ratio of 3.5
                    ' rounds to 4, which is not exceeded, so there are 4 pages.
                    pagesRatio = dsclients.Tables(0).Rows(0).Item("record_count") / Convert.ToInt32(Me.txtRecordsPerPage.Text)
                    roundedPages = Decimal.Round(pagesRatio, 0)
                    If pagesRatio > roundedPages Then
                        totalPages = roundedPages + 1
                    Else
                        totalPages = CType(roundedPages, Integer)
                    End If
                    Me.PagingBar1.TotalNPages = totalPages
                End If

                ' Only a non-empty page binds the grid and fills the totals labels. Each of the
                ' other outcomes shows the no-results panel.
                If dsclients.Tables(0).Rows.Count > 0 Then
                    Me.dgResults.CurrentPageIndex = 0
                    Me.dgResults.DataSource = dsclients
                    Me.dgResults.DataBind()
                    Me.PagingBar1.PagesDisplayed = Convert.ToInt32(Me.txtRecordsPerPage.Text)
                    Me.PagingBar1.CurrentPage = nPage
                    Me.lblTotalRecords.Text = dsclients.Tables(0).Rows(0).Item("record_count").ToString
                    Me.lblTotalPages.Text = Me.PagingBar1.TotalNPages
                    Call setNoRecordsFounds(False)
                Else
                    Call setNoRecordsFounds(True)
                End If
            Else
                Call setNoRecordsFounds(True)

            End If
        Catch ex As Exception
            ' The panels are switched to the no-results state before the exception is rethrown to
            ' the caller.
            dsclients = Nothing
            setNoRecordsFounds(True)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the two link cells on every non-header item. The pick link passes the client id
    ''' text from cell 4, and the view link passes the item index that comes back as hdRowId.
    ''' </summary>
    Private Sub dgResults_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgResults.ItemDataBound
        ' we include this event just to customize each row.
        Dim drv As DataRowView
        If (e.Item.ItemType <> ListItemType.Header) Then
            e.Item.Cells(1).Text = "<a href=""#"" onclick=""fnSelRow(" + e.Item.ItemIndex.ToString() + ")""><img src=""../images/view.gif"" border=0></a>"
            e.Item.Cells(0).Text = "<a href=""#"" onclick=""fnSetClient('" + e.Item.Cells(4).Text + "')""><img src=""../images/check.gif"" border=0></a>"

            drv = CType(e.Item.DataItem, System.Data.DataRowView)
            ' Items with no bound row stop here, so only data rows get the amount formatting.
            If drv Is Nothing Then Exit Sub

            ' The format "#,###.00" turns 1234.5 into "1,234.50" and 0.5 into ".50", and the
            ' configured symbol goes in front.
            e.Item.Cells(15).Text = strSymbol + String.Format("{0:#,###.00}", drv.Item("MOREAMOUNT"))
            e.Item.Cells(16).Text = strSymbol + String.Format("{0:#,###.00}", drv.Item("LESSAMOUNT"))

        End If
    End Sub

    ''' <summary>
    ''' Records the client id from cell 4 of the chosen row, resets every row to its even or odd
    ''' style, and then marks the chosen row as selected.
    ''' </summary>
    Private Sub SelectRow(ByVal rowID As Integer)
        Dim nIndex As Integer

        ' A rowID outside the grid fails at the hdItemID line before any style changes, and the
        ' exception is swallowed, so the page stays as it was.
        Try
            If dgResults.Items.Count > 0 Then
                hdItemID.Value = dgResults.Items(rowID).Cells(4).Text
                For nIndex = 0 To dgResults.Items.Count - 1
                    If nIndex Mod 2 = 0 Then
                        dgResults.Items(nIndex).CssClass = "PAGE_GRID_ITEM"
                    Else
                        dgResults.Items(nIndex).CssClass = "PAGE_GRID_ALTERNATING"
                    End If
                Next

                dgResults.Items(rowID).CssClass = "PAGE_GRID_ITEM_SELECTED"

            End If
        Catch ex As Exception
            'nothing to do
        End Try
    End Sub

    ''' <summary>
    ''' Resets the paging bar to page 1 of 1 before reloading. RefreshResults then sets the real
    ''' page count.
    ''' </summary>
    Private Sub txtRecordsPerPage_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRecordsPerPage.TextChanged
        Me.PagingBar1.CurrentPage = FIRST_PAGE
        Me.PagingBar1.TotalNPages = 1
        Me.PagingBar1.PagesDisplayed = CType(Me.txtRecordsPerPage.Text, Integer)
        RefreshResults(FIRST_PAGE, CType(Me.txtRecordsPerPage.Text, Integer))
    End Sub

    Private Sub PagingBar1_ChangePage(ByVal sender As Object, ByVal e As PACNET.WebControls.ChangePageEventArgs) Handles PagingBar1.ChangePage
        RefreshResults(e.SelectedPage, CType(Me.txtRecordsPerPage.Text, Integer))
        ' The selection is cleared because row indexes now refer to a different page of clients.
        Me.hdItemID.Value = String.Empty
    End Sub

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        ' A new search always starts from page 1 and drops any earlier row selection.
        Me.RefreshResults(FIRST_PAGE, CType(Me.txtRecordsPerPage.Text, Integer))
        Me.hdItemID.Value = String.Empty
    End Sub

    Private Sub SetCancel()
        ' In popup mode Cancel closes the browser window with script. Otherwise it goes to the
        ' home page.
        If Not (Request.QueryString("event")) Is Nothing Then
            If (Request.QueryString("event").Equals("popup")) Then
                Response.Write("<script language=""javascript"">window.close();</script>")
            Else
                RedirectToHome()
            End If
        Else
            RedirectToHome()
        End If
    End Sub

    Private Sub OpenClientPage()
        Dim strScriptPath As String = ApplicationPath
        Dim strURL As String = ""

        ' Avoids a doubled or missing slash. An ApplicationPath of "/app" gives
        ' "/app/New/frmClients.aspx?action=u&clientid=" followed by hdItemID.
        If (strScriptPath.EndsWith("/")) Then
            strURL = strScriptPath & "New/frmClients.aspx?action=u&clientid=" & hdItemID.Value
        Else
            strURL = strScriptPath & "/New/frmClients.aspx?action=u&clientid=" & hdItemID.Value
        End If

        ' Passing True ends the current response, so nothing after this runs for the request.
        Response.Redirect(strURL, True)
    End Sub

    Private Sub dgResults_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgResults.SelectedIndexChanged

    End Sub

End Class
