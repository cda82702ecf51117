Imports CAMS_BL.CC_GrantType
Imports PACNET.WebControls.PagingBar
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class frmGrantTypes
    Inherits CAMSBasePage

    Private Const FIRST_PAGE As Integer = 1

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here
        'Verify if the user has access to current page.
        Dim oUser As CAMS_ADMIN.EC_User = GetUserFromSession()
        ' Return stops the rest of the load from running for a user without access or without a
        ' session.
        If oUser Is Nothing OrElse Not HasAccessTo(GetControlID("frmGrantTypes.aspx"), oUser.AccessGroup) Then
            RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "")
            Return
        End If

        'Set the top menu
        mnuCams.CurrentGroup = Constants.MENU_MAINTENANCE_ID
        mnuCams.CurrentItem = Constants.MENU_MAINTENANCE_GRANTTYPE_ID

        'Event to avoid entering non-digit values for Records Per Page textBox.
        txtRecordsPerPage.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNo')")

        'Hide the error label for grant type
        lblValAbbrev.Visible = False

        ' OrElse keeps Convert.ToInt32 from running on text that is not an integer. Such text or a
        ' value below 1 becomes 100 before any RefreshResults call, so later conversions of this box
        ' see at least 1.
        If txtRecordsPerPage.Text.Trim().Equals(String.Empty) OrElse Not Integer.TryParse(txtRecordsPerPage.Text, Nothing) OrElse Convert.ToInt32(txtRecordsPerPage.Text) < 1 Then
            'Set the default number (100) of records per page.
            txtRecordsPerPage.Text = "100"
        End If

        If Not IsPostBack Then
            hdAction.Value = "I" 'Inserting mode
            'First of all load the grants.
            RefreshResults(FIRST_PAGE, txtRecordsPerPage.Text)
        End If

        If IsPostBack Then
            ' hdEvent is set on the client before submit and selects which action this postback
            ' performs.
            If hdEvent.Value = "save" Then
                'Save modifications
                Save()
            ElseIf hdEvent.Value = "selrow" Then
                'Select row from the result table
                SelectRow(Convert.ToInt32(hdRowId.Value))
                'Show item in the corresponding controls.
                ShowItem(Convert.ToInt32(hdRowId.Value))
            ElseIf hdEvent.Value = "cancel" Then
                'Return to home
                SetCancel()
            ElseIf hdEvent.Value = "add" Then
                'Add new grant
                btnAdd_Click()
            End If
        End If

        ' The breadcrumb in the parent's first frame is written only on first load.
        If Not IsPostBack Then
            Dim strScript As New StringBuilder()

            strScript.Append("<script language='Javascript'>")
            strScript.Append("var pag = window.parent.frames(0);")
            strScript.Append("pag.document.all.lblPath.innerHTML='Maintenance/Grant Types'")
            strScript.Append("<" & "/script>")

            Response.Write(strScript.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Show the no records label and hide the results panel when bValue is true.
    ''' </summary>
    ''' <param name="bValue"></param>
    ''' <remarks></remarks>
    Private Sub setNoRecordsFounds(ByVal bValue As Boolean)
        pnlNoResults.Visible = bValue
        pnlResults.Visible = Not bValue
    End Sub

    ''' <summary>
    ''' Refresh the grant's list according selected page.
    ''' </summary>
    ''' <param name="nPage"></param>
    ''' <remarks></remarks>
    Private Sub RefreshResults(ByVal nPage As Int32, ByVal nRecordsPerPage As Int32)
        Dim objData As DataSet
        Dim objGrantType As New CAMS_BL.CC_GrantType()
        Try
            ' The page size is read from txtRecordsPerPage rather than from nRecordsPerPage.
            objData = objGrantType.GetGrantTypes(nPage, txtRecordsPerPage.Text)
            If Not objData Is Nothing Then
                ' No rows means nothing to page, so the no-results panel is shown.
                If objData.Tables(0).Rows.Count = 0 Then
                    setNoRecordsFounds(True)
                ElseIf objData.Tables(0).Rows(0).Item("record_count") < Convert.ToInt32(txtRecordsPerPage.Text) Then
                    PagingBar1.TotalNPages = 1
                Else
                    Dim nResult As Object
                    Dim nRound As Object
                    Dim nTotalPages As Integer

                    ' Round up to whole pages. For example, 250 records at 100 per page gives 2.5,
                    ' which Decimal.Round rounds to 2 (banker's rounding), so 2.5 > 2 gives 3
                    ' pages. 300 records gives exactly 3, so 3 pages.
                    nResult = objData.Tables(0).Rows(0).Item("record_count") / (Convert.ToInt32(txtRecordsPerPage.Text))
                    nRound = Decimal.Round(CDec(nResult), 0)

                    If nResult > nRound Then
                        nTotalPages = nRound + 1
                    Else
                        nTotalPages = nRound
                    End If

                    'Set paging controls properties.
                    PagingBar1.TotalNPages = nTotalPages
                End If

                If objData.Tables(0).Rows.Count > 0 Then
                    ' The requested page number goes to GetGrantTypes, so the grid itself always
                    ' shows from its own first page.
                    dgResults.CurrentPageIndex = 0

                    'Set data source and other grid's properties.
                    dgResults.DataSource = objData
                    dgResults.DataBind()

                    'Set paging controls properties.
                    PagingBar1.PagesDisplayed = Convert.ToInt32(txtRecordsPerPage.Text)
                    PagingBar1.CurrentPage = nPage

                    'Update count for reords and pages.
                    lblTotalRecords.Text = objData.Tables(0).Rows(0)("record_count").ToString()
                    lblTotalPages.Text = PagingBar1.TotalNPages

                    setNoRecordsFounds(False)
                Else
                    setNoRecordsFounds(True)
                End If
            Else
                setNoRecordsFounds(True)
            End If
        Catch ex As System.Exception
            ' Any failure while loading shows the no-results panel and goes on to the error page.
            objData = Nothing
            setNoRecordsFounds(True)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reset controls to add new grant type.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub btnAdd_Click()
        txtGrantType.Text = String.Empty
        txtAbbreviation.Text = String.Empty
        txtThreshold.Text = String.Empty

        ' Clearing the event means a later postback that doesn't set hdEvent won't repeat the add.
        hdEvent.Value = ""

        hdAction.Value = "I" 'Inserting mode
        hdRowId.Value = ""
    End Sub

    ''' <summary>
    ''' Return to home page.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetCancel()
        RedirectToHome()
    End Sub

    ''' <summary>
    ''' Save grant type modifications
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Save()
        ' The mode comes from hdAction: "I" is set on first load and after add, insert or delete,
        ' and "U" is set by SelectRow. Any other value saves nothing.
        If hdAction.Value.Equals("I") Then
            'If it is inserting mode.
            Insert()
        ElseIf hdAction.Value.Equals("U") Then
            'If it is updating mode.
            Update()
        ElseIf hdAction.Value.Equals("D") Then
            'If it is deleting mode.
            Delete()
        End If
    End Sub

    ''' <summary>
    ''' Insert new grant type into database.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Insert()
        'Code for inserting grants types
        Dim objGrantType As CAMS_BL.CC_GrantType
        Dim objEGrantType As CAMS_BL.EC_GrantType = SetProperties()
        objGrantType = New CAMS_BL.CC_GrantType
        Dim sMessage As String
        If Not objEGrantType Is Nothing Then
            ' Only the "EXISTS" result shows a message. A success clears the form and reloads the
            ' list from page 1.
            If objGrantType.SaveGrantType(objEGrantType, sMessage) Then
                'Add new grant type
                btnAdd_Click()

                'Update list with the new grant type
                RefreshResults(FIRST_PAGE, Convert.ToInt32(txtRecordsPerPage.Text))
            Else
                'Grant type already exists.
                If sMessage = "EXISTS" Then
                    lblValAbbrev.Text = "Already exists in database"
                    lblValAbbrev.Visible = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Update grant type into database.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Update()
        'Code for updating grants types
        Dim objGrantType As CAMS_BL.CC_GrantType
        Dim objEGrantType As CAMS_BL.EC_GrantType = SetProperties()
        objGrantType = New CAMS_BL.CC_GrantType
        Dim sMessage As String

        If Not objEGrantType Is Nothing Then
            ' After the list reloads at its current page, the stored row index is selected again to
            ' restore the highlight and the fields.
            If objGrantType.UpdateGrantType(objEGrantType, sMessage) Then
                hdEvent.Value = ""

                'Update list with the new grant type
                RefreshResults(PagingBar1.CurrentPage, Convert.ToInt32(txtRecordsPerPage.Text))

                'Select modified row and show item.
                If Not hdRowId.Value.Trim().Equals(String.Empty) Then
                    'Select row from the result table
                    SelectRow(Convert.ToInt32(hdRowId.Value))
                    'Show item in the corresponding controls.
                    ShowItem(Convert.ToInt32(hdRowId.Value))
                End If
            Else
                'Grant type doesn't exist.
                If sMessage = "NOEXISTS" Then
                    lblValAbbrev.Text = "Doesn't exist in database"
                    lblValAbbrev.Visible = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Delete grant type.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Delete()
        'Code for delete grants types
        Dim objGrantType As CAMS_BL.CC_GrantType
        Dim objEGrantType As CAMS_BL.EC_GrantType = SetProperties()
        objGrantType = New CAMS_BL.CC_GrantType
        Dim sMessage As String

        If Not objEGrantType Is Nothing Then
            ' A successful delete resets the form to insert mode and reloads the list without the
            ' deleted type.
            If Not objGrantType.DeleteGrantType(objEGrantType, sMessage) Then
                'Grant type doesn't exist.
                If sMessage = "NOEXISTS" Then
                    lblValAbbrev.Text = "Doesn't exist in database"
                    lblValAbbrev.Visible = True
                End If
            Else
                'Reset controls for new grant type.
                btnAdd_Click()

                'Update list without the deleted grant type
                RefreshResults(FIRST_PAGE, Convert.ToInt32(txtRecordsPerPage.Text))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Set properties of the grant type object.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetProperties() As CAMS_BL.EC_GrantType
        'Code for setting grants types properties
        Dim objEGrantType As CAMS_BL.EC_GrantType = New CAMS_BL.EC_GrantType
        Dim objEUser As CAMS_ADMIN.EC_User = GetUserFromSession()

        With objEGrantType
            ' The abbreviation is stored upper-cased as the grant type ID, and the description is
            ' upper-cased too.
            .GrantTypeID = txtAbbreviation.Text.Trim().ToUpper()
            .Description = txtGrantType.Text.Trim().ToUpper()
            .Threshold = txtThreshold.Text.Trim()

            ' Both AddedBy and ChangedBy get the current login. With no session user, both are
            ' left unset.
            If Not objEUser Is Nothing Then
                .AddedBy = objEUser.Login
                .ChangedBy = objEUser.Login
            End If
        End With
        Return objEGrantType
    End Function

    Private Sub dgResults_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles dgResults.ItemDataBound
        ' The link passes the item's index within the current grid page. SelectRow and ShowItem
        ' use it as an index into dgResults.Items.
        If Not e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(0).Text = "<a href=""#"" onclick=""fnSelRow(" _
                & e.Item.ItemIndex.ToString() + ")""><img src=""../images/view.gif"" border=0></a>"
        End If
    End Sub

    ''' <summary>
    ''' Select grant type row from the results table.
    ''' </summary>
    ''' <param name="rowID"></param>
    ''' <remarks></remarks>
    Private Sub SelectRow(ByVal rowID As Integer)
        ' An out-of-range row index is caught and ignored. hdAction may already be set to "U" by
        ' then.
        Try
            Dim nCont As Integer

            If dgResults.Items.Count > 0 Then
                'Set the updating mode
                hdAction.Value = "U"

                'Reset to normal color all rows.
                For nCont = 0 To dgResults.Items.Count - 1
                    ' Even rows get the normal class and odd rows the alternating class, so the
                    ' previous highlight is cleared before the new one is set.
                    If nCont Mod 2 = 0 Then
                        dgResults.Items(nCont).CssClass = "PAGE_GRID_ITEM"
                    Else
                        dgResults.Items(nCont).CssClass = "PAGE_GRID_ALTERNATING"
                    End If
                Next
                'Base on row id sets the selected css class
                dgResults.Items(rowID).CssClass = "PAGE_GRID_ITEM_SELECTED"
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Show results in the controls on the screen.
    ''' </summary>
    ''' <param name="rowID"></param>
    ''' <remarks></remarks>
    Private Sub ShowItem(ByVal rowID As Integer)
        Try
            If dgResults.Items.Count > 0 Then
                ' Cell 2 holds the ID passed to GetGrantTypeByID. An empty cell loads nothing.
                Dim itemID As String = dgResults.Items(rowID).Cells(2).Text.Trim()
                If Not itemID.Equals(String.Empty) Then
                    LoadItem(itemID)
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Load grant type info on the controls.
    ''' </summary>
    ''' <param name="prmItemID"></param>
    ''' <remarks></remarks>
    Private Sub LoadItem(ByVal prmItemID As String)
        Dim objGrantType As New CAMS_BL.CC_GrantType()
        Dim objEGrantType As CAMS_BL.EC_GrantType = objGrantType.GetGrantTypeByID(prmItemID)
        If Not objEGrantType Is Nothing Then
            With objEGrantType
                txtGrantType.Text = .Description
                txtAbbreviation.Text = .GrantTypeID
                txtThreshold.Text = .Threshold
            End With
        End If
    End Sub

#Region " PAGING BAR "
    ''' <summary>
    ''' Page_Load runs before this handler, so the text has already been defaulted to 100 if it was
    ''' empty or below 1. A new page size always restarts at the first page.
    ''' </summary>
    Private Sub txtRecordsPerPage_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRecordsPerPage.TextChanged
        PagingBar1.CurrentPage = FIRST_PAGE
        PagingBar1.TotalNPages = 1
        ' PagesDisplayed follows the records-per-page value, as in RefreshResults.
        PagingBar1.PagesDisplayed = CInt(txtRecordsPerPage.Text)

        RefreshResults(FIRST_PAGE, txtRecordsPerPage.Text)
    End Sub

    Private Sub PagingBar1_ChangePage(ByVal sender As System.Object, ByVal e As PACNET.WebControls.ChangePageEventArgs) Handles PagingBar1.ChangePage
        'Update list according to selected page.
        RefreshResults(e.SelectedPage, txtRecordsPerPage.Text)
    End Sub
#End Region

End Class
