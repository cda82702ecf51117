''' <summary>
''' Maintenance page for professionals: it lists them in a paged grid, loads a chosen row into the
''' edit form, and inserts, updates or deletes through CAMS_BL.CC_Professional. Client script posts
''' back with hdEvent set to save, selrow, cancel or add, and Page_Load dispatches on that value.
''' hdAction (I, U or D) decides what Save does, hdItemID carries the edited record's id, and
''' hdRowId carries the grid row position. After each change RefreshResults rebinds the grid and the
''' paging bar. The profession query string filters the list and preselects the dropdown, and
''' event=popup hides the menu and shows a column that hands a row's id to fnSetProfessional.
''' </summary>
Public Class frmProfessionals
    Inherits CAMSBasePage

    Protected WithEvents txtSurname As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAddress As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPostcode As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlProfession As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTelephone As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMobile As System.Web.UI.WebControls.TextBox
    Protected WithEvents dgResults As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblTotalRecords As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalPages As System.Web.UI.WebControls.Label
    Protected WithEvents txtRecordsPerPage As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgBtnRefresh As System.Web.UI.WebControls.ImageButton
    Protected WithEvents PagingBar1 As PACNET.WebControls.PagingBar

    Protected WithEvents pnlResults As System.Web.UI.WebControls.Panel
    Protected WithEvents lblMsgNoResults As System.Web.UI.WebControls.Label
    Protected WithEvents pnlNoResults As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Names the postback action for Page_Load to run; it is cleared after an add or a successful
    ''' update so a later postback does not repeat it.
    ''' </summary>
    Protected WithEvents hdEvent As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Save mode: "I" insert, "U" update, "D" delete; SelectRow sets "U" and btnAdd_Click resets to
    ''' "I".
    ''' </summary>
    Protected WithEvents hdAction As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Zero-based position of the chosen row in dgResults, not the record id.
    ''' </summary>
    Protected WithEvents hdRowId As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Id of the record in the form; left empty for a new record so SetProperties leaves
    ''' ProfessionalID unset.
    ''' </summary>
    Protected WithEvents hdItemID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents colCamsMenu As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents btnAdd As System.Web.UI.WebControls.Button
    Protected WithEvents mnuCams As Menu
    Const FIRST_PAGE As Int32 = 1

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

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
    ''' Page_Load runs before the grid, paging bar and textbox event handlers, so the page size is
    ''' checked here before they read it.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If IsPostBack = False Then
            Dim ouser As CAMS_ADMIN.EC_User = Me.GetUserFromSession
            If ouser IsNot Nothing Then
                ' The access check runs only on the first request and only when a user is found in
                ' the session.
                If Not Me.HasAccessTo(Me.GetControlID("frmProfessionals.aspx"), ouser.AccessGroup) Then Me.RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "")
            End If
        End If
        mnuCams.CurrentGroup = Constants.MENU_MAINTENANCE_ID
        mnuCams.CurrentItem = Constants.MENU_MAINTENANCE_PROFESSIONAL_ID

        If Not (Request.QueryString("event")) Is Nothing Then
            If Request.QueryString("event").Equals("popup") Then
                mnuCams.Visible = False
                ' Column 7 holds the select link built in dgResults_ItemDataBound and is shown
                ' only in popup mode.
                dgResults.Columns(7).Visible = True
                colCamsMenu.Visible = False
            End If
        End If
        txtRecordsPerPage.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNo')")

        ' A page size that is blank, not an Int32 or below 1 is reset to 100, e.g. "0" or "abc"
        ' becomes "100"; later CType calls on this text depend on this.
        If Me.txtRecordsPerPage.Text.Trim.Equals(String.Empty) OrElse Not Integer.TryParse(txtRecordsPerPage.Text, Nothing) OrElse Convert.ToInt32(txtRecordsPerPage.Text) < 1 Then Me.txtRecordsPerPage.Text = "100"
        If IsPostBack = False Then
            Me.LoadDropDownLists()
            ' A fresh form starts in insert mode, so saving before picking a row creates a record.
            hdAction.Value = "I"
            Me.RefreshResults(FIRST_PAGE, CType(txtRecordsPerPage.Text, Integer))
        End If

        If IsPostBack Then
            If hdEvent.Value = "save" Then 'Update information on datagrid due to the user inserts, updates or deletes a record
                Me.Save()
            ElseIf hdEvent.Value = "selrow" Then 'if user selects one record on datagrid
                ' The row is highlighted first and its record loaded second; both read the id from
                ' the grid's cell 1.
                SelectRow(Convert.ToInt32(hdRowId.Value))
                ShowItem(Convert.ToInt32(hdRowId.Value))
            ElseIf hdEvent.Value = "cancel" Then 'Flag event in case user cancel updating
                SetCancel()
            ElseIf hdEvent.Value = "add" Then
                Me.btnAdd_Click()
            End If
        End If

        ' On the first request only, a script sets lblPath in the parent window's first frame to
        ' show where the user is.
        If IsPostBack = False Then
            Dim sInit As New System.Text.StringBuilder
            sInit.Append("<script language='Javascript'>")
            sInit.Append("var pag = window.parent.frames(0);")
            sInit.Append("pag.document.all.lblPath.innerHTML='Maintenance/Professionals'")
            sInit.Append("</script>")
            Response.Write(sInit.ToString)
        End If
    End Sub



    ''' <summary>
    ''' Fills the profession list from the PROFESSIONS table and preselects the profession query
    ''' value in upper case; any failure, including no dataset, leaves a single "Empty" item with an
    ''' empty value.
    ''' </summary>
    Private Sub LoadDropDownLists()
        Dim oCC_Professional As CAMS_BL.CC_Professional = New CAMS_BL.CC_Professional
        Try

            Dim dsData As DataSet = oCC_Professional.GetDataForControls
            If Not dsData Is Nothing Then
                Util.FillDropDownList(dsData.Tables("PROFESSIONS").DefaultView, Me.ddlProfession, "IDSEQUENCE", "DESCRIPTION", True, New ListItem("", ""))
                If Not (Request.QueryString("profession")) Is Nothing Then
                    Util.SelectValueFromDropDown(Me.ddlProfession, Request.QueryString("profession").ToUpper)
                End If
            Else
                Throw New Exception("No data")
            End If
        Catch ex As Exception
            Me.ddlProfession.Items.Clear()
            Me.ddlProfession.Items.Add(New System.Web.UI.WebControls.ListItem("Empty", ""))
        End Try

    End Sub

    ''' <summary>
    ''' Shows exactly one of the two panels: true shows the no-results message, false shows the
    ''' grid.
    ''' </summary>
    Private Sub setNoRecordsFounds(ByVal bValue As Boolean)
        Me.pnlNoResults.Visible = bValue
        Me.pnlResults.Visible = Not bValue
    End Sub

    ''' <summary>
    ''' The row count requested and used for page maths is read from txtRecordsPerPage, and
    ''' record_count is read from the first returned row as the total.
    ''' </summary>
    Private Sub RefreshResults(ByVal nPage As Integer, ByVal nRecordsPerPage As Integer)

        Dim oCC_Professional As New CAMS_BL.CC_Professional
        Dim ds As DataSet

        Dim profession As String = ""

        If Not (Request.QueryString("profession")) Is Nothing Then
            profession = Request.QueryString("profession")
        End If

        Try
            ds = oCC_Professional.GetProfessionals(nPage, CType(txtRecordsPerPage.Text, Integer), profession)
            If Not ds Is Nothing Then
                If ds.Tables(0).Rows.Count = 0 Then
                    Me.setNoRecordsFounds(True)
                Else
                    ' Totals below the page size give one page; otherwise the page count is
                    ' rounded up.
                    If ds.Tables(0).Rows(0).Item("record_count") < Convert.ToInt32(txtRecordsPerPage.Text) Then
                        PagingBar1.TotalNPages = 1
                    Else
                        ' Example: 250 records at 100 per page gives 2.5, Decimal.Round gives 2
                        ' (banker's rounding), 2.5 > 2 so 3 pages; 350 gives 3.5, rounds to 4, not
                        ' greater, so 4 pages; 200 gives exactly 2.
                        Dim dPages As Object = ds.Tables(0).Rows(0).Item("record_count") / Convert.ToInt32(txtRecordsPerPage.Text)

                        Dim nPages As Object = Decimal.Round(CType(dPages, Decimal), 0)

                        Dim nTPages As Integer
                        If dPages > nPages Then
                            nTPages = nPages + 1
                        Else
                            nTPages = nPages
                        End If
                        PagingBar1.TotalNPages = nTPages
                    End If
                End If

                If ds.Tables(0).Rows.Count > 0 Then
                    ' The page number is already passed to GetProfessionals, so the grid's own
                    ' page index is reset to 0.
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

    ''' <summary>
    ''' Clears the form and hidden fields and returns to insert mode, so the next save creates a new
    ''' record; Insert and Delete reuse it after success.
    ''' </summary>
    Private Sub btnAdd_Click()

        hdItemID.Value = String.Empty
        txtSurname.Text = String.Empty
        txtName.Text = String.Empty
        txtAddress.Text = String.Empty
        Me.txtPostcode.Text = String.Empty

        txtEmail.Text = String.Empty
        txtTelephone.Text = String.Empty
        txtMobile.Text = String.Empty

        Try
            ' Selects the blank entry; an exception here is ignored and leaves the profession as
            ' it was.
            Util.SelectValueFromDropDown(Me.ddlProfession, String.Empty)
        Catch ex As Exception
            'Error could happen because list value is not in the ddl
        End Try
        hdEvent.Value = ""
        hdAction.Value = "I"
        hdRowId.Value = ""

    End Sub

    ''' <summary>
    ''' In popup mode cancelling closes the browser window; otherwise the user is sent home.
    ''' </summary>
    Private Sub SetCancel()

        If Not (Request.QueryString("event")) Is Nothing Then
            If Request.QueryString("event").Equals("popup") Then
                Me.Response.Write("<script language=""javascript"">window.close();</script>")
            Else
                Me.RedirectToHome()
            End If
        Else
            Me.RedirectToHome()
        End If
    End Sub
    ''' <summary>
    ''' Any hdAction other than I, U or D does nothing.
    ''' </summary>
    Private Sub Save()

        If hdAction.Value.Equals("I") Then
            Insert()
        ElseIf hdAction.Value.Equals("U") Then
            Update()
        ElseIf hdAction.Value.Equals("D") Then
            Delete()
        End If

    End Sub

    ''' <summary>
    ''' On success the form is cleared and the list returns to page 1; a failed save redirects to
    ''' the unexpected-error page.
    ''' </summary>
    Private Sub Insert()
        Dim oProperties As CAMS_BL.EC_Professional = Me.SetProperties()
        Dim oCC_Professional As New CAMS_BL.CC_Professional
        Dim sErrorID As String
        If oProperties IsNot Nothing Then
            If oCC_Professional.SaveProfessional(oProperties, sErrorID) Then
                Me.btnAdd_Click()
                RefreshResults(FIRST_PAGE, Convert.ToInt32(txtRecordsPerPage.Text))
            Else
                RedirectToMsgPage("ERROR_UNEXPECTED")
            End If
        End If
    End Sub

    ''' <summary>
    ''' On success the current page is reloaded and the same row position is reselected and
    ''' reloaded, so the form shows whatever record now sits at that position; a failure redirects
    ''' to the error page whatever sErrorID holds.
    ''' </summary>
    Private Sub Update()
        Dim oProperties As CAMS_BL.EC_Professional = Me.SetProperties()
        Dim oCC_Professional As New CAMS_BL.CC_Professional
        Dim sErrorID As String
        If oProperties IsNot Nothing Then
            If Not oCC_Professional.UpdateProfessional(oProperties, sErrorID) Then
                If sErrorID = "NOEXISTS" Then
                End If
                RedirectToMsgPage("ERROR_UNEXPECTED")
            Else
                hdEvent.Value = ""
                RefreshResults(PagingBar1.CurrentPage, Convert.ToInt32(txtRecordsPerPage.Text))
                If Not hdRowId.Value.Trim.Equals(String.Empty) Then
                    SelectRow(Convert.ToInt32(hdRowId.Value))
                    ShowItem(Convert.ToInt32(hdRowId.Value))
                End If
            End If

        End If


    End Sub

    ''' <summary>
    ''' On success the form is cleared and the list returns to page 1; a failure redirects to the
    ''' error page.
    ''' </summary>
    Private Sub Delete()
        Dim oProperties As CAMS_BL.EC_Professional = Me.SetProperties()
        Dim oCC_Professional As New CAMS_BL.CC_Professional
        Dim sErrorID As String

        If oProperties IsNot Nothing Then
            If Not oCC_Professional.DeleteProfessional(oProperties, sErrorID) Then
                If sErrorID = "NOEXISTS" Then
                End If
                RedirectToMsgPage("ERROR_UNEXPECTED")
            Else
                Me.btnAdd_Click()
                RefreshResults(FIRST_PAGE, Convert.ToInt32(txtRecordsPerPage.Text))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the entity from the form: surname, name and postcode are trimmed and upper-cased,
    ''' other text is only trimmed, and the logged-in user's login fills both AddedBy and ChangedBy.
    ''' </summary>
    Private Function SetProperties() As CAMS_BL.EC_Professional
        Dim oProperties As New CAMS_BL.EC_Professional
        Dim oUser As CAMS_ADMIN.EC_User = Me.GetUserFromSession
        With oProperties
            If Not hdItemID.Value.Equals(String.Empty) Then
                ' A non-numeric id here makes CType throw.
                .ProfessionalID = CType(hdItemID.Value, Integer)
            End If
            .Surname = Me.txtSurname.Text.Trim.ToUpper
            .Name = Me.txtName.Text.Trim.ToUpper
            .Address = Me.txtAddress.Text.Trim
            .Postcode = Me.txtPostcode.Text.Trim.ToUpper
            .Email = Me.txtEmail.Text.Trim
            .Mobile = Me.txtMobile.Text.Trim
            .Telephone = Me.txtTelephone.Text.Trim
            .Profession = Me.ddlProfession.SelectedValue
            If oUser IsNot Nothing Then
                .AddedBy = oUser.Login
                .ChangedBy = oUser.Login
            End If

        End With
        Return oProperties
    End Function

    ''' <summary>
    ''' Only data rows get links; header and footer rows are left as bound.
    ''' </summary>
    Private Sub dgResults_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgResults.ItemDataBound
        If e.Item.ItemType = ListItemType.Item OrElse e.Item.ItemType = ListItemType.AlternatingItem Then
            ' The view link passes the row's index to fnSelRow, which matches the hdRowId that
            ' SelectRow and ShowItem expect.
            e.Item.Cells(0).Text = "<a href=""#"" onclick=""fnSelRow(" + e.Item.ItemIndex.ToString + ")""><img src=""../images/view.gif"" border=0></a>"
            ' The id text from cell 1 is put into the script without quotes, so it reaches
            ' fnSetProfessional as a number.
            e.Item.Cells(7).Text = "<a href=""#"" onclick=""fnSetProfessional(" + e.Item.Cells(1).Text + ")""><img src=""../images/check.gif"" border=0></a>"

        End If
    End Sub

    ''' <summary>
    ''' Switches to update mode, copies the row's id into hdItemID, restripes every row by even or
    ''' odd index and then highlights the chosen one; errors such as an out-of-range index are
    ''' ignored.
    ''' </summary>
    Private Sub SelectRow(ByVal rowID As Integer)
        Try
            If Me.dgResults.Items.Count > 0 Then
                hdAction.Value = "U"
                hdItemID.Value = Me.dgResults.Items(rowID).Cells(1).Text

                For i As Integer = 0 To dgResults.Items.Count - 1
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

    ''' <summary>
    ''' Loads the record whose id is in cell 1 of the given row; a blank id or any error leaves the
    ''' form unchanged.
    ''' </summary>
    Private Sub ShowItem(ByVal rowID As Integer)
        Try
            If dgResults.Items.Count > 0 Then
                Dim sItemID As String = dgResults.Items(rowID).Cells(1).Text.Trim
                If Not sItemID.Equals(String.Empty) Then
                    LoadItem(CType(sItemID, Integer))
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' If no record is found for the id, the form keeps its current values.
    ''' </summary>
    Private Sub LoadItem(ByVal prmItemID As Integer)
        Dim oCC_Professional As New CAMS_BL.CC_Professional

        Dim oData As CAMS_BL.EC_Professional = oCC_Professional.GetProfessionalByID(prmItemID)
        If Not oData Is Nothing Then
            With oData
                hdItemID.Value = CType(.ProfessionalID, String)
                Me.txtSurname.Text = .Surname
                Me.txtName.Text = .Name
                Me.txtAddress.Text = .Address
                Me.txtPostcode.Text = .Postcode
                Me.txtEmail.Text = .Email
                Me.txtTelephone.Text = .Telephone
                Me.txtMobile.Text = .Mobile
                Try
                    ' A profession missing from the list is ignored and the dropdown keeps its
                    ' current selection.
                    Util.SelectValueFromDropDown(Me.ddlProfession, .Profession)
                Catch
                    'Error could happen because list value selected does not exist in the ddl
                End Try

            End With
        End If
    End Sub

    ''' <summary>
    ''' A new page size restarts paging at page 1 before the grid is reloaded.
    ''' </summary>
    Private Sub txtRecordsPerPage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRecordsPerPage.TextChanged
        PagingBar1.CurrentPage = FIRST_PAGE
        PagingBar1.TotalNPages = FIRST_PAGE
        PagingBar1.PagesDisplayed = CType(Me.txtRecordsPerPage.Text, Integer)
        RefreshResults(FIRST_PAGE, CType(txtRecordsPerPage.Text, Integer))
    End Sub

    ''' <summary>
    ''' Reloads the grid for the page chosen in the paging bar at the current page size.
    ''' </summary>
    Private Sub PagingBar1_ChangePage(ByVal sender As Object, ByVal e As PACNET.WebControls.ChangePageEventArgs) Handles PagingBar1.ChangePage
        RefreshResults(e.SelectedPage, CType(txtRecordsPerPage.Text, Integer))
    End Sub


End Class
