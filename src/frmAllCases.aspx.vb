' Searches cases by the criteria in the form's text boxes, drop-downs and check boxes, and shows
' one page of matches at a time in a grid. On the first request Page_Load checks access, fills the
' drop-downs and loads page one. Later postbacks come from client script through hdEvent, or from
' the search button, the page-size box and the paging bar, and each one runs RefreshResults again.
' The hidden fields carry the chosen row between requests: SelectRow writes hdItemID and OpenCase
' reads it. Option Strict Off allows the late-bound arithmetic on the record_count column.
Option Strict Off
Imports System.Text
Imports System.Web.UI.WebControls
Imports PACNET.WebControls

Public Class frmAllCases
    Inherits CAMSBasePage

    ''' <summary>
    ''' Page number that RefreshResults is given whenever the criteria or the page size change, so
    ''' paging counts from 1.
    ''' </summary>
    Private Const FIRST_PAGE As Integer = 1
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents txtRefNum As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkSimRefNum As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ddlGrantType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkSimGrantType As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtAddress As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSurname As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPostcode As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlStatus As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlStage As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlContractor As System.Web.UI.WebControls.DropDownList

    'The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents btnSearch As System.Web.UI.WebControls.Button
    Protected WithEvents btnPrint As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnOpen As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents txtCaseID As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlHA As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlTA As System.Web.UI.WebControls.DropDownList
    Protected WithEvents dgResults As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblTotalRecords As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalPages As System.Web.UI.WebControls.Label
    Protected WithEvents txtRecordsPerPage As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgBtnRefresh As System.Web.UI.WebControls.ImageButton
    Protected WithEvents pnlResults As System.Web.UI.WebControls.Panel
    Protected WithEvents lblMsgNoResults As System.Web.UI.WebControls.Label
    Protected WithEvents pnlNoResults As System.Web.UI.WebControls.Panel
    Protected WithEvents PagingBar1 As PACNET.WebControls.PagingBar
    Protected WithEvents ddlGO As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Page_Load acts only on the values "selrow" and "openclient". Any other value leaves the work
    ''' to the control event handlers.
    ''' </summary>
    Protected WithEvents hdEvent As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' SelectRow reads this as a grid item index. It is the same index that dgResults_ItemDataBound
    ''' writes into each row's fnSelRow call.
    ''' </summary>
    Protected WithEvents hdRowId As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Holds the second-cell text of the chosen row, which OpenCase sends as caseid. The search
    ''' button and the paging bar clear it so that a row from an earlier result cannot be opened.
    ''' </summary>
    Protected WithEvents hdItemID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents mnuCams As Menu

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Not Page.IsPostBack Then
            Dim user As CAMS_ADMIN.EC_User = GetUserFromSession()

            If Not user Is Nothing Then
                ' The access check runs only on the first request. A user without access is sent
                ' to the access-denied message.
                If Not Me.HasAccessTo(Me.GetControlID("frmAllCases.aspx"), user.AccessGroup) Then Me.RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "") 'Invalid Authority Level
            End If
        End If

        'check group #
        mnuCams.CurrentGroup = Constants.MENU_SEARCH_ID
        mnuCams.CurrentItem = Constants.MENU_SEARCH_ALLCASES_ID

        'establecer los atributos para las cajas de texto
        txtRecordsPerPage.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNo')")
        ' Runs on every request, before the control event handlers, so their CType conversions
        ' always get a positive integer. For example, "", "abc" or "0" each become "100".
        If txtRecordsPerPage.Text.Trim.Equals(String.Empty) OrElse Not Integer.TryParse(txtRecordsPerPage.Text, Nothing) OrElse Convert.ToInt32(txtRecordsPerPage.Text) < 1 Then
            'Inicializar el número por página
            txtRecordsPerPage.Text = "100"
        End If

        ' LoadControls must run before RefreshResults, because RefreshResults reads
        ' SelectedItem.Text from every drop-down.
        If Not IsPostBack Then
            'Inicializar los combos
            LoadControls()
            'Inicializar la lista de resultados
            RefreshResults(FIRST_PAGE, CType(txtRecordsPerPage.Text, Integer))
        Else
            ' Client script posts back with hdEvent set to "selrow" to highlight a row, or to
            ' "openclient" to redirect to the chosen case.
            Select Case hdEvent.Value
                Case "selrow"
                    SelectRow(Convert.ToInt32(hdRowId.Value))

                Case "openclient"
                    OpenCase()
            End Select
        End If

        ' Writes a script on the first request only, which sets the path label in the parent
        ' window's first frame.
        If Not IsPostBack Then
            'Para cambiar la barra de navegación
            Dim buff As New StringBuilder
            buff.Append("<script language='Javascript'>")
            buff.Append("var pag = window.parent.frames(0);")
            buff.Append("pag.document.all.lblPath.innerHTML='Search/All Cases'")
            buff.Append("</script>")
            Response.Write(buff.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Gets one dataset with named tables and fills each drop-down from its table. If the dataset
    ''' is Nothing the lists stay empty, and any exception passes up unchanged.
    ''' </summary>
    Private Sub LoadControls()
        Dim ds As Data.DataSet
        Dim objCase As New CAMS_BL.CC_Case

        Try
            ds = objCase.GetDataForControls()
            If Not ds Is Nothing Then

                'Fill the Status Combo 
                Util.FillDropDownList(ds.Tables("STATUS").DefaultView, ddlStatus, "IDSEQUENCE", "STATUS", True, New ListItem("", ""))

                'Fill Home Advisers
                Util.FillDropDownList(ds.Tables("HA").DefaultView, ddlHA, "USERID", "FULLNAME", True, New ListItem("", ""))

                'Fill Grant Types
                Util.FillDropDownList(ds.Tables("GRANTTYPES").DefaultView, ddlGrantType, "GRANTTYPEID", "GRANTTYPEID", True, New ListItem("", ""))

                'Fill Contractors
                Util.FillDropDownList(ds.Tables("CONTRACTORS").DefaultView, ddlContractor, "CONTRACTORID", "COMPANYNAME", True, New ListItem("", ""))

                'Fill Technical Advisers
                Util.FillDropDownList(ds.Tables("TA").DefaultView, ddlTA, "USERID", "FULLNAME", True, New ListItem("", ""))

                'Fill Grant Officers
                Util.FillDropDownList(ds.Tables("GO").DefaultView, ddlGO, "GRANTOFFICEID", "NAME", True, New ListItem("", ""))

                'Fill Stages
                Util.FillDropDownList(ds.Tables("STAGES").DefaultView, ddlStage, "IDSEQUENCE", "IDSEQUENCE", True, New ListItem("", ""))

            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    'procedimiento para poner visibles o no los objetos
    Private Sub setNoRecordsFounds(ByVal bValue As Boolean)
        pnlNoResults.Visible = bValue
        pnlResults.Visible = (Not bValue)
        btnPrint.Visible = (Not bValue)
        btnOpen.Visible = (Not bValue)
    End Sub

    'Return the number of rows indicated in nRecordsPerPage, starting at nPage
    Private Sub RefreshResults(ByVal nPage As Integer, ByVal nRecordsPerPage As Integer)
        Dim ds As Data.DataSet
        Dim objCase As New CAMS_BL.CC_Case
        Dim parameters As New AllCasesParameters
        With parameters
            .CaseId = txtCaseID.Text.Trim()
            .RefNum = txtRefNum.Text.Trim()
            If chkSimRefNum.Checked Then
                .SimRefNum = "Y"
            Else
                .SimRefNum = "N"
            End If
            .GT = ddlGrantType.SelectedValue.Trim()
            .GTLabel = ddlGrantType.SelectedItem.Text
            If chkSimGrantType.Checked Then
                .SimGT = "Y"
            Else
                .SimGT = "N"
            End If
            .Surname = txtSurname.Text.Trim()
            .Address = txtAddress.Text.Trim()
            .Postcode = txtPostcode.Text.Trim()
            .Status = ddlStatus.SelectedValue.Trim()
            .StatusLabel = ddlStatus.SelectedItem.Text
            .Stage = ddlStage.SelectedValue.Trim()
            .StageLabel = ddlStage.SelectedItem.Text
            .GO = ddlGO.SelectedValue.Trim()
            .GOLabel = ddlGO.SelectedItem.Text
            .HA = ddlHA.SelectedValue.Trim()
            .HALabel = ddlHA.SelectedItem.Text
            .TA = ddlTA.SelectedValue.Trim
            .TALabel = ddlTA.SelectedItem.Text
            .Contractor = ddlContractor.SelectedValue.Trim()
            .ContractorLabel = ddlContractor.SelectedItem.Text
            .IsFromMyCases = "N"
        End With
        ' Session.Add replaces any earlier entry under this key. The criteria and their display
        ' labels are stored before the query runs, so they are kept even if the query fails.
        Session.Add("AllCasesParams", parameters)
        Try
            With parameters
                ' The page size is passed as the text box value. The first row's record_count
                ' column is used below as the total across all pages.
                ds = objCase.GetCases(nPage, txtRecordsPerPage.Text, .IsFromMyCases, .CaseId, .RefNum, .SimRefNum, .GT, .SimGT, .Surname, .Address, .Postcode, .Status, .GO, .Stage, .HA, .TA, .Contractor)
            End With
            If Not ds Is Nothing Then
                If ds.Tables(0).Rows.Count = 0 Then
                    setNoRecordsFounds(True)
                ElseIf ds.Tables(0).Rows(0).Item("record_count") < System.Convert.ToInt32(txtRecordsPerPage.Text) Then
                    PagingBar1.TotalNPages = 1
                Else
                    Dim pagesRatio, roundedPages As Object
                    Dim totalPages As Integer
                    ' Rounds the ratio up to a whole page count. 250/100 = 2.5, Decimal.Round
                    ' rounds half to even and gives 2, and 2.5 > 2, so the count is 3. A total of
                    ' exactly 200 gives 2.
                    pagesRatio = ds.Tables(0).Rows(0).Item("record_count") / Convert.ToInt32(txtRecordsPerPage.Text)
                    roundedPages = System.Decimal.Round(pagesRatio, 0)
                    If pagesRatio > roundedPages Then
                        totalPages = roundedPages + 1
                    Else
                        totalPages = roundedPages
                    End If
                    PagingBar1.TotalNPages = totalPages
                End If
                If ds.Tables(0).Rows.Count > 0 Then
                    ' The dataset holds only the requested page, so the grid always shows its own
                    ' first page. The paging bar keeps track of the real page.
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
            ' Switches to the no-results view before rethrowing. The Finally block disposes any
            ' dataset that is still held.
            ds = Nothing
            setNoRecordsFounds(True)
            Throw
        Finally
            If Not ds Is Nothing Then ds.Dispose()
            ds = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the first cell of every item other than the header with a view link. The link
    ''' passes the item's index, which SelectRow later uses to find the row.
    ''' </summary>
    Private Sub dgResults_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgResults.ItemDataBound
        If e.Item.ItemType <> ListItemType.Header Then
            e.Item.Cells(0).Text = "<a href=""#"" onclick=""fnSelRow(" & e.Item.ItemIndex.ToString & ")""><img src=""../images/view.gif"" border=0></a>"
        End If
    End Sub

    ''' <summary>
    ''' Stores the chosen row's second cell in hdItemID, then restyles every row and highlights the
    ''' chosen one. If rowID is out of range, the exception is swallowed and hdItemID keeps its old
    ''' value.
    ''' </summary>
    Private Sub SelectRow(ByVal rowID As Integer)
        Dim i As Integer
        Try
            If dgResults.Items.Count > 0 Then
                hdItemID.Value = dgResults.Items(rowID).Cells(1).Text
                For i = 0 To dgResults.Items.Count - 1
                    ' Resets every row to its alternating style first, so that an earlier
                    ' highlight is removed.
                    If ((i Mod 2) = 0) Then
                        dgResults.Items(i).CssClass = "PAGE_GRID_ITEM"
                    Else
                        dgResults.Items(i).CssClass = "PAGE_GRID_ALTERNATING"
                    End If
                Next i
                dgResults.Items(rowID).CssClass = "PAGE_GRID_ITEM_SELECTED"

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Page_Load has already replaced a bad value with 100 before this runs. A new page size
    ''' returns to page one with the paging bar reset.
    ''' </summary>
    Private Sub txtRecordsPerPage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRecordsPerPage.TextChanged
        PagingBar1.CurrentPage = FIRST_PAGE
        PagingBar1.TotalNPages = 1
        PagingBar1.PagesDisplayed = CType(txtRecordsPerPage.Text, Integer)
        RefreshResults(FIRST_PAGE, CType(txtRecordsPerPage.Text, Integer))
    End Sub

    ''' <summary>
    ''' Loads the chosen page with the current criteria. The selection is cleared because the rows
    ''' on the new page are different.
    ''' </summary>
    Private Sub PagingBar1_ChangePage(ByVal sender As Object, ByVal e As PACNET.WebControls.ChangePageEventArgs) Handles PagingBar1.ChangePage
        ' view is not loaded
        RefreshResults(e.SelectedPage, CType(txtRecordsPerPage.Text, Integer))
        ' the row selected are deselected
        hdItemID.Value = String.Empty
    End Sub

    ''' <summary>
    ''' New criteria always start again from page one and drop any selected row.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        RefreshResults(FIRST_PAGE, CType(txtRecordsPerPage.Text, Integer))
        hdItemID.Value = String.Empty
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        RedirectToHome()
    End Sub

    ''' <summary>
    ''' Builds the case form URL in update mode and checks for a trailing slash so none is doubled.
    ''' For example, "/app" gives "/app/New/frmCase.aspx?action=u&amp;caseid=" followed by hdItemID.
    ''' Redirect with True ends the response.
    ''' </summary>
    Private Sub OpenCase()
        Dim apppath As String = Me.ApplicationPath
        Dim url As String = ""
        If (apppath.EndsWith("/")) Then
            url = apppath & "New/frmCase.aspx?action=u&caseid=" & hdItemID.Value
        Else
            url = apppath & "/New/frmCase.aspx?action=u&caseid=" & hdItemID.Value
        End If
        Response.Redirect(url, True)
    End Sub

End Class
