Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CAMS_ADMIN
Imports CAMS_BL

''' <summary>
''' Lets a user browse a paged grid of users and, when the session user is in access group "MA",
''' add, edit or delete users through one shared form. Page_Load routes each postback by the hidden
''' hdEvent value. The hidden hdAction value ("I", "U" or "D") tells Save whether to insert, update
''' or delete. A chosen grid row arrives as an index in hdRowId. SelectRow and ShowItem read the
''' user ID from that row's second cell, and LoadItem fills the form from CC_User. After a
''' successful save, RefreshResults rebuilds the grid for one page and works out the page count from
''' the record_count column of the first returned row.
''' </summary>
Public Class frmUsers
    Inherits CAMSBasePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents txtSurname As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAbbr As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtLogin As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlAccessGroup As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkActNotification As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkAllowInternetCnn As System.Web.UI.WebControls.CheckBox
    Protected WithEvents dgResults As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblTotalRecords As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalPages As System.Web.UI.WebControls.Label
    Protected WithEvents txtRecordsPerPage As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgBtnRefresh As System.Web.UI.WebControls.ImageButton
    Protected WithEvents PagingBar1 As PACNET.WebControls.PagingBar
    Protected WithEvents pnlResults As System.Web.UI.WebControls.Panel
    Protected WithEvents lblMsgNoResults As System.Web.UI.WebControls.Label
    Protected WithEvents pnlNoResults As System.Web.UI.WebControls.Panel
    Protected WithEvents hdEvent As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdAction As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdRowId As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdItemID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdPassword As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblValLogin As System.Web.UI.WebControls.Label
    Protected WithEvents lblValAbbrev As System.Web.UI.WebControls.Label
    Protected WithEvents btnDelete As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnSave As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnCancel As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents Button1 As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnAdd As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents mnuCams As Menu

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
    ''' Page numbers passed to CC_User.GetUsers and PagingBar1 start at 1.
    ''' </summary>
    Const FIRST_PAGE As Integer = 1

    ''' <summary>
    ''' Order matters: the access check and control locking run on first load only, the page size is
    ''' defaulted before any query uses it, the grid is bound on first load, and only then are
    ''' postback events dispatched.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If (Not Page.IsPostBack) Then
            Dim UserLogged As EC_User = GetUserFromSession()
            If Not UserLogged Is Nothing Then
                ' A logged user whose group lacks access to this page is sent to the access-denied
                ' message page. With no session user the check is skipped, and ValidateUser then
                ' changes nothing.
                If Not HasAccessTo(GetControlID("frmUsers.aspx"), UserLogged.AccessGroup) Then
                    Me.RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "")
                End If
            End If
            Me.ValidateUser(UserLogged)
        End If

        Me.mnuCams.CurrentGroup = Constants.MENU_SETTINGS_ID
        Me.mnuCams.CurrentItem = Constants.MENU_SETTINGS_USERS_ID

        Me.txtRecordsPerPage.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNo')")
        Me.chkActNotification.Attributes.Add("onclick", "chkActNotification_onCheckedChanged()")

        ' Both validation labels are hidden on every request, so a message reappears only when
        ' Insert or Update sets it again.
        Me.lblValAbbrev.Visible = False
        Me.lblValLogin.Visible = False

        ' OrElse stops at the first true test, so Convert.ToInt32 runs only on text that parsed.
        ' Blank, non-numeric or below-1 text becomes "100": "abc" fails TryParse, and "0" parses
        ' but is less than 1. Later CInt and Convert calls on this text rely on the reset.
        If Me.txtRecordsPerPage.Text.Trim.Equals(String.Empty) OrElse Not Integer.TryParse(Me.txtRecordsPerPage.Text, Nothing) OrElse Convert.ToInt32(Me.txtRecordsPerPage.Text) < 1 Then
            Me.txtRecordsPerPage.Text = "100"
        End If

        If Not Page.IsPostBack Then
            Me.LoadDropDownLists()
            ' Starts in insert mode, so a save with nothing selected inserts a new user.
            Me.hdAction.Value = "I"
            RefreshResults(FIRST_PAGE, CInt(Me.txtRecordsPerPage.Text))
        End If

        If Page.IsPostBack Then
            ' A save postback is acted on only for group "MA", the same group for which
            ' ValidateUser shows the save controls.
            If Me.hdEvent.Value = "save" AndAlso GetUserFromSession().AccessGroup = "MA" Then
                Me.Save()
            ElseIf Me.hdEvent.Value = "selrow" Then
                ' SelectRow must run first because it switches hdAction to "U" and stores the user
                ' ID in hdItemID; ShowItem then loads that user into the form.
                Me.SelectRow(Convert.ToInt32(Me.hdRowId.Value))
                Me.ShowItem(Convert.ToInt32(Me.hdRowId.Value))
            ElseIf Me.hdEvent.Value = "cancel" Then
                Me.SetCancel()
            ElseIf Me.hdEvent.Value = "add" Then
                Me.btnAdd_Click()
            End If
        End If

        ' On first load, a script is written that sets the lblPath text in the first frame of the
        ' parent window.
        If (Not Page.IsPostBack) Then
            Dim strb As New System.Text.StringBuilder
            strb.Append("<script language='Javascript'>")
            strb.Append("var pag = window.parent.frames(0);")
            strb.Append("pag.document.all.lblPath.innerHTML='Settings/Users'")
            strb.Append("</script>")
            Response.Write(strb.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Group "MA" gets editable fields, an enabled list and checkboxes, and visible Save, Delete
    ''' and Add buttons. Any other group gets the same controls read-only, disabled or hidden. A
    ''' Nothing user leaves every control as declared.
    ''' </summary>
    Private Sub ValidateUser(ByVal oUser As EC_User)
        If Not oUser Is Nothing Then
            If oUser.AccessGroup = "MA" Then
                Me.btnSave.Visible = True
                Me.btnDelete.Visible = True
                Me.btnAdd.Visible = True
                Me.txtSurname.ReadOnly = False
                Me.txtAbbr.ReadOnly = False
                Me.txtEmail.ReadOnly = False
                Me.txtLogin.ReadOnly = False
                Me.txtName.ReadOnly = False
                Me.txtPassword.ReadOnly = False

                Me.ddlAccessGroup.Enabled = True

                Me.chkActNotification.Enabled = True
                Me.chkAllowInternetCnn.Enabled = True
            Else
                Me.btnSave.Visible = False
                Me.btnDelete.Visible = False
                Me.btnAdd.Visible = False
                Me.txtSurname.ReadOnly = True
                Me.txtAbbr.ReadOnly = True
                Me.txtEmail.ReadOnly = True
                Me.txtLogin.ReadOnly = True
                Me.txtName.ReadOnly = True
                Me.txtPassword.ReadOnly = True

                Me.ddlAccessGroup.Enabled = False

                Me.chkActNotification.Enabled = False
                Me.chkAllowInternetCnn.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills ddlAccessGroup from the ACCESSGROUPS table, using IDSEQUENCE as the value, DESCRIPTION
    ''' as the text, and the extra empty ListItem passed to Util.FillDropDownList.
    ''' </summary>
    Private Sub LoadDropDownLists()
        Dim oControls As System.Data.DataSet
        Dim oUserCtrl As New CC_User

        Try
            oControls = oUserCtrl.GetDataForControls

            If Not oControls Is Nothing Then
                Util.FillDropDownList(oControls.Tables("ACCESSGROUPS").DefaultView, Me.ddlAccessGroup, "IDSEQUENCE", "DESCRIPTION", True, New ListItem("", ""))
            Else
                ' Throwing here sends a Nothing result to the same fallback as any other failure.
                Throw New Exception("No data")
            End If

        Catch ex As Exception
            ' On any error the list is left with a single "Empty" item whose value is "".
            Me.ddlAccessGroup.Items.Clear()
            Me.ddlAccessGroup.Items.Add(New ListItem("Empty", ""))
        End Try
    End Sub

    ''' <summary>
    ''' Shows exactly one of the two panels: True shows the no-results panel, False shows the grid
    ''' panel.
    ''' </summary>
    Private Sub setNoRecordsFounds(ByVal bValue As Boolean)
        Me.pnlNoResults.Visible = bValue
        Me.pnlResults.Visible = Not bValue
    End Sub

    ''' <summary>
    ''' The page size used for the query and for the page count is read from txtRecordsPerPage. An
    ''' empty table, a Nothing dataset or any exception shows the no-results panel.
    ''' </summary>
    Private Sub RefreshResults(ByVal nPage As Integer, ByVal nRecordsPerPage As Integer)
        Dim oUsers As System.Data.DataSet
        Dim oUserCtrl As New CC_User

        Try
            oUsers = oUserCtrl.GetUsers(nPage, CInt(Me.txtRecordsPerPage.Text))

            If Not oUsers Is Nothing Then
                If oUsers.Tables(0).Rows.Count = 0 Then
                    Me.setNoRecordsFounds(True)
                Else
                    ' When record_count is below the page size, everything fits on one page.
                    If oUsers.Tables(0).Rows(0).Item("record_count") < Convert.ToInt32(Me.txtRecordsPerPage.Text) Then
                        Me.PagingBar1.TotalNPages = 1
                    Else
                        Dim pagesRatio As Object
                        Dim roundedPages As Object
                        ' Works out the page count by rounding up. 270 records at 100 per page
                        ' gives 2.7, which rounds to 3, so 3 pages. 250 gives 2.5, which
                        ' Decimal.Round takes to 2 under banker's rounding; 2.5 > 2, so 3 pages.
                        ' 300 gives exactly 3 pages.
                        pagesRatio = oUsers.Tables(0).Rows(0).Item("record_count") / Convert.ToInt32(Me.txtRecordsPerPage.Text)
                        roundedPages = Decimal.Round(CDec(pagesRatio), 0)
                        If pagesRatio > roundedPages Then
                            Me.PagingBar1.TotalNPages = roundedPages + 1
                        Else
                            Me.PagingBar1.TotalNPages = roundedPages
                        End If
                    End If
                End If

                If oUsers.Tables(0).Rows.Count > 0 Then
                    ' The grid binds only the rows GetUsers returned, so its own page index stays
                    ' at 0 while PagingBar1 tracks nPage.
                    Me.dgResults.CurrentPageIndex = 0
                    Me.dgResults.DataSource = oUsers
                    Me.dgResults.DataBind()
                    Me.PagingBar1.PagesDisplayed = Convert.ToInt32(Me.txtRecordsPerPage.Text)
                    Me.PagingBar1.CurrentPage = nPage
                    Me.lblTotalRecords.Text = oUsers.Tables(0).Rows(0).Item("record_count").ToString
                    Me.lblTotalPages.Text = PagingBar1.TotalNPages
                    Me.setNoRecordsFounds(False)
                Else
                    Me.setNoRecordsFounds(True)
                End If
            Else
                '* return empty set
                Me.setNoRecordsFounds(True)
            End If
        Catch ex As Exception
            ' The no-results panel is shown before the exception is rethrown to the caller.
            oUsers = Nothing
            Me.setNoRecordsFounds(True)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Puts the form into a blank insert state. It is also called after a successful insert or
    ''' delete. Clearing hdItemID matters because SetProperties sets UserID only when hdItemID is
    ''' non-empty.
    ''' </summary>
    Private Sub btnAdd_Click()
        'Clean inputs
        Me.hdItemID.Value = String.Empty
        Me.txtSurname.Text = String.Empty
        Me.txtName.Text = String.Empty
        Me.txtAbbr.Text = String.Empty
        Me.txtEmail.Text = String.Empty
        Me.txtLogin.Text = String.Empty
        Me.txtPassword.Text = String.Empty
        Me.hdPassword.Value = String.Empty
        Me.chkActNotification.Checked = False
        Me.chkAllowInternetCnn.Checked = False
        Try
            ' Any error while selecting the empty value is ignored, so the form still clears.
            Util.SelectValueFromDropDown(Me.ddlAccessGroup, String.Empty)
        Catch
        End Try
        Me.hdEvent.Value = ""
        Me.hdAction.Value = "I"
        Me.hdRowId.Value = ""
    End Sub

    ''' <summary>
    ''' Cancel leaves the page instead of resetting the form.
    ''' </summary>
    Private Sub SetCancel()
        RedirectToHome()
    End Sub

    ''' <summary>
    ''' Any hdAction value other than "I", "U" or "D" makes the save do nothing.
    ''' </summary>
    Private Sub Save()
        If Me.hdAction.Value.Equals("I") Then
            Me.Insert()
        ElseIf Me.hdAction.Value.Equals("U") Then
            Me.Update()
        ElseIf Me.hdAction.Value.Equals("D") Then
            Me.Delete()
        End If
    End Sub

    ''' <summary>
    ''' On success, the form is cleared and the first page is reloaded. On failure, the typed values
    ''' stay in the form, and only the USEREXISTS and LOGINEXISTS codes produce an inline message.
    ''' Any other code shows nothing.
    ''' </summary>
    Private Sub Insert()
        Dim oUserEnt As EC_User = SetProperties()
        Dim oUserCtrl As New CC_User
        Dim strMessageError As String

        If Not oUserEnt Is Nothing Then
            If oUserCtrl.SaveUser(oUserEnt, strMessageError) Then
                btnAdd_Click()
                RefreshResults(FIRST_PAGE, Convert.ToInt32(Me.txtRecordsPerPage.Text))
            Else
                If strMessageError = "USEREXISTS" Then
                    Me.lblValAbbrev.Text = "Abbrev. exists for <br>the access " & _
                        "group selected"
                    Me.lblValAbbrev.Visible = True
                ElseIf strMessageError = "LOGINEXISTS" Then
                    Me.lblValLogin.Text = "Login exists in database"
                    Me.lblValLogin.Visible = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' ERROR_LOGIN is shown inline, while the TA, HA and GO codes redirect to their message pages.
    ''' On success, the paging bar's current page is reloaded and the row at hdRowId is reselected,
    ''' so the form shows the stored values.
    ''' </summary>
    Private Sub Update()
        Dim oUserEnt As EC_User = SetProperties()
        Dim oUserCtrl As New CC_User
        Dim strMessageError As String

        If Not oUserEnt Is Nothing Then
            If Not oUserCtrl.UpdateUser(oUserEnt, strMessageError) Then
                If strMessageError = "ERROR_LOGIN" Then
                    Me.lblValLogin.Text = "Login cannot be modified"
                    Me.lblValLogin.Visible = True
                ElseIf strMessageError = "ERROR_TA" Then
                    RedirectToMsgPage(Constants.CONST_ERROR_USER_IN_CASE_TA, "")
                ElseIf strMessageError = "ERROR_HA" Then
                    RedirectToMsgPage(Constants.CONST_ERROR_USER_IN_CASE_HA, "")
                ElseIf strMessageError = "ERROR_GO" Then
                    RedirectToMsgPage(Constants.CONST_ERROR_USER_IN_GRANTOFFICE, "")
                End If
            Else
                Me.hdEvent.Value = ""
                RefreshResults(Me.PagingBar1.CurrentPage, Convert.ToInt32(Me.txtRecordsPerPage.Text))
                If Not Me.hdRowId.Value.Trim.Equals(String.Empty) Then
                    Me.SelectRow(Convert.ToInt32(Me.hdRowId.Value))
                    Me.ShowItem(Convert.ToInt32(Me.hdRowId.Value))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A failed delete redirects to a message page. A successful one clears the form and reloads
    ''' the first page.
    ''' </summary>
    Private Sub Delete()
        Dim oUserEnt As EC_User = SetProperties()
        Dim oUserCtrl As New CC_User
        Dim strMessageError As String

        If Not oUserEnt Is Nothing Then
            If Not oUserCtrl.DeleteUser(oUserEnt, strMessageError) Then
                RedirectToMsgPage(Constants.CONST_ERROR_USER_NOTDELETED, "")
            Else
                btnAdd_Click()
                RefreshResults(FIRST_PAGE, Convert.ToInt32(Me.txtRecordsPerPage.Text))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the entity from the form. Surname, name and abbreviation are trimmed and uppercased,
    ''' while email and login are only trimmed. Both AddedBy and ChangedBy get the session user's
    ''' login when there is one.
    ''' </summary>
    Private Function SetProperties() As EC_User
        Dim oUserEnt As New EC_User
        Dim oUsrLogged As EC_User

        oUsrLogged = GetUserFromSession()

        With oUserEnt
            If Not Me.hdItemID.Value.Equals(String.Empty) Then
                ' Left unset for inserts, because btnAdd_Click empties hdItemID.
                .UserID = CType(Me.hdItemID.Value, Integer)
            End If
            .Surname = Me.txtSurname.Text.Trim.ToUpper
            .Name = Me.txtName.Text.Trim.ToUpper
            .Abbreviation = Me.txtAbbr.Text.Trim.ToUpper
            .Email = Me.txtEmail.Text.Trim
            .Login = Me.txtLogin.Text.Trim
            ' A blank password box falls back to the value held in hdPassword, which LoadItem
            ' fills. Whichever value is chosen goes through Util.Encrypt.
            .Password = Util.Encrypt(If(Me.txtPassword.Text.Trim = "", Me.hdPassword.Value, Me.txtPassword.Text.Trim))
            .AccessGroup = Me.ddlAccessGroup.SelectedValue
            ' The two checkboxes are stored as "Y" or "N" flags, which LoadItem reads back.
            If chkActNotification.Checked Then
                .EmailNotif = "Y"
            Else
                .EmailNotif = "N"
            End If
            If chkAllowInternetCnn.Checked Then
                .ConnectOutside = "Y"
            Else
                .ConnectOutside = "N"
            End If
            If Not oUsrLogged Is Nothing Then
                .AddedBy = oUsrLogged.Login
                .ChangedBy = oUsrLogged.Login
            End If
        End With
        Return oUserEnt
    End Function

    ''' <summary>
    ''' The first cell of every non-header item, footer and pager included, becomes a link that
    ''' passes the item's zero-based ItemIndex to the client function fnSelRow. SelectRow and
    ''' ShowItem later use hdRowId as an index into dgResults.Items.
    ''' </summary>
    Private Sub dgResults_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgResults.ItemDataBound
        If e.Item.ItemType <> ListItemType.Header Then
            e.Item.Cells(0).Text = "<a href=""#"" onclick=""fnSelRow(" + e.Item.ItemIndex.ToString + ")""><img src=""../images/view.gif"" border=0></a>"
        End If
    End Sub

    ''' <summary>
    ''' Switches to update mode and copies the user ID from the row's second cell into hdItemID. It
    ''' then restyles all rows, even indexes as PAGE_GRID_ITEM and odd ones as
    ''' PAGE_GRID_ALTERNATING, before marking the chosen row. Any exception, such as an out-of-range
    ''' index, is swallowed.
    ''' </summary>
    Private Sub SelectRow(ByVal rowID As Integer)
        Dim i As Integer

        Try
            If Me.dgResults.Items.Count > 0 Then
                Me.hdAction.Value = "U"
                Me.hdItemID.Value = Me.dgResults.Items(rowID).Cells(1).Text

                For i = 0 To Me.dgResults.Items.Count - 1
                    If (i Mod 2) = 0 Then
                        Me.dgResults.Items(i).CssClass = "PAGE_GRID_ITEM"
                    Else
                        Me.dgResults.Items(i).CssClass = "PAGE_GRID_ALTERNATING"
                    End If
                Next

                Me.dgResults.Items(rowID).CssClass = "PAGE_GRID_ITEM_SELECTED"
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Unlike SelectRow, errors here, such as a non-numeric ID cell, propagate. A blank ID cell
    ''' loads nothing.
    ''' </summary>
    Private Sub ShowItem(ByVal rowID As Integer)
        Try
            If Me.dgResults.Items.Count > 0 Then
                Dim sItemID As String = Me.dgResults.Items(rowID).Cells(1).Text.Trim
                If Not sItemID.Equals(String.Empty) Then
                    Me.LoadItem(CType(sItemID, Integer))
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' If GetUserByID returns Nothing, the form is left as it was. The stored password goes through
    ''' Util.Encrypt into hdPassword and is never put in txtPassword. An access group missing from
    ''' the list is ignored.
    ''' </summary>
    Private Sub LoadItem(ByVal prmItemID As Integer)
        Dim oUserCtrl As New CC_User
        Dim oUserEnt As EC_User

        oUserEnt = oUserCtrl.GetUserByID(prmItemID)
        If Not oUserEnt Is Nothing Then
            With oUserEnt
                Me.hdItemID.Value = .UserID.ToString
                Me.txtSurname.Text = .Surname
                Me.txtName.Text = .Name
                Me.txtAbbr.Text = .Abbreviation
                Me.txtLogin.Text = .Login
                Me.hdPassword.Value = Util.Encrypt(.Password)
                Me.txtEmail.Text = .Email
                Try
                    Util.SelectValueFromDropDown(Me.ddlAccessGroup, .AccessGroup)
                Catch
                End Try
                If .EmailNotif = "Y" Then
                    chkActNotification.Checked = True
                Else
                    chkActNotification.Checked = False
                End If
                If .ConnectOutside = "Y" Then
                    chkAllowInternetCnn.Checked = True
                Else
                    chkAllowInternetCnn.Checked = False
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' A new page size resets paging to the first page before the query runs.
    ''' </summary>
    Private Sub txtRecordsPerPage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRecordsPerPage.TextChanged
        Me.PagingBar1.CurrentPage = FIRST_PAGE
        Me.PagingBar1.TotalNPages = 1
        Me.PagingBar1.PagesDisplayed = CType(Me.txtRecordsPerPage.Text, Integer)
        Me.RefreshResults(FIRST_PAGE, CType(Me.txtRecordsPerPage.Text, Integer))
    End Sub

    ''' <summary>
    ''' Fetches the page chosen in the paging bar at the current page size.
    ''' </summary>
    Private Sub PagingBar1_ChangePage(ByVal sender As Object, ByVal e As PACNET.WebControls.ChangePageEventArgs) Handles PagingBar1.ChangePage
        Me.RefreshResults(e.SelectedPage, CType(Me.txtRecordsPerPage.Text, Integer))
    End Sub
End Class
