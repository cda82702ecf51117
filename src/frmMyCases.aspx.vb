Imports CAMS_BL
Imports CAMS_ADMIN
Imports CAMS_BL.UserManagementSystem
Imports CAMS_BL.ManualClosureSystem
Imports CAMS_BL.CaseManagementSystem
Imports PACNET.WebControls

''' <summary>
''' Lists the cases of the logged-in user as a pageable grid, filtered by the "status" query string
''' ("N", "A" or "IA"). Page_Load checks the user's access group and puts the user ID into the HA or
''' TA filter. It then sets the menu and status label and normalises the page size. On the first
''' request it loads page 1; on a postback it acts on the action named in the hidden fields.
''' RefreshResults builds the search criteria, keeps them in session, calls GetCases and works out
''' the page count from the returned record_count. A grid row's view link leads to SelectRow, which
''' records the case ID that OpenCase later redirects with.
''' </summary>
Public Class frmMyCases
    Inherits CAMSBasePage

    Protected WithEvents dgResults As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblTotalRecords As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalPages As System.Web.UI.WebControls.Label
    Protected WithEvents txtRecordsPerPage As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgBtnRefresh As System.Web.UI.WebControls.ImageButton
    Protected WithEvents pnlResults As System.Web.UI.WebControls.Panel
    Protected WithEvents lblMsgNoResults As System.Web.UI.WebControls.Label
    Protected WithEvents pnlNoResults As System.Web.UI.WebControls.Panel
    Protected WithEvents lblStatus As System.Web.UI.WebControls.Label
    Protected WithEvents PagingBar1 As PACNET.WebControls.PagingBar
    Protected WithEvents lblUser As System.Web.UI.WebControls.Label
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button

    Protected WithEvents btnPrint As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnOpen As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' The hidden fields carry client-side actions across postbacks. hdEvent names the action
    ''' ("selrow" or "openclient"), hdRowId holds a grid item index, and hdItemID holds the selected
    ''' case ID that OpenCase reads.
    ''' </summary>
    Protected WithEvents hdEvent As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdRowId As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdItemID As System.Web.UI.HtmlControls.HtmlInputHidden

    Protected WithEvents mnuCams As Menu

#Region "Web Form Designer Generated Code"

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region "Variables"
    ''' <summary>
    ''' Page numbers are 1-based, both for the PagingBar and for GetCases.
    ''' </summary>
    Private Const FIRST_PAGE As Integer = 1
    ''' <summary>
    ''' These are rebuilt on every request in Page_Load, because fields do not survive postbacks. At
    ''' most one is filled, depending on whether the user is in group HA or TA. An empty value is
    ''' passed to GetCases as the HA or TA criterion.
    ''' </summary>
    Private strHA As String = ""
    Private strTA As String = ""
#End Region

#Region "Methods"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' If no user is in session, the access check and filter setup are skipped, and both strHA
        ' and strTA stay empty.
        Dim User As EC_User = GetUserFromSession()

        If Not User Is Nothing Then
            ' Only users in access groups "TA" and "HA" get past this check; every other group is
            ' sent to login with an access-denied error.
            If (Not User.AccessGroup = "TA") And (Not User.AccessGroup = "HA") Then
                RedirectToLogin(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE)
            Else
                lblUser.Text = User.Name & " " & User.Surname

                If User.AccessGroup = "HA" Then
                    Me.strHA = User.UserID.ToString()

                ElseIf User.AccessGroup = "TA" Then
                    Me.strTA = User.UserID.ToString()

                End If

            End If
        End If

        ' A request with no status is redirected. A status other than N, A or IA sets no menu item
        ' or label, but is still passed to GetCases by RefreshResults.
        If Not Request.QueryString("status") Is Nothing Then

            If Request.QueryString("status").Equals("N") Then
                mnuCams.CurrentGroup = Constants.MENU_SEARCH_ID
                mnuCams.CurrentItem = Constants.MENU_SEARCH_MYCASES_ID

                ' On the first request only, writes script that sets the path text of lblPath in
                ' the parent window's first frame.
                If Not IsPostBack Then
                    Dim sPath As New System.Text.StringBuilder
                    sPath.Append("<script language='Javascript'>")
                    sPath.Append("var pag = window.parent.frames(0);")
                    sPath.Append("pag.document.all.lblPath.innerHTML='Search/My Cases/Normal'")
                    sPath.Append("</script>")
                    Response.Write(sPath.ToString)
                End If


                lblStatus.Text = "Normal"

            ElseIf Request.QueryString("status").Equals("A") Then
                mnuCams.CurrentGroup = Constants.MENU_SEARCH_ID
                mnuCams.CurrentItem = Constants.MENU_SEARCH_MYCASES_ID

                If Not IsPostBack Then
                    Dim sPath As New System.Text.StringBuilder
                    sPath.Append("<script language='Javascript'>")
                    sPath.Append("var pag = window.parent.frames(0);")
                    sPath.Append("pag.document.all.lblPath.innerHTML='Search/My Cases/Attention'")
                    sPath.Append("</script>")
                    Response.Write(sPath.ToString)
                End If


                lblStatus.Text = "Attention"

            ElseIf Request.QueryString("status").Equals("IA") Then
                mnuCams.CurrentGroup = Constants.MENU_SEARCH_ID
                mnuCams.CurrentItem = Constants.MENU_SEARCH_MYCASES_ID
                If Not IsPostBack Then
                    Dim sPath As New System.Text.StringBuilder
                    sPath.Append("<script language='Javascript'>")
                    sPath.Append("var pag = window.parent.frames(0);")
                    sPath.Append("pag.document.all.lblPath.innerHTML='Search/My Cases/Immediate Attention'")
                    sPath.Append("</script>")
                    Response.Write(sPath.ToString)
                End If


                lblStatus.Text = "Immediate Attention"

            End If
        Else
            RedirectToLogin(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE)
        End If


        txtRecordsPerPage.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNo')")

        ' Falls back to 100 rows per page when the box is blank, not an integer (this includes
        ' values too large for Int32) or below 1. For example, "0" or "abc" both become "100".
        ' This runs before any handler reads the text, so later CType calls get a valid number.
        If (txtRecordsPerPage.Text.Trim.Equals(String.Empty)) OrElse Not Integer.TryParse(txtRecordsPerPage.Text, Nothing) OrElse Convert.ToInt32(txtRecordsPerPage.Text) < 1 Then
            txtRecordsPerPage.Text = "100"
        End If

        ' On postbacks the grid is not rebound here; it is rebuilt from view state, so SelectRow
        ' and OpenCase work on the rows bound earlier.
        If Not IsPostBack Then
            RefreshResults(FIRST_PAGE, CType(txtRecordsPerPage.Text, Integer))
        Else
            If hdEvent.Value = "selrow" Then
                SelectRow(Convert.ToInt32(hdRowId.Value))
            ElseIf hdEvent.Value = "openclient" Then
                OpenCase()
            End If
        End If

    End Sub

    Private Sub setNoRecordsFounds(ByVal bValue As Boolean)
        pnlNoResults.Visible = bValue
        pnlResults.Visible = Not bValue
        btnPrint.Visible = Not bValue
        btnOpen.Visible = Not bValue
    End Sub
    ''' <summary>
    ''' The page size is read from txtRecordsPerPage, which Page_Load has already normalised.
    ''' </summary>
    Private Sub RefreshResults(ByVal nPage As Integer, ByVal nRecordsPerPage As Integer)
        '1. Call Business Layer in order to get the Cases 
        Dim oCase As CC_Case = New CC_Case
        Dim ds As DataSet
        Dim criteria As New AllCasesParameters

        With criteria
            .CaseId = ""
            .RefNum = ""
            .SimRefNum = ""
            .GT = ""
            .SimGT = ""
            .Surname = ""
            .Address = ""
            .Postcode = ""

            If Not Request.QueryString("status") Is Nothing Then
                .Status = Request.QueryString("status")
            End If

            .Stage = ""
            .GO = ""
            .HA = strHA
            .TA = strTA
            .Contractor = ""

            .IsFromMyCases = "Y"
        End With

        ' Replaces any earlier criteria stored under "AllCasesParams" with those of this search.
        Session.Add("AllCasesParams", criteria)

        Try
            With criteria
                ds = oCase.GetCases(nPage, CType(txtRecordsPerPage.Text, Integer), .IsFromMyCases, .CaseId, .RefNum, .SimRefNum, .GT, .SimGT, .Surname, .Address, .Postcode, .Status, .GO, .Stage, .HA, .TA, .Contractor)
            End With

            If Not ds Is Nothing Then

                If ds.Tables(0).Rows.Count = 0 Then
                    setNoRecordsFounds(True)
                Else
                    ' record_count in the first row is taken as the total number of matching
                    ' cases, not the number of rows returned. If it is below the page size, there
                    ' is one page.
                    If ds.Tables(0).Rows(0).Item("record_count") < Convert.ToInt32(txtRecordsPerPage.Text) Then
                        PagingBar1.TotalNPages = 1
                    Else
                        Dim pagesRatio As Object = ds.Tables(0).Rows(0).Item("record_count") / Convert.ToInt32(txtRecordsPerPage.Text)
                        ' Decimal.Round rounds halves to even, so the comparison below adds a page
                        ' whenever rounding went down. This gives a ceiling. For example, 250
                        ' records at 100 per page gives 2.5, which rounds to 2, and 2.5 > 2 gives
                        ' 3 pages. 270 gives 2.7, which rounds to 3, so 3 pages. 200 gives exactly
                        ' 2 pages.
                        Dim roundedPages As Object = Decimal.Round(CDec(pagesRatio), 0)

                        Dim total_pages As Integer
                        If pagesRatio > roundedPages Then
                            total_pages = roundedPages + 1
                        Else
                            total_pages = roundedPages
                        End If

                        PagingBar1.TotalNPages = total_pages
                    End If
                End If

                If ds.Tables(0).Rows.Count > 0 Then
                    'Page the result
                    dgResults.CurrentPageIndex = 0
                    dgResults.DataSource = ds
                    dgResults.DataBind()

                    PagingBar1.PagesDisplayed = Convert.ToInt32(txtRecordsPerPage.Text)
                    PagingBar1.CurrentPage = nPage

                    lblTotalRecords.Text = ds.Tables(0).Rows(0).Item("record_count").ToString
                    lblTotalPages.Text = PagingBar1.TotalNPages
                    setNoRecordsFounds(False)
                Else
                    setNoRecordsFounds(True)
                End If
            Else
                setNoRecordsFounds(True)
            End If
        Catch ex As Exception
            ds = Nothing
            setNoRecordsFounds(True)
            Throw
        End Try

    End Sub
    Private Sub dgResults_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgResults.ItemDataBound
        If Not e.Item.ItemType = System.Web.UI.WebControls.ListItemType.Header Then
            ' Replaces the first cell with a view link that passes the item index to fnSelRow. The
            ' index is the value SelectRow later receives through hdRowId.
            e.Item.Cells(0).Text = "<a href=""#"" onclick=""fnSelRow(" & e.Item.ItemIndex.ToString & ")""><img src=""../images/view.gif"" border=0></a>"
        End If
    End Sub
    Private Sub SelectRow(ByVal rowID As Integer)

        Try

            If dgResults.Items.Count > 0 Then
                ' Cell 1 is taken as the case ID. It is stored in hdItemID so a later "openclient"
                ' postback can open that case.
                hdItemID.Value = dgResults.Items(rowID).Cells(1).Text

                Dim i As Integer
                ' Restores the alternating styles on every row, so only the newly chosen row keeps
                ' the selected style.
                For i = 0 To dgResults.Items.Count - 1
                    If i Mod 2 = 0 Then
                        dgResults.Items(i).CssClass = "PAGE_GRID_ITEM"
                    Else
                        dgResults.Items(i).CssClass = "PAGE_GRID_ALTERNATING"
                    End If

                Next
                dgResults.Items(rowID).CssClass = "PAGE_GRID_ITEM_SELECTED"

            End If
        Catch ex As Exception

        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Change events fire after Page_Load, so by now the text holds a valid positive integer.
    ''' </summary>
    Private Sub txtRecordsPerPage_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRecordsPerPage.TextChanged
        'Reset paging options
        PagingBar1.CurrentPage = FIRST_PAGE
        PagingBar1.TotalNPages = 1
        PagingBar1.PagesDisplayed = CType(txtRecordsPerPage.Text, Integer)

        RefreshResults(FIRST_PAGE, CType(txtRecordsPerPage.Text, Integer))
    End Sub
    Private Sub PagingBar1_ChangePage(ByVal sender As Object, ByVal e As PACNET.WebControls.ChangePageEventArgs) Handles PagingBar1.ChangePage
        RefreshResults(e.SelectedPage, CType(txtRecordsPerPage.Text, Integer))
        ' Clears the selection so a case chosen on the previous page cannot be opened from the new
        ' one.
        hdItemID.Value = String.Empty
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        RedirectToHome()
    End Sub

    Private Sub OpenCase()
        Dim strHomePath As String = ApplicationPath

        Dim sUrl As String = ""

        ' Joins the application path to the case page with exactly one slash. The case is opened
        ' in update mode ("action=u") with the stored case ID.
        If strHomePath.EndsWith("/") Then

            sUrl = strHomePath & "New/frmCase.aspx?action=u&caseid=" & Me.hdItemID.Value
        Else
            sUrl = strHomePath & "/New/frmCase.aspx?action=u&caseid=" & Me.hdItemID.Value
        End If

        ' Passing True ends the current response once the redirect is issued.
        Response.Redirect(sUrl, True)
    End Sub
End Class
