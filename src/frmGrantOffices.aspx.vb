Imports System.Text
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class frmGrantOffices
    Inherits CAMSBasePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents txtGrantOffice As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAbbrev As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAddress As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPostcode As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnDelete As System.Web.UI.WebControls.Button
    Protected WithEvents hdAction As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents pnlTA As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlHA As System.Web.UI.WebControls.Panel
    Protected WithEvents dlTA As System.Web.UI.WebControls.DataList
    Protected WithEvents dlHA As System.Web.UI.WebControls.DataList
    Protected WithEvents lblMsgTA As System.Web.UI.WebControls.Label
    Protected WithEvents lblMsgHA As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalRecords As System.Web.UI.WebControls.Label
    Protected WithEvents dgResults As System.Web.UI.WebControls.DataGrid
    Protected WithEvents PagingBar1 As PACNET.WebControls.PagingBar
    Protected WithEvents pnlResults As System.Web.UI.WebControls.Panel
    Protected WithEvents lblMsgNoResults As System.Web.UI.WebControls.Label
    Protected WithEvents pnlNoResults As System.Web.UI.WebControls.Panel
    Protected WithEvents lblValAbbrev As System.Web.UI.WebControls.Label
    Protected WithEvents hdRowId As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdEvent As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblTotalPages As System.Web.UI.WebControls.Label
    Protected WithEvents txtRecordsPerPage As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgBtnRefresh As System.Web.UI.WebControls.ImageButton
    Protected WithEvents mnuCams As Menu

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    'Variables
    Private Const FIRST_PAGE As Integer = 1

#Region "Events"
    '*******************************************************************************
    'PAGE:  frmGrantOffices:Page_Init                                               
    '
    'DESCRIPTION:   The Init stage is where control buildup (from the .aspx file) 
    '               occurs
    '
    'PARAMETERS:
    'sender
    'e
    'RETURNS:       N/A
    '*******************************************************************************
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This call is required by the ASP.NET Web Form Designer.
        InitializeComponent()
    End Sub

    '*******************************************************************************
    'PAGE:  frmGrantOffices:Page_Load                                               
    '
    'DESCRIPTION:   The Load event, is executed each time the page is visited or 
    '               posted-back to.

    '
    'PARAMETERS:
    '                sender,e
    'RETURNS:       N/A
    '*******************************************************************************
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'On every request, including post-backs
        'Get User Info from Session
        Dim ocEC_User As CAMS_ADMIN.EC_User = GetUserFromSession()
        'No info about the user is found then allow access
        If Not ocEC_User Is Nothing Then
            'Verify if the user has permission to view this form
            If (Not HasAccessTo(GetControlID("frmGrantOffices.aspx"), ocEC_User.AccessGroup)) Then
                RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "") 'No permission
                Return
            End If
        End If
        mnuCams.CurrentGroup = Constants.MENU_MAINTENANCE_ID
        mnuCams.CurrentItem = Constants.MENU_MAINTENANCE_GRANTOFFICE_ID

        txtRecordsPerPage.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNo')")

        lblValAbbrev.Visible = False

        ' Assign the number of recors per page 
        If txtRecordsPerPage.Text.Trim.Equals(String.Empty) OrElse Not Integer.TryParse(txtRecordsPerPage.Text, Nothing) OrElse Convert.ToInt32(txtRecordsPerPage.Text) < 1 Then
            txtRecordsPerPage.Text = "100"
        End If

        'For the first time the page loads
        If Not IsPostBack Then
            LoadHA()
            LoadTA()
            hdAction.Value = "I"   'Insert Mode
            RefreshResults(FIRST_PAGE, CInt(txtRecordsPerPage.Text))
        End If

        If Me.IsPostBack Then
            'The JavaScript event is 'save'
            If Me.hdEvent.Value = "save" Then
                Save()
                'The JavaScript event is row selection
            ElseIf Me.hdEvent.Value = "selrow" Then
                SelectRow(Convert.ToInt32(Me.hdRowId.Value))
                ShowItem(Convert.ToInt32(Me.hdRowId.Value))
                'The JavaScript event is 'Cancel'
            ElseIf Me.hdEvent.Value = "cancel" Then
                SetCancel()
                'The JavaScript event is 'Add'
            ElseIf hdEvent.Value = "add" Then
                btnAdd_Click()
            End If
        End If 'If Me.IsPostBack =..

        If Not IsPostBack Then
            'Place the path to the page on the main page.
            Dim sb As New StringBuilder
            sb.Append("<script language='Javascript'>")
            sb.Append("var pag = window.parent.frames(0);")
            sb.Append("pag.document.all.lblPath.innerHTML='Maintenance/Grant Offices'")
            sb.Append("</script>")
            Response.Write(sb.ToString)
        End If
    End Sub
    '*******************************************************************************
    'END EVENT:  Page_Load                                                     
    '*******************************************************************************
#End Region

#Region "Methods"
    ' Set "No records founds"
    Private Sub setNoRecordsFounds(ByVal bValue As Boolean)

        pnlNoResults.Visible = bValue
        pnlResults.Visible = Not bValue

    End Sub

    '*******************************************************************************
    'METHOD:  RefreshResults                                                        
    '
    'DESCRIPTION:   Load the Main Grid with the information of the grant offices.
    '

    'PARAMETERS:
    '       nPage   The desired page to show.

    'RETURNS:       N/A
    '*******************************************************************************
    Private Sub RefreshResults(ByVal nPage As Integer, ByVal nRecordsPerPage As Integer)
        Dim oDSResults As DataSet
        Dim ocCC_GrantOffice As New CAMS_BL.CC_GrantOffice
        Dim nTotalPages As Integer

        Try
            oDSResults = ocCC_GrantOffice.GetGrantOffices(nPage, CInt(txtRecordsPerPage.Text))

            If Not oDSResults Is Nothing Then
                If oDSResults.Tables(0).Rows.Count = 0 Then
                    setNoRecordsFounds(True)
                ElseIf oDSResults.Tables(0).Rows(0)("record_count") < Convert.ToInt32(txtRecordsPerPage.Text) Then 'If the number of rows is less than the number of rows per page
                    PagingBar1.TotalNPages = 1
                Else
                    Dim nResult As Object = oDSResults.Tables(0).Rows(0)("record_count") / Convert.ToInt32(txtRecordsPerPage.Text)
                    Dim nRounded As Object = Decimal.Round(CDec(nResult), 0)

                    'If there is a decimal part then the number of total pages is increased in one unit
                    If nResult > nRounded Then
                        nTotalPages = CInt(nRounded + 1)
                    Else
                        nTotalPages = CInt(nRounded)
                    End If
                    'Assign the number of total pages of the recordset
                    PagingBar1.TotalNPages = nTotalPages
                End If 'If oDSResults.Tables(0)...

                If oDSResults.Tables(0).Rows.Count > 0 Then
                    dgResults.CurrentPageIndex = 0
                    dgResults.DataSource = oDSResults
                    dgResults.DataBind()
                    PagingBar1.PagesDisplayed = Convert.ToInt32(txtRecordsPerPage.Text)
                    PagingBar1.CurrentPage = nPage

                    lblTotalRecords.Text = oDSResults.Tables(0).Rows(0)("record_count").ToString()
                    lblTotalPages.Text = PagingBar1.TotalNPages

                    setNoRecordsFounds(False)
                Else
                    setNoRecordsFounds(True)
                End If
            Else
                setNoRecordsFounds(True)
            End If
        Catch ex As Exception
            oDSResults = Nothing
            setNoRecordsFounds(True)
            Throw
        End Try

    End Sub
    '*******************************************************************************
    'END METHOD: RefreshResults                                                         
    '*******************************************************************************

    '*******************************************************************************
    'METHOD:  LoadTA                                                      
    '
    'DESCRIPTION:   Load the Technical Advisors users
    '
    'PARAMETERS:
    '                
    '               
    'RETURNS:       N/A
    '*******************************************************************************
    Private Sub LoadTA()
        Dim oDS As DataSet
        Dim ocCC_User As New CAMS_ADMIN.CC_User
        Try
            oDS = ocCC_User.GetUsersByAccessGroup("TA")
            If Not oDS Is Nothing Then
                If oDS.Tables(0).Rows.Count > 0 Then
                    Me.dlTA.DataSource = oDS
                    Me.dlTA.DataBind()
                Else
                    Me.dlTA.Visible = False
                    Me.lblMsgTA.Visible = True
                    Me.lblMsgTA.Text = "No Technical Advisors available"
                End If
            End If
        Catch ex As Exception
            Me.dlTA.Visible = False
            Me.lblMsgTA.Visible = True
            Me.lblMsgTA.Text = "It could not load list of technical advisors."
        End Try

    End Sub
    '*******************************************************************************
    'END METHOD: LoadTA                                                              
    '*******************************************************************************

    '*******************************************************************************
    'METHOD:  LoadHA                                                      
    '
    'DESCRIPTION:   Load the Housing Advisors users
    '
    'PARAMETERS:
    '                
    '               
    'RETURNS:       N/A
    '*******************************************************************************
    Private Sub LoadHA()
        Dim oDS As DataSet
        Dim ocCC_User As New CAMS_ADMIN.CC_User
        Try
            oDS = ocCC_User.GetUsersByAccessGroup("HA")
            If Not oDS Is Nothing Then
                If oDS.Tables(0).Rows.Count > 0 Then
                    Me.dlHA.DataSource = oDS
                    Me.dlHA.DataBind()
                Else
                    Me.dlHA.Visible = False
                    Me.lblMsgHA.Visible = True
                    Me.lblMsgHA.Text = "No Housing Advisors available"
                End If
            End If
        Catch ex As Exception
            Me.dlHA.Visible = False
            Me.lblMsgHA.Visible = True
            Me.lblMsgHA.Text = "It could not load list of housing advisors."
        End Try

    End Sub
    '*******************************************************************************
    'END METHOD: LoadHA                                                              
    '*******************************************************************************

    '*******************************************************************************
    'PAGE:  dlTA_ItemDataBound                                                               
    '
    'DESCRIPTION:   This subroutine is executed when TA users are being bound to the
    '               datalist.
    '
    'PARAMETERS:
    '       sender  The Datalist control.
    '       e       Included arguments.
    'RETURNS:       N/A
    '*******************************************************************************
    Private Sub dlTA_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles dlTA.ItemDataBound
        Dim chkTA As CheckBox = CType(e.Item.FindControl("chkTA"), CheckBox)
        Dim hdTAID As HtmlInputHidden = CType(e.Item.FindControl("hdTAID"), HtmlInputHidden)

        Dim ocDRV As DataRowView = CType(e.Item.DataItem, DataRowView)
        If Not chkTA Is Nothing And Not hdTAID Is Nothing Then
            If Not ocDRV Is Nothing Then
                hdTAID.Value = ocDRV.Item("USERID")
                chkTA.Text = ocDRV.Item("FULLNAME")
            End If
        End If
    End Sub
    '*******************************************************************************
    'END PAGE:      dlTA_ItemDataBound                                                  
    '*******************************************************************************

    '*******************************************************************************
    'PAGE:  dlHA_ItemDataBound                                                               
    '
    'DESCRIPTION:   This subroutine is executed when HA users are being bound to the
    '               datalist.
    '
    'PARAMETERS:
    '       sender  The Datalist control.
    '       e       Included arguments.
    'RETURNS:       N/A
    '*******************************************************************************
    Private Sub dlHA_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles dlHA.ItemDataBound
        Dim chkHA As CheckBox = CType(e.Item.FindControl("chkHA"), CheckBox)
        Dim hdHAID As HtmlInputHidden = CType(e.Item.FindControl("hdHAID"), HtmlInputHidden)

        Dim ocDRV As DataRowView = CType(e.Item.DataItem, DataRowView)
        If Not chkHA Is Nothing Then
            If Not ocDRV Is Nothing Then
                hdHAID.Value = ocDRV.Item("USERID")
                chkHA.Text = ocDRV.Item("FULLNAME")
            End If
        End If
    End Sub
    '*******************************************************************************
    'END PAGE:      dlHA_ItemDataBound                                                  
    '*******************************************************************************

    '*******************************************************************************
    'METHOD:  btnAdd_Click                                                       
    '
    'DESCRIPTION:   Action performed when a user selects a record to add. It clears
    '               the components to accept a new record
    '
    'RETURNS:       N/A
    '*******************************************************************************
    Private Sub btnAdd_Click()
        txtGrantOffice.Text = String.Empty
        txtAbbrev.Text = String.Empty
        txtPostcode.Text = String.Empty
        txtAddress.Text = String.Empty
        lblValAbbrev.Visible = False
        hdEvent.Value = ""
        hdAction.Value = "I"
        hdRowId.Value = ""
        LoadHA()
        LoadTA()
    End Sub
    '*******************************************************************************
    'END METHOD: btnAdd_Click                                                              
    '*******************************************************************************

    '*******************************************************************************
    'METHOD:  SetCancel                                                  
    '
    'DESCRIPTION:   Restore to the initial state the objects in the page
    '
    'PARAMETERS:    N/A
    '               
    '
    'RETURNS:       N/A
    '*******************************************************************************
    Private Sub SetCancel()
        RedirectToHome()
    End Sub
    '*******************************************************************************
    'END METHOD: SetCancel                                                             
    '*******************************************************************************

    '*******************************************************************************
    '
    'METHOD:        Save
    '
    'DESCRIPTION:   This method saves changes to a record (insert,update,delete)
    '
    'PARAMETERS:    N/A.
    '
    'RETURNS:       N/A
    '*******************************************************************************
    Private Sub Save()

        If hdAction.Value.Equals("I") Then 'Insert mode
            Insert()
        ElseIf hdAction.Value.Equals("U") Then   'Update mode
            Update()
        ElseIf hdAction.Value.Equals("D") Then   'Delete mode
            Delete()
        End If

    End Sub
    '*******************************************************************************
    'END METHOD: Save                                                              
    '*******************************************************************************

    '*******************************************************************************
    'METHOD:  Insert                                                          
    '
    'DESCRIPTION:   Insert new office
    '
    'RETURNS:      N/A
    '*******************************************************************************
    Private Sub Insert()
        Dim ocEC_GrantOffice As CAMS_BL.EC_GrantOffice = SetProperties()
        Dim ocCC_GrantOffice As New CAMS_BL.CC_GrantOffice
        Dim sError As String

        If Not ocEC_GrantOffice Is Nothing Then
            If ocCC_GrantOffice.SaveGrantOffice(ocEC_GrantOffice, sError) Then
                btnAdd_Click()
                RefreshResults(FIRST_PAGE, CInt(txtRecordsPerPage.Text))
            Else
                If sError = "EXISTS" Then
                    Me.lblValAbbrev.Text = "Already exists in database"
                    Me.lblValAbbrev.Visible = True
                End If
            End If
        End If
    End Sub
    '*******************************************************************************
    'END METHOD: Insert                                                              
    '*******************************************************************************

    '*******************************************************************************
    'METHOD:  Update                                                          
    '
    'DESCRIPTION:   Update an existing office
    '
    'RETURNS:       N/A
    '*******************************************************************************
    Private Sub Update()
        Dim ocEC_GrantOffice As CAMS_BL.EC_GrantOffice = SetProperties()
        Dim ocCC_GrantOffice As New CAMS_BL.CC_GrantOffice
        Dim sError As String

        If Not ocEC_GrantOffice Is Nothing Then
            If ocCC_GrantOffice.UpdateGrantOffice(ocEC_GrantOffice, sError) Then
                hdEvent.Value = ""
                RefreshResults(PagingBar1.CurrentPage, CInt(txtRecordsPerPage.Text))
                If Not hdRowId.Value.Trim.Equals(String.Empty) Then
                    SelectRow(Convert.ToInt32(Me.hdRowId.Value))
                    ShowItem(Convert.ToInt32(Me.hdRowId.Value))
                End If

            Else
                If sError = "NOEXISTS" Then
                    Me.lblValAbbrev.Text = "Doesn't exist in database"
                    Me.lblValAbbrev.Visible = True
                End If
            End If
        End If
    End Sub
    '*******************************************************************************
    'END METHOD: Update                                                              
    '*******************************************************************************

    '*******************************************************************************
    'METHOD:  Delete                                                          
    '
    'DESCRIPTION:   Delete an existing office
    '
    'RETURNS:       N/A
    '*******************************************************************************
    Private Sub Delete()
        Dim ocEC_GrantOffice As CAMS_BL.EC_GrantOffice = SetProperties()
        Dim ocCC_GrantOffice As New CAMS_BL.CC_GrantOffice
        Dim sError As String

        If Not ocEC_GrantOffice Is Nothing Then
            If ocCC_GrantOffice.DeleteGrantOffice(ocEC_GrantOffice, sError) Then
                btnAdd_Click()
                RefreshResults(FIRST_PAGE, CInt(txtRecordsPerPage.Text))
            Else
                If sError = "NOEXISTS" Then
                    Me.lblValAbbrev.Text = "Doesn't exist in database"
                    Me.lblValAbbrev.Visible = True
                End If
            End If
        End If
    End Sub
    '*******************************************************************************
    'END METHOD: Delete                                                              
    '*******************************************************************************

    '*******************************************************************************
    'METHOD:  SetProperties                                           
    '
    'DESCRIPTION:   Set the values taken from the main form into the Entity 
    '               Component object.
    '
    '
    'RETURNS:       Entity Component object.
    '*******************************************************************************
    Private Function SetProperties() As CAMS_BL.EC_GrantOffice
        Dim ocEC_GrantOffice As New CAMS_BL.EC_GrantOffice

        Dim oEC_GrantOffice_Advisor() As CAMS_BL.EC_GrantOffice_Advisor

        oEC_GrantOffice_Advisor = SetPropertiesAdvisors()

        Dim ocEC_User As CAMS_ADMIN.EC_User = GetUserFromSession()

        With ocEC_GrantOffice
            .GrantOfficeID = txtAbbrev.Text.Trim.ToUpper
            .Name = txtGrantOffice.Text.Trim.ToUpper
            .Address = txtAddress.Text.Trim
            .Postcode = txtPostcode.Text.Trim.ToUpper

            .Advisors = oEC_GrantOffice_Advisor

            If Not ocEC_User Is Nothing Then
                .AddedBy = ocEC_User.Login
                .ChangedBy = ocEC_User.Login
            End If
        End With

        'Return the object
        SetProperties = ocEC_GrantOffice
    End Function
    '*******************************************************************************
    'END METHOD: SetProperties                                                             
    '*******************************************************************************

    '*******************************************************************************
    'METHOD:  SetPropertiesAdvisors                                         
    '
    'DESCRIPTION:   Get the values taken from the datalist Advisor and set into array 
    '               of EC_GrantOffice_Advisor object.
    '
    '
    'RETURNS:       Array of Entity Component object.
    '*******************************************************************************
    Private Function SetPropertiesAdvisors() As CAMS_BL.EC_GrantOffice_Advisor()
        Dim chk As CheckBox
        Dim hdID As HtmlInputHidden

        Dim oEC_GrantOffice_Advisor() As CAMS_BL.EC_GrantOffice_Advisor

        Dim i As Integer
        Dim j As Integer

        'Verify HA users
        For i = 0 To dlHA.Items.Count - 1
            'Set the pointer to the current html checkbox control
            chk = CType(dlHA.Items(i).FindControl("chkHA"), CheckBox)
            hdID = CType(dlHA.Items(i).FindControl("hdHAID"), HtmlInputHidden)

            If Not chk Is Nothing Then
                If chk.Checked Then
                    'Increase the array of advisors
                    If oEC_GrantOffice_Advisor Is Nothing Then
                        ReDim Preserve oEC_GrantOffice_Advisor(0)
                        oEC_GrantOffice_Advisor(0) = New CAMS_BL.EC_GrantOffice_Advisor
                    Else
                        ReDim Preserve oEC_GrantOffice_Advisor(oEC_GrantOffice_Advisor.Length)
                        oEC_GrantOffice_Advisor(oEC_GrantOffice_Advisor.Length - 1) = New CAMS_BL.EC_GrantOffice_Advisor
                    End If

                    If Not oEC_GrantOffice_Advisor Is Nothing Then
                        If oEC_GrantOffice_Advisor.Length <> 0 Then
                            'Assign values to the structure     
                            oEC_GrantOffice_Advisor(oEC_GrantOffice_Advisor.GetUpperBound(0)).UserID = hdID.Value.Trim
                            oEC_GrantOffice_Advisor(oEC_GrantOffice_Advisor.GetUpperBound(0)).AccessGroup = "HA"
                        End If
                    End If
                End If
            End If
        Next

        'Verify TA users
        For j = 0 To Me.dlTA.Items.Count - 1
            'Set the pointer to the current html checkbox control
            chk = CType(dlTA.Items(j).FindControl("chkTA"), CheckBox)
            hdID = CType(dlTA.Items(j).FindControl("hdTAID"), HtmlInputHidden)

            If Not chk Is Nothing Then
                If chk.Checked Then
                    'Increase the array of advisors
                    If oEC_GrantOffice_Advisor Is Nothing Then
                        ReDim Preserve oEC_GrantOffice_Advisor(0)
                        oEC_GrantOffice_Advisor(0) = New CAMS_BL.EC_GrantOffice_Advisor
                    Else
                        ReDim Preserve oEC_GrantOffice_Advisor(oEC_GrantOffice_Advisor.Length)
                        oEC_GrantOffice_Advisor(oEC_GrantOffice_Advisor.Length - 1) = New CAMS_BL.EC_GrantOffice_Advisor
                    End If

                    If Not oEC_GrantOffice_Advisor Is Nothing Then
                        If oEC_GrantOffice_Advisor.Length <> 0 Then
                            'Assign values to the structure
                            oEC_GrantOffice_Advisor(oEC_GrantOffice_Advisor.GetUpperBound(0)).UserID = hdID.Value.Trim
                            oEC_GrantOffice_Advisor(oEC_GrantOffice_Advisor.GetUpperBound(0)).AccessGroup = "TA"
                        End If
                    End If
                End If
            End If
        Next

        'Return the object
        SetPropertiesAdvisors = oEC_GrantOffice_Advisor
    End Function
    '*******************************************************************************
    'END METHOD: SetPropertiesAdvisors                                                             
    '*******************************************************************************

    '*******************************************************************************
    'PAGE:  dgResults_ItemDataBound                                               
    '
    'DESCRIPTION:   This subroutine is executed when the results are bound to the 
    '               datagrid.
    '
    'PARAMETERS:
    '       sender      The Datagrid control.
    '       e           Included arguments.
    'RETURNS:       N/A
    '*******************************************************************************
    Private Sub dgResults_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgResults.ItemDataBound
        If e.Item.ItemType <> ListItemType.Header Then
            e.Item.Cells(0).Text = "<a href=""#"" onclick=""fnSelRow(" + e.Item.ItemIndex.ToString + ")""><img src=""../images/view.gif"" border=0></a>"
        End If
    End Sub
    '*******************************************************************************
    'END PAGE:      dgResults_ItemDataBound                                                  
    '*******************************************************************************

    '*******************************************************************************
    'METHOD:  SelectRow                                                   
    '
    'DESCRIPTION:   Highlights the selected row of the grid and sets the page
    '               in update mode.
    '
    'PARAMETERS:
    '       rowID  Specifies the row of the datagrid that needs to be selected
    '
    'RETURNS:       
    '*******************************************************************************
    Private Sub SelectRow(ByVal rowID As Integer)

        Try
            'If there are records
            If Me.dgResults.Items.Count > 0 Then
                hdAction.Value = "U" 'Update mode

                'Change the css of the selected element
                For i As Integer = 0 To Me.dgResults.Items.Count - 1
                    If i Mod 2 = 0 Then
                        Me.dgResults.Items(i).CssClass = "PAGE_GRID_ITEM" 'Normal
                    Else
                        Me.dgResults.Items(i).CssClass = "PAGE_GRID_ALTERNATING" 'Alternating
                    End If
                Next

                Me.dgResults.Items(rowID).CssClass = "PAGE_GRID_ITEM_SELECTED" 'Selected.
            End If
        Catch ex As Exception

        End Try
    End Sub
    '*******************************************************************************
    'END METHOD: SelectRow                                                             
    '*******************************************************************************

    '*******************************************************************************
    'METHOD:  ShowItem                                                    
    '
    'DESCRIPTION:   Shows the information of the grant office in the selected row.
    '
    'PARAMETERS:
    '       rowID   The row of the datagrid that is selected.
    '
    'RETURNS:       
    '*******************************************************************************
    Private Sub ShowItem(ByVal rowID As Integer)
        Try
            'If there are records
            If Me.dgResults.Items.Count > 0 Then
                Dim id As String = Me.dgResults.Items(rowID).Cells(2).Text.Trim

                'If id of the grant office is available
                If Not id.Equals(String.Empty) Then
                    LoadItem(id)
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    '*******************************************************************************
    'END METHOD: ShowItem                                                             
    '*******************************************************************************

    '*******************************************************************************
    'METHOD:  LoadItem                                                     
    '
    'DESCRIPTION:   Loads the information of the grant office in the controls
    '
    'PARAMETERS:
    '       goID    The abbreviation of the grant office
    '
    'RETURNS:       
    '*******************************************************************************
    Private Sub LoadItem(ByVal goID As String)
        Dim ocCC_GrantOffice As New CAMS_BL.CC_GrantOffice
        Dim ocEC_GrantOffice As CAMS_BL.EC_GrantOffice = ocCC_GrantOffice.GetGrantOfficeByID(goID)

        If Not ocEC_GrantOffice Is Nothing Then
            With ocEC_GrantOffice
                txtGrantOffice.Text = .Name
                txtAbbrev.Text = .GrantOfficeID
                txtAddress.Text = .Address
                txtPostcode.Text = .Postcode

                'Select Checkboxes for Housing Advisors & Technical Advisors By GrantOfficeID
                SelectCheckboxes(.Advisors)
            End With
        End If
    End Sub
    '*******************************************************************************
    'END METHOD: LoadItem                                                             
    '*******************************************************************************

    '*******************************************************************************
    'METHOD:  SelectCheckboxes                                                   
    '
    'DESCRIPTION:   Checks checkboxes for TA & HA under grant office advisor
    '
    'PARAMETERS:
    '               oEC_Advisors the array of properties of EC_GrantOffice_Advisor
    '
    'RETURNS:       
    '*******************************************************************************
    Private Sub SelectCheckboxes(ByVal oEC_Advisors() As CAMS_BL.EC_GrantOffice_Advisor)
        LoadHA()
        LoadTA()

        Dim i As Integer
        Dim j As Integer

        If oEC_Advisors Is Nothing Then
            Exit Sub
        End If

        Dim chk As CheckBox
        Dim hdID As HtmlInputHidden

        'Verify HA users
        For i = 0 To dlHA.Items.Count - 1
            'Set the pointer to the current html checkbox control
            chk = CType(dlHA.Items(i).FindControl("chkHA"), CheckBox)
            hdID = CType(dlHA.Items(i).FindControl("hdHAID"), HtmlInputHidden)

            If Not chk Is Nothing AndAlso Not hdID Is Nothing Then
                For j = 0 To oEC_Advisors.Length - 1
                    If oEC_Advisors(j).UserID = hdID.Value Then
                        chk.Checked = True
                        Exit For
                    End If
                Next
            End If
        Next

        'Verify TA users
        For i = 0 To dlTA.Items.Count - 1
            'Set the pointer to the current html checkbox control
            chk = CType(dlTA.Items(i).FindControl("chkTA"), CheckBox)
            hdID = CType(dlTA.Items(i).FindControl("hdTAID"), HtmlInputHidden)

            If Not chk Is Nothing AndAlso Not hdID Is Nothing Then
                For j = 0 To oEC_Advisors.Length - 1
                    If oEC_Advisors(j).UserID = hdID.Value Then
                        chk.Checked = True
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub
    '*******************************************************************************
    'END METHOD: SelectCheckboxes                                                             
    '*******************************************************************************
#End Region

#Region "Paging"
    '*******************************************************************************
    'PAGE:  txtRecordsPerPage_TextChanged                                               
    '
    'DESCRIPTION:   This subroutine is executed when the 'Records per page' is changed
    '
    'PARAMETERS:
    '       sender  The Textbox control.
    '       e       Included arguments.
    'RETURNS:       N/A
    '*******************************************************************************
    Private Sub txtRecordsPerPage_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRecordsPerPage.TextChanged
        PagingBar1.CurrentPage = FIRST_PAGE
        PagingBar1.TotalNPages = 1
        PagingBar1.PagesDisplayed = CInt(txtRecordsPerPage.Text)
        RefreshResults(FIRST_PAGE, CInt(txtRecordsPerPage.Text))
    End Sub
    '*******************************************************************************
    'END PAGE:      txtRecordsPerPage_TextChanged                                                
    '*******************************************************************************

    '*******************************************************************************
    'PAGE:  PagingBar1_ChangePage                                               
    '
    'DESCRIPTION:   This subroutine is executed when any of the next, previous, 
    '               first, last or a new page are requested by the user.
    '
    'PARAMETERS:
    '       sender  The paging bar web control.
    '       e       Included arguments. It includes:
    '                   e.SelectedPage      The new page to display.
    'RETURNS:       N/A
    '*******************************************************************************
    Private Sub PagingBar1_ChangePage(ByVal sender As Object, ByVal e As PACNET.WebControls.ChangePageEventArgs) Handles PagingBar1.ChangePage
        RefreshResults(e.SelectedPage, CInt(txtRecordsPerPage.Text))
    End Sub
    '*******************************************************************************
    'END PAGE:      PagingBar1_ChangePage                                                 
    '*******************************************************************************
#End Region

End Class
