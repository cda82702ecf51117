Imports System.Text
Imports System.Configuration
Imports System.Web.UI.WebControls

''' <summary>
''' Lists contractors in a paged grid and edits one contractor at a time in the form fields above
''' it. Client script sets the hidden fields hdEvent, hdRowId and hdAction and posts back, and
''' Page_Load dispatches on hdEvent to save, select a row, cancel or clear the form. hdAction ("I",
''' "U" or "D") decides whether Save inserts, updates or deletes, and hdItemID carries the selected
''' contractor's id, read from grid cell 1. After a successful insert or delete the form is cleared
''' and the first page is reloaded. After an update the current page is reloaded and the same row
''' index is selected again. Page size lives in txtRecordsPerPage and drives both the fetch and the
''' page count.
''' </summary>
Public Class frmContractors
    Inherits CAMSBasePage

#Region "Variables and constants"
    Const FIRST_PAGE As Integer = 1
    ''' <summary>
    ''' Currency prefix for the value-of-work column, read from the "Symbol" app setting on every
    ''' request; Page_Load assigns it before any RefreshResults call so that dgResults_ItemDataBound
    ''' sees it during DataBind.
    ''' </summary>
    Dim strSymbol As String
#End Region

#Region "Web Form Designer Generated Code"

    Protected WithEvents txtCompanyName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtContactName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAddress As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFax As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPostcode As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTelephone As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlPreLocation As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtMobile As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlWarranty As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkVatRegistered As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtVATNumber As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtValueWork As System.Web.UI.WebControls.TextBox
    Protected WithEvents dgResults As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblTotalRecords As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalPages As System.Web.UI.WebControls.Label
    Protected WithEvents txtRecordsPerPage As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgBtnRefresh As System.Web.UI.WebControls.ImageButton
    Protected WithEvents pnlResults As System.Web.UI.WebControls.Panel
    Protected WithEvents lblMsgNoResults As System.Web.UI.WebControls.Label
    Protected WithEvents pnlNoResults As System.Web.UI.WebControls.Panel
    Protected WithEvents PagingBar1 As PACNET.WebControls.PagingBar
    Protected WithEvents hdEvent As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdAction As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdRowId As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdItemID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents colCamsMenu As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents btnAdd As System.Web.UI.WebControls.Button
    Protected WithEvents lblSymbol As System.Web.UI.WebControls.Label
    Protected WithEvents mnuCams As CAMS.Menu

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

#Region "Event Handlers"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The access check runs only on the first request and only when a session user exists;
        ' postbacks are not checked again here.
        If Not IsPostBack Then
            Dim objUser As CAMS_ADMIN.EC_User = GetUserFromSession()
            If (Not (objUser Is Nothing)) Then
                ' Verify if the page can be viewed by user
                If (Not HasAccessTo(GetControlID("frmContractors.aspx"), objUser.AccessGroup)) Then
                    RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "")
                End If
            End If
        End If
        mnuCams.CurrentGroup = Constants.MENU_MAINTENANCE_ID
        mnuCams.CurrentItem = Constants.MENU_MAINTENANCE_CONTRACTOR_ID
        ' Popup mode hides the menu and its table cell and shows grid column 8, whose link
        ' ItemDataBound fills with fnSetContractor; this runs on every request, not only the
        ' first.
        If (Not Request.QueryString("event") Is Nothing) Then
            If (Request.QueryString("event").Equals("popup")) Then
                mnuCams.Visible = False
                dgResults.Columns(8).Visible = True
                colCamsMenu.Visible = False
            End If
        End If

        'set control attributes
        txtRecordsPerPage.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNo')")
        txtValueWork.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decOK')")
        'defines records per page value
        If (txtRecordsPerPage.Text.Trim.Equals(String.Empty) OrElse Not Integer.TryParse(txtRecordsPerPage.Text, Nothing) OrElse Convert.ToInt32(txtRecordsPerPage.Text) < 1) Then
            txtRecordsPerPage.Text = "100"
        End If


        ' Must run before RefreshResults below, because the grid's ItemDataBound handler prefixes
        ' strSymbol to each value-of-work cell.
        strSymbol = ConfigurationSettings.AppSettings("Symbol")

        If Not (IsPostBack) Then
            ' Drop-downs are filled only on the first request; on postbacks their items come back
            ' from view state.
            LoadDropDownLists()
            ' define the default page action
            hdAction.Value = "I"

            ' The first request always shows page 1 with an empty form in insert mode.
            RefreshResults(Me.FIRST_PAGE, CInt(txtRecordsPerPage.Text))
        End If

        ' These branches run during Load, so they happen before the txtRecordsPerPage TextChanged
        ' and PagingBar1 ChangePage handlers, which ASP.NET raises after Page_Load.
        If (IsPostBack) Then
            If (hdEvent.Value = "save") Then
                ' Saves the record in DB
                Save()
            ElseIf (hdEvent.Value = "selrow") Then
                ' hdRowId holds the grid ItemIndex that ItemDataBound wrote into the fnSelRow
                ' link; SelectRow sets update mode and the id, then ShowItem loads that contractor
                ' into the form.
                SelectRow(Convert.ToInt32(hdRowId.Value))
                ShowItem(Convert.ToInt32(hdRowId.Value))
            ElseIf (hdEvent.Value = "cancel") Then
                SetCancel()
            ElseIf (hdEvent.Value = "add") Then
                btnAdd_Click()
            End If
        End If

        ' Written only on the first request; the script sets the path label in the first frame of
        ' the parent window.
        If Not IsPostBack Then
            'sets the current location in the page

            Dim stbFuncion As New StringBuilder
            stbFuncion.Append("<script language='Javascript'>")
            stbFuncion.Append("var pag = window.parent.frames(0);")
            stbFuncion.Append("pag.document.all.lblPath.innerHTML='Maintenance/Contractors'")
            stbFuncion.Append("</script>")
            Response.Write(stbFuncion.ToString)
        End If
        ' Set on every request, so the label follows the current app setting even on postbacks.
        lblSymbol.Text = ConfigurationSettings.AppSettings("Symbol")

    End Sub

#End Region

#Region "Private methods"

    ''' -----------------------------------------------------------
    ''' <summary>
    ''' Loads the data for the Drop Down Lists
    ''' </summary>
    ''' -----------------------------------------------------------
    Private Sub LoadDropDownLists()
        ' Both lists use IDSEQUENCE as value and DESCRIPTION as text, and a blank ListItem is
        ' passed as well; a null dataset is turned into an exception so that it takes the same
        ' path as a failed fetch, where each list is left with a single "Empty" item with an empty
        ' value.
        Dim objContractors As New CAMS_BL.CC_Contractor
        Dim objResults As DataSet
        Try
            objResults = objContractors.GetDataForControls
            If (Not objResults Is Nothing) Then

                'Fill Location Drop Down List
                Util.FillDropDownList(objResults.Tables("LOCATIONS").DefaultView, Me.ddlPreLocation, "IDSEQUENCE", "DESCRIPTION", True, New ListItem("", ""))

                'Fill Warranty Drop Down List
                Util.FillDropDownList(objResults.Tables("WARRANTY").DefaultView, Me.ddlWarranty, "IDSEQUENCE", "DESCRIPTION", True, New ListItem("", ""))
            Else
                Throw New Exception("No data")
            End If
        Catch ex As Exception
            ddlPreLocation.Items.Clear() : ddlWarranty.Items.Clear()
            ddlPreLocation.Items.Add(New ListItem("Empty", "")) : ddlWarranty.Items.Add(New ListItem("Empty", ""))
        End Try
    End Sub

    ''' <summary>
    ''' True shows the no-results panel and hides the grid panel; False does the opposite.
    ''' </summary>
    Private Sub setNoRecordsFounds(ByVal bValue As Boolean)
        pnlNoResults.Visible = bValue
        pnlResults.Visible = Not bValue
    End Sub
    ''' -----------------------------------------------------------
    ''' <summary>
    ''' Populate Results
    ''' </summary>
    ''' -----------------------------------------------------------
    Private Sub RefreshResults(ByVal nPage As Integer, ByVal nRecordsPerPage As Integer)
        Dim objContractors As New CAMS_BL.CC_Contractor
        Dim objResults As DataSet
        Try
            ' The business call returns only the rows of the requested page; the record_count
            ' column of the first row carries the total across all pages.
            objResults = objContractors.GetContractors(nPage, CInt(txtRecordsPerPage.Text))
            If Not objResults Is Nothing Then

                If objResults.Tables(0).Rows.Count = 0 Then
                    setNoRecordsFounds(True)
                Else

                    ' The page count is the ceiling of record_count over page size. For example,
                    ' 250 at 100 per page gives 2.5; Decimal.Round gives 2, 2.5 > 2, so the count
                    ' is 3. For 350 the ratio 3.5 rounds to 4, is not greater than 4, so the count
                    ' stays 4. For exactly 200 the count is 2.
                    If objResults.Tables(0).Rows(0)("record_count") < Convert.ToInt32(txtRecordsPerPage.Text) Then
                        PagingBar1.TotalNPages = 1
                    Else
                        Dim pagesRatio As Object = (objResults.Tables(0).Rows(0)("record_count")) / Convert.ToInt32(txtRecordsPerPage.Text)

                        Dim roundedPages As Object = Decimal.Round(CDec(pagesRatio), 0)

                        Dim nTotalPages As Integer
                        If pagesRatio > roundedPages Then
                            nTotalPages = CInt(roundedPages + 1)
                        Else
                            nTotalPages = CInt(roundedPages)
                        End If
                        PagingBar1.TotalNPages = nTotalPages
                    End If

                End If


                If (objResults.Tables(0).Rows.Count > 0) Then
                    ' The index is reset to 0 because the dataset already holds only the requested
                    ' page, so the grid shows all of its rows.
                    dgResults.CurrentPageIndex = 0
                    dgResults.DataSource = objResults
                    dgResults.DataBind()

                    'set the page controls
                    PagingBar1.PagesDisplayed = Convert.ToInt32(txtRecordsPerPage.Text)
                    ' The paging bar shows nPage as current, while the rows themselves were
                    ' fetched from the page-size text box.
                    PagingBar1.CurrentPage = nPage
                    lblTotalRecords.Text = objResults.Tables(0).Rows(0)("record_count").ToString()
                    lblTotalPages.Text = PagingBar1.TotalNPages

                    setNoRecordsFounds(False)

                Else
                    setNoRecordsFounds(True)
                End If

            Else
                setNoRecordsFounds(True)
            End If

        Catch ex As Exception
            ' The no-results panel is shown and then the original exception is rethrown to the
            ' caller.
            objResults = Nothing
            setNoRecordsFounds(True)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Clears every field and sets hdAction to "I" with an empty hdItemID, so that the next save
    ''' goes through Insert and SetProperties leaves ContractorId unset; errors from selecting the
    ''' blank drop-down value are ignored.
    ''' </summary>
    Private Sub btnAdd_Click()
        hdItemID.Value = String.Empty
        txtCompanyName.Text = String.Empty
        txtContactName.Text = String.Empty
        txtAddress.Text = String.Empty
        txtFax.Text = String.Empty
        txtPostcode.Text = String.Empty
        txtEmail.Text = String.Empty
        txtTelephone.Text = String.Empty
        txtMobile.Text = String.Empty
        txtValueWork.Text = String.Empty
        txtVATNumber.Text = String.Empty
        chkVatRegistered.Checked = False

        Try
            Util.SelectValueFromDropDown(ddlPreLocation, String.Empty)
            Util.SelectValueFromDropDown(ddlWarranty, String.Empty)
        Catch ex As Exception
        End Try
        hdEvent.Value = ""
        hdAction.Value = "I"
        hdRowId.Value = ""
    End Sub

    ''' <summary>
    ''' In popup mode the window closes itself through script; in any other case the user is sent to
    ''' the home page.
    ''' </summary>
    Private Sub SetCancel()
        If (Not Request.QueryString("event") Is Nothing) Then
            If (Request.QueryString("event").Equals("popup")) Then
                Response.Write("<script language=""javascript"">window.close();</script>")
            Else
                RedirectToHome()
            End If
        Else
            RedirectToHome()
        End If
    End Sub

    ''' <summary>
    ''' Any hdAction value other than "I", "U" or "D" does nothing.
    ''' </summary>
    Private Sub Save()
        If (hdAction.Value.Equals("I")) Then
            ' Call the insert function
            Insert()
        ElseIf (hdAction.Value.Equals("U")) Then
            ' Call the update function
            Update()
        ElseIf (hdAction.Value.Equals("D")) Then
            ' Call the delete record function
            Delete()
        End If
    End Sub

    ''' <summary>
    ''' On success the form is cleared and the list goes back to page 1; on failure the user is
    ''' redirected to the ERROR_UNEXPECTED message page, and sErrorID is not read.
    ''' </summary>
    Private Sub Insert()
        Dim objContractor As CAMS_BL.CC_Contractor
        Dim objNewContractor As CAMS_BL.EC_Contractor = SetProperties()
        objContractor = New CAMS_BL.CC_Contractor

        Dim sErrorID As String
        If (Not (objNewContractor Is Nothing)) Then
            If (objContractor.SaveContractor(objNewContractor, sErrorID)) Then
                btnAdd_Click() : RefreshResults(Me.FIRST_PAGE, CType(Me.txtRecordsPerPage.Text, Integer))
            Else
                RedirectToMsgPage("ERROR_UNEXPECTED")
            End If
        End If
    End Sub

    ''' <summary>
    ''' On success the current page is reloaded, then the row at hdRowId is selected and reloaded
    ''' from the database, so the form shows the stored values after the update.
    ''' </summary>
    Private Sub Update()
        Dim objContractor As CAMS_BL.CC_Contractor
        Dim objNewContractor As CAMS_BL.EC_Contractor = SetProperties()
        objContractor = New CAMS_BL.CC_Contractor

        Dim sErrorID As String

        If (Not (objNewContractor Is Nothing)) Then
            If (Not objContractor.UpdateContractor(objNewContractor, sErrorID)) Then
                If sErrorID = "NOEXISTS" Then
                End If
                RedirectToMsgPage("ERROR_UNEXPECTED")
            Else
                hdEvent.Value = ""
                RefreshResults(PagingBar1.CurrentPage, CType(Me.txtRecordsPerPage.Text, Integer))
                If (Not hdRowId.Value.Trim.Equals(String.Empty)) Then
                    SelectRow(CType(hdRowId.Value, Integer))
                    ShowItem(CType(hdRowId.Value, Integer))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the contractor whose id is in hdItemID, building the entity from the whole form; on
    ''' success the form is cleared and the list returns to page 1.
    ''' </summary>
    Private Sub Delete()
        Dim objContractor As CAMS_BL.CC_Contractor
        Dim objNewContractor As CAMS_BL.EC_Contractor = SetProperties()
        objContractor = New CAMS_BL.CC_Contractor

        Dim sErrorID As String
        If (Not (objNewContractor Is Nothing)) Then
            If (objContractor.DeleteContractor(objNewContractor, sErrorID)) Then
                btnAdd_Click() : RefreshResults(Me.FIRST_PAGE, CType(Me.txtRecordsPerPage.Text, Integer))
            Else
                If sErrorID = "NOEXISTS" Then
                End If
                RedirectToMsgPage("ERROR_UNEXPECTED")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the entity from the form. ContractorId is set only when hdItemID is non-empty, and a
    ''' non-numeric value makes CType throw. Text is trimmed, and company name, contact name and
    ''' postcode are upper-cased. The VAT number is kept only when the checkbox is checked;
    ''' otherwise VATReg is "N" and the number is emptied. AddedBy and ChangedBy both get the
    ''' session login and stay unset when no user is in session.
    ''' </summary>
    Private Function SetProperties() As CAMS_BL.EC_Contractor
        Dim objNewContractorProperties As New CAMS_BL.EC_Contractor
        Dim objUser As CAMS_ADMIN.EC_User = GetUserFromSession()

        With objNewContractorProperties
            If Not hdItemID.Value.Equals(String.Empty) Then
                .ContractorId = CType(hdItemID.Value, Integer)
            End If
            .Address = Me.txtAddress.Text.Trim
            .CompanyName = Me.txtCompanyName.Text.Trim.ToUpper
            .ContactName = Me.txtContactName.Text.Trim.ToUpper
            .Email = Me.txtEmail.Text.Trim
            .Fax = Me.txtFax.Text.Trim
            .Location = Me.ddlPreLocation.SelectedValue
            .Mobile = Me.txtMobile.Text.Trim
            .Postcode = Me.txtPostcode.Text.Trim.ToUpper
            .Telephone = Me.txtTelephone.Text.Trim
            .ValueWork = Me.txtValueWork.Text.Trim
            .WarrantyID = Me.ddlWarranty.SelectedValue
            If (chkVatRegistered.Checked) Then
                .VATReg = "Y"
                .VATNumber = Me.txtVATNumber.Text.Trim
            Else
                .VATReg = "N"
                .VATNumber = String.Empty
            End If

            If (objUser IsNot Nothing) Then
                .AddedBy = objUser.Login
                .ChangedBy = objUser.Login
            End If

        End With

        Return objNewContractorProperties

    End Function

    ''' <summary>
    ''' Runs for every item that is not the header. Cell 0 gets the view link that posts back the
    ''' row index, and cell 8 gets the popup pick link built from cell 1, which holds the contractor
    ''' id. Cell 7 is reformatted from VALUEWORK: 1234.5 becomes the symbol followed by "1,234.50".
    ''' Items without a DataRowView, or with a null VALUEWORK, keep their bound text.
    ''' </summary>
    Private Sub dgResults_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgResults.ItemDataBound
        If (e.Item.ItemType <> ListItemType.Header) Then
            e.Item.Cells(0).Text = "<a href=""#"" onclick=""fnSelRow(" + e.Item.ItemIndex.ToString() + ")""><img src=""../images/view.gif"" border=0></a>"
            e.Item.Cells(8).Text = "<a href=""#"" onclick=""fnSetContractor(" + e.Item.Cells(1).Text + ")""><img src=""../images/check.gif"" border=0></a>"
            Dim row As DataRowView = CType(e.Item.DataItem(), DataRowView)
            If (Not row Is Nothing) Then
                If row("VALUEWORK") IsNot DBNull.Value Then
                    e.Item.Cells(7).Text = strSymbol & String.Format("{0:#,###.00}", row("VALUEWORK"))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Switches the page to update mode and copies the contractor id from cell 1 of the chosen row.
    ''' All rows are then restriped by parity, even rows as PAGE_GRID_ITEM and odd rows as
    ''' PAGE_GRID_ALTERNATING, before the chosen row gets the selected style. An out-of-range index
    ''' throws after hdAction is already "U", and that exception is swallowed.
    ''' </summary>
    Private Sub SelectRow(ByVal rowID As Integer)
        Dim i As Integer
        Try
            If (dgResults.Items.Count > 0) Then
                hdAction.Value = "U"
                ' Gets the Item Id. 
                hdItemID.Value = dgResults.Items.Item(rowID).Cells(1).Text
                ' Sets the Item Row style 
                For i = 0 To dgResults.Items.Count - 1
                    If (i Mod 2 = 0) Then
                        dgResults.Items.Item(i).CssClass = "PAGE_GRID_ITEM"
                    Else
                        dgResults.Items.Item(i).CssClass = "PAGE_GRID_ALTERNATING"
                    End If
                Next i
                dgResults.Items.Item(rowID).CssClass = "PAGE_GRID_ITEM_SELECTED"
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads the id from cell 1 of the given row and loads it; an empty id is skipped, and any
    ''' error, including a bad index or a non-numeric id, is swallowed.
    ''' </summary>
    Private Sub ShowItem(ByVal rowID As Integer)
        Try
            If (dgResults.Items.Count > 0) Then
                ' Gets the item's ID
                Dim strItemID As String = dgResults.Items.Item(rowID).Cells(1).Text.Trim()
                If Not strItemID.Equals(String.Empty) Then
                    ' Load the item information 
                    LoadItem(CType(strItemID, Integer))
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Fills the form from the stored contractor and leaves the fields unchanged when none is
    ''' found. Drop-down selection errors are ignored so that the remaining fields still fill. The
    ''' VAT number is shown only when VATReg is "Y".
    ''' </summary>
    Private Sub LoadItem(ByVal prmItemID As Integer)
        Dim objContractors As New CAMS_BL.CC_Contractor
        Dim objContractor As CAMS_BL.EC_Contractor = objContractors.GetContractorByID(prmItemID)
        If Not (objContractor Is Nothing) Then
            With objContractor
                hdItemID.Value = CStr(.ContractorId)
                txtAddress.Text = .Address
                txtCompanyName.Text = .CompanyName
                txtContactName.Text = .ContactName
                txtEmail.Text = .Email
                txtFax.Text = .Fax
                Try
                    Util.SelectValueFromDropDown(ddlPreLocation, .Location)
                    Util.SelectValueFromDropDown(ddlWarranty, .WarrantyID)
                Catch ex As Exception
                End Try

                txtMobile.Text = .Mobile
                txtPostcode.Text = .Postcode.Trim
                txtTelephone.Text = .Telephone
                txtValueWork.Text = .ValueWork
                If (.VATReg = "Y") Then
                    chkVatRegistered.Checked = True
                    txtVATNumber.Text = .VATNumber.Trim
                Else
                    chkVatRegistered.Checked = False
                    txtVATNumber.Text = String.Empty
                End If
            End With

        End If

    End Sub

    ''' <summary>
    ''' Raised after Page_Load, which may already have replaced invalid text with "100". The handler
    ''' resets the bar to one page at page 1 and reloads the first page with the new size.
    ''' </summary>
    Private Sub txtRecordsPerPage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRecordsPerPage.TextChanged
        PagingBar1.CurrentPage = FIRST_PAGE
        PagingBar1.TotalNPages = 1
        PagingBar1.PagesDisplayed = CType(txtRecordsPerPage.Text, Integer)
        Me.RefreshResults(Me.FIRST_PAGE, CType(Me.txtRecordsPerPage.Text, Integer))
    End Sub

    ''' <summary>
    ''' Reloads the page chosen in the paging bar, using the page size currently in the text box.
    ''' </summary>
    Private Sub PagingBar1_ChangePage(ByVal sender As Object, ByVal e As PACNET.WebControls.ChangePageEventArgs) Handles PagingBar1.ChangePage
        ' Refresh the data grid with the new page
        Me.RefreshResults(e.SelectedPage, CType(Me.txtRecordsPerPage.Text, Integer))
    End Sub

#End Region

End Class
