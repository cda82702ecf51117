Imports CAMS_BL, CAMS_ADMIN
Imports System.Text
Imports System.Web.UI.WebControls

Public Class frmClients
    Inherits CAMSBasePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents ddlTitle As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlGender As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtSurname As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlEthnicity As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtName As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlReligion As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlMaritalStatus As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtAppNINumber As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAddress As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPostcode As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPartnerNINumber As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMobile As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAppEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkPension As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkPensionCredit As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkOccupPension As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkIncomeSupport As System.Web.UI.WebControls.CheckBox
    Protected WithEvents rbMoreThan As System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtMoreLessThan As System.Web.UI.WebControls.TextBox
    Protected WithEvents rbLessThan As System.Web.UI.WebControls.RadioButton
    Protected WithEvents ddlOTName As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtDClientsAddress As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDClientsTelephone As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDClientsPostcode As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAgeProperty As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlGenProType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlTenure As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkMortgage As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkLoftInsulation As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtNameOnDeeds As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtWhereHeld As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkProveTitle As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMortgageConsent As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkLandlordConsent As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkTenancyAgree As System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlDeedsClient As System.Web.UI.WebControls.Panel
    Protected WithEvents rbFold As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbClient As System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtContact1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtContact2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtContact3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtComments As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAppBirthDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPartBirthDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents Img1 As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents Img2 As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents Img3 As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents Img4 As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents chkClientWithOccup As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtTelephone As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Postback command written on the client before submit: "save", "updcontrol", "cancel" or
    ''' "close"; any other value, including empty, makes Page_Load run no handler.
    ''' </summary>
    Protected WithEvents hdEvent As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Form mode kept across postbacks: "I" insert, "U" update or "D" delete, chosen by Save.
    ''' </summary>
    Protected WithEvents hdAction As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnDelete As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents chkOtherIncome As System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' Holds the generated ID in insert mode or the ID the client was loaded with in update mode;
    ''' Update sends it as the key being changed, and DeleteGeneratedClientID sends whatever it
    ''' holds.
    ''' </summary>
    Protected WithEvents hdClientId As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdSectionId As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Professional ID that UpdateddlOTList selects again after it refills the list; cleared once
    ''' that runs.
    ''' </summary>
    Protected WithEvents hdTemp As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtDClientsEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSymbol As System.Web.UI.WebControls.Label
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
    ''' The order matters: the mode is set before LoadControls, and LoadControls fills the lists
    ''' before LoadClient selects values in them. On postbacks the lists come back from view state,
    ''' so only the hdEvent handler runs.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            Dim oEC_User As EC_User = Me.GetUserFromSession
            If Not oEC_User Is Nothing Then
                ' The check runs only on the first request and only when the session has a user;
                ' with no user, the page is not blocked here.
                If Not HasAccessTo(MyBase.GetControlID("frmClients.aspx"), oEC_User.AccessGroup) Then
                    Me.RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "")
                End If
            End If
        End If

        ' The menu highlight is set on every request, not only the first.
        mnuCams.CurrentGroup = Constants.MENU_NEW_ID
        mnuCams.CurrentItem = Constants.MENU_NEW_CLIENT_ID

        ' Both number boxes get the same client-side keypress filter, but with different second
        ' arguments.
        Me.txtMoreLessThan.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decOK')")
        Me.txtAgeProperty.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNO')")

        If Not Page.IsPostBack Then
            ' The value is trimmed and upper-cased, so "?action= u" gives "U".
            If Not Request.QueryString("action") Is Nothing Then
                Me.hdAction.Value = Request.QueryString("action").Trim.ToUpper
            Else
                Me.hdAction.Value = "I"
            End If

            Me.LoadControls()
        End If

        If Page.IsPostBack Then
            ' Each branch below calls a handler that ends with a redirect or clears the relevant
            ' state, so a stale hdEvent value cannot run the same step twice.
            If Me.hdEvent.Value = "save" Then
                Me.Save()
            ElseIf Me.hdEvent.Value = "updcontrol" Then
                Me.UpdateddlOTList()
            ElseIf Me.hdEvent.Value = "cancel" Then
                Me.SetCancel()
            ElseIf Me.hdEvent.Value = "close" Then
                ' Close only releases the generated ID. It does not redirect.
                DeleteGeneratedClientID()
            End If
        Else
            ' Only "U" loads a stored record; "I" keeps the generated ID that LoadControls set,
            ' and "D" leaves the form empty.
            If hdAction.Value = "U" Then
                Me.LoadClient()
            End If
        End If

        If Not Page.IsPostBack Then
            Dim sbScript As StringBuilder = New StringBuilder
            sbScript.Append("<script language='Javascript'>")
            ' Sets the path caption in the first frame of the parent window, so the page expects
            ' to run inside a frameset.
            sbScript.Append("var pag = window.parent.frames(0);")

            If hdAction.Value = "I" Then
                sbScript.Append("pag.document.all.lblPath.innerHTML='New/Client'")
            Else
                sbScript.Append("pag.document.all.lblPath.innerHTML='View/Edit Client'")
            End If

            sbScript.Append("</script>")
            Response.Write(sbScript.ToString)
        End If

        ' Re-read from application settings on every request, so it does not depend on view state.
        lblSymbol.Text = System.Configuration.ConfigurationSettings.AppSettings("Symbol")

    End Sub

    ''' <summary>
    ''' Refills only the professional list, from the same data set LoadControls uses, then selects
    ''' the ID in hdTemp again. For example, if hdTemp is "12" and the new list has value "12", that
    ''' entry is selected and its contact boxes are refilled. Any error is ignored, leaving the list
    ''' as it was.
    ''' </summary>
    Private Sub UpdateddlOTList()
        Dim oCC_Client As New CAMS_BL.CC_Client
        Try

            Dim ds As DataSet = oCC_Client.GetDataForControls()
            If Not ds Is Nothing Then
                Util.FillDropDownList(ds.Tables("OT").DefaultView, ddlOTName, "PROFESSIONALID", "FULLNAME", True, New ListItem("", ""))
                Util.SelectValueFromDropDown(ddlOTName, Me.hdTemp.Value)
                ' Selecting a value in code does not raise SelectedIndexChanged, so the handler is
                ' called directly to refresh the contact boxes.
                Me.ddlOTName_SelectedIndexChanged(Nothing, Nothing)
            End If

        Catch ex As Exception
        Finally
            ' Both hidden fields are cleared even on failure; otherwise the next ordinary postback
            ' would post "updcontrol" again and repeat the refresh.
            Me.hdEvent.Value = String.Empty
            Me.hdTemp.Value = String.Empty
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form on the first request only: it sets up the insert ID, the delete button and
    ''' every drop-down list. If the data set is Nothing, or a named table is missing, the resulting
    ''' exception sends the work to the Catch block.
    ''' </summary>
    Private Sub LoadControls()

        Dim oCC_Client As New CAMS_BL.CC_Client

        If hdAction.Value = "I" Then
            ' The new ID is shown in the NI number box and also copied to hdClientId, so cancel,
            ' close and insert can release it later.
            txtAppNINumber.Text = oCC_Client.GetGeneratedClientID

            Me.hdClientId.Value = txtAppNINumber.Text
        End If

        Select Case hdAction.Value
            Case "I"
                btnDelete.Visible = False
            Case "U"
                btnDelete.Visible = True
        End Select

        'Gender lenguage independent
        ddlGender.Items.Clear()
        ' Gender uses fixed codes M and F with an empty first entry, not values from the data set.
        ddlGender.Items.Add(New ListItem("", ""))
        ddlGender.Items.Add(New ListItem("Male", "M"))
        ddlGender.Items.Add(New ListItem("Female", "F"))

        Try
            Dim ds As DataSet = oCC_Client.GetDataForControls()

            If Not ds Is Nothing Then
                Dim dv As DataView

                'Ethnicity
                dv = ds.Tables("ETHNICITY").DefaultView
                ' Each list takes its value from IDSEQUENCE and its text from DESCRIPTION, with an
                ' empty item added. The selected value is the sequence ID that SetProperties
                ' stores.
                Util.FillDropDownList(dv, ddlEthnicity, "IDSEQUENCE", _
                                                    "DESCRIPTION", True, New ListItem("", ""))

                'Religion
                dv = ds.Tables("RELIGION").DefaultView
                Util.FillDropDownList(dv, ddlReligion, "IDSEQUENCE", _
                                                    "DESCRIPTION", True, New ListItem("", ""))

                'Property Type
                dv = ds.Tables("PROPERTYTYPE").DefaultView
                Util.FillDropDownList(dv, ddlGenProType, "IDSEQUENCE", _
                                                    "DESCRIPTION", True, New ListItem("", ""))

                'Tenure
                dv = ds.Tables("TENURE").DefaultView
                Util.FillDropDownList(dv, ddlTenure, "IDSEQUENCE", _
                                                    "DESCRIPTION", True, New ListItem("", ""))

                'Title
                dv = ds.Tables("TITLE").DefaultView
                Util.FillDropDownList(dv, ddlTitle, "IDSEQUENCE", _
                                                    "DESCRIPTION", True, New ListItem("", ""))

                'Marital Status
                dv = ds.Tables("MARITALSTATUS").DefaultView
                Util.FillDropDownList(dv, ddlMaritalStatus, "IDSEQUENCE", _
                                                    "DESCRIPTION", True, New ListItem("", ""))

                'OT Name
                dv = ds.Tables("OT").DefaultView
                ' The professional list uses PROFESSIONALID as the value.
                ' ddlOTName_SelectedIndexChanged turns that value into an integer to look up the
                ' contact details.
                Util.FillDropDownList(dv, ddlOTName, "PROFESSIONALID", _
                                            "FULLNAME", True, New ListItem("", ""))
            Else
                Throw New Exception("No data")
            End If

        Catch ex As Exception
            ' A failure part-way through still resets every data-driven list, including ones
            ' already filled, to one "Empty" item with an empty value. Gender is not changed.
            ddlEthnicity.Items.Clear()
            ddlEthnicity.Items.Add(New ListItem("Empty", ""))

            ddlReligion.Items.Clear()
            ddlReligion.Items.Add(New ListItem("Empty", ""))

            ddlGenProType.Items.Clear()
            ddlGenProType.Items.Add(New ListItem("Empty", ""))

            ddlTenure.Items.Clear()
            ddlTenure.Items.Add(New ListItem("Empty", ""))

            ddlTitle.Items.Clear()
            ddlTitle.Items.Add(New ListItem("Empty", ""))

            ddlMaritalStatus.Items.Clear()
            ddlMaritalStatus.Items.Add(New ListItem("Empty", ""))

            ddlOTName.Items.Clear()
            ddlOTName.Items.Add(New ListItem("Empty", ""))
        End Try

    End Sub

    ''' <summary>
    ''' Errors from the business layer are ignored, so cancel can still go to the home page and
    ''' close can still finish the request.
    ''' </summary>
    Private Sub DeleteGeneratedClientID()
        Dim oCC_Client As New CAMS_BL.CC_Client
        Try
            oCC_Client.DeleteGeneratedClientID(Me.hdClientId.Value)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The generated ID is released before leaving. The redirect comes last because nothing after
    ''' it is needed.
    ''' </summary>
    Private Sub SetCancel()
        DeleteGeneratedClientID()
        Me.RedirectToHome()
    End Sub

    ''' <summary>
    ''' Fills the four contact boxes for the chosen professional; it is also called directly with
    ''' Nothing arguments. An empty selection, an unknown ID, a non-integer value or an error while
    ''' reading the record all clear the four boxes. For example, value "7" becomes
    ''' GetProfessionalByID(7), and its address, telephone, postcode and email are trimmed into the
    ''' boxes.
    ''' </summary>
    Private Sub ddlOTName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlOTName.SelectedIndexChanged
        Dim oCC_Professional As New CAMS_BL.CC_Professional
        Dim oEC_Professional As CAMS_BL.EC_Professional
        Try
            ' Both the empty item and the "Empty" fallback item have an empty value, so either one
            ' goes to the clearing path.
            If Not ddlOTName.SelectedValue.Equals(String.Empty) Then
                oEC_Professional = oCC_Professional.GetProfessionalByID(Convert.ToInt32(ddlOTName.SelectedValue))

                If Not oEC_Professional Is Nothing Then
                    With oEC_Professional
                        txtDClientsAddress.Text = .Address.Trim
                        txtDClientsTelephone.Text = .Telephone.Trim
                        txtDClientsPostcode.Text = .Postcode.Trim
                        txtDClientsEmail.Text = .Email.Trim
                    End With
                Else
                    Throw New Exception("oEC_Professional is nothing")
                End If
            Else
                Throw New Exception("Dropdownlist value is empty")
            End If

        Catch ex As Exception
            txtDClientsAddress.Text = String.Empty
            txtDClientsTelephone.Text = String.Empty
            txtDClientsPostcode.Text = String.Empty
            txtDClientsEmail.Text = String.Empty
        End Try
    End Sub

#Region "Preparing Data"

    ''' <summary>
    ''' The mode comes from hdAction, which was set on the first request. With any other value the
    ''' save postback does nothing.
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
    ''' Saves the form as a new client. The failure code read from strError after SaveClient picks
    ''' the message page: INFO_EXISTS, ID_EXISTS, or ERROR_UNEXPECTED for anything else.
    ''' </summary>
    Private Sub Insert()
        Dim oEC_Client As CAMS_BL.EC_Client = SetProperties()
        Dim oCC_Client As New CAMS_BL.CC_Client
        Dim strError As String

        If Not oEC_Client Is Nothing Then
            If oCC_Client.SaveClient(oEC_Client, strError) Then
                ' The query fragment carries action=u and the saved ID, the same two values
                ' Page_Load and LoadClient read to open the client for editing. ApplIDN is the NI
                ' box text trimmed and upper-cased, so " ab12 " gives "AB12".
                Me.RedirectToMsgPage("INS_SUCCESS", "&action=u&clientid=" & oEC_Client.ApplIDN)
            Else
                If strError.Equals("INFO_EXISTS") Then
                    Me.RedirectToMsgPage("INFO_EXISTS", "")
                ElseIf strError.Equals("ID_EXISTS") Then
                    Me.RedirectToMsgPage("ID_EXISTS", "")
                Else
                    Me.RedirectToMsgPage("ERROR_UNEXPECTED", "")
                End If
            End If

            ' Comes after both outcome branches and passes the generated ID from hdClientId to the
            ' business layer for deletion.
            oCC_Client.DeleteGeneratedClientID(Me.hdClientId.Value)
        End If

    End Sub

    ''' <summary>
    ''' Sends hdClientId, the ID the client was loaded with, as the key to change. The entity's
    ''' ApplIDN may hold an edited ID, so the error codes separate an old ID that no longer exists
    ''' from a new ID already in use.
    ''' </summary>
    Private Sub Update()
        Dim oEC_Client As CAMS_BL.EC_Client = SetProperties()
        Dim oCC_Client As New CAMS_BL.CC_Client
        Dim strError As String

        If Not oEC_Client Is Nothing Then
            If oCC_Client.UpdateClient(Me.hdClientId.Value, oEC_Client, strError) Then
                ' The redirect uses the new ApplIDN, not hdClientId, so a changed ID is the one
                ' opened next.
                Me.RedirectToMsgPage("UPD_SUCCESS", "&action=u&clientid=" & oEC_Client.ApplIDN)
            Else
                If strError.Equals("OLDID_NOEXISTS") Then
                    Me.RedirectToMsgPage("OLDID_NOEXISTS", "")
                ElseIf strError.Equals("NEWID_EXISTS") Then
                    Me.RedirectToMsgPage("NEWID_EXISTS", "")
                Else
                    Me.RedirectToMsgPage("ERROR_UNEXPECTED", "")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the full entity from the form, the same way as insert and update, and passes it to
    ''' DeleteClient. NOEXISTS gets its own message; any other failure goes to ERROR_UNEXPECTED.
    ''' </summary>
    Private Sub Delete()
        Dim oEC_Client As CAMS_BL.EC_Client = SetProperties()
        Dim oCC_Client As New CAMS_BL.CC_Client
        Dim strError As String

        If Not oEC_Client Is Nothing Then
            If oCC_Client.DeleteClient(oEC_Client, strError) Then
                Me.RedirectToMsgPage("DEL_SUCCESS", "")
            Else
                If strError.Equals("NOEXISTS") Then
                    Me.RedirectToMsgPage("NOEXISTS", "")
                Else
                    Me.RedirectToMsgPage("ERROR_UNEXPECTED", "")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies every control into a new EC_Client following fixed rules. Checkboxes become "Y" or
    ''' "N". Radio pairs become a one-letter code, or an empty string when neither is checked.
    ''' Drop-downs give their selected value, which is empty for the blank item. Names, surname,
    ''' contact names, postcode and the applicant NI number are trimmed and upper-cased.
    ''' </summary>
    Private Function SetProperties() As CAMS_BL.EC_Client
        Dim oEC_Client As New CAMS_BL.EC_Client
        Dim oEC_User As EC_User = Me.GetUserFromSession()

        With oEC_Client
            .Address = txtAddress.Text.Trim
            .AgeProperty = txtAgeProperty.Text.Trim
            .ApplDOB = txtAppBirthDate.Text
            .ApplIDN = txtAppNINumber.Text.Trim.ToUpper
            .Comments = txtComments.Text.Trim
            .ContactName1 = txtContact1.Text.Trim.ToUpper
            .ContactName2 = txtContact2.Text.Trim.ToUpper
            .ContactName3 = txtContact3.Text.Trim.ToUpper

            ' "F" and "C" are the same codes LoadClient checks to restore these radio buttons.
            If rbFold.Checked Then
                .DeedOrganized = "F"
            ElseIf rbClient.Checked Then
                .DeedOrganized = "C"
            Else
                .DeedOrganized = String.Empty
            End If
            .Email = txtAppEmail.Text.Trim
            .Ethnicity = ddlEthnicity.SelectedValue
            .Gender = ddlGender.SelectedValue

            If chkIncomeSupport.Checked Then
                .IncomeSupport = "Y"
            Else
                .IncomeSupport = "N"
            End If

            If chkLandlordConsent.Checked Then
                .LandConsent = "Y"
            Else
                .LandConsent = "N"
            End If


            If chkLoftInsulation.Checked Then
                .LoftInsulation = "Y"
            Else
                .LoftInsulation = "N"
            End If

            .MaritalStatus = ddlMaritalStatus.SelectedValue
            .Mobile = txtMobile.Text.Trim


            If chkMortgageConsent.Checked Then
                .MortConsent = "Y"
            Else
                .MortConsent = "N"
            End If

            If chkMortgage.Checked Then
                .Mortgage = "Y"
            Else
                .Mortgage = "N"
            End If
            .Name = txtName.Text.Trim.ToUpper
            .NameDeed = txtNameOnDeeds.Text.Trim


            If chkOccupPension.Checked Then
                .OccupPension = "Y"
            Else
                .OccupPension = "N"
            End If


            If chkOtherIncome.Checked Then
                .OtherIncome = "Y"
            Else
                .OtherIncome = "N"
            End If

            If chkClientWithOccup.Checked Then
                .OtherOccupants = "Y"
            Else
                .OtherOccupants = "N"
            End If
            .PartDOB = txtPartBirthDate.Text.Trim
            .PartIDN = txtPartnerNINumber.Text.Trim

            If chkPension.Checked Then
                .Pension = "Y"
            Else
                .Pension = "N"
            End If

            If chkPensionCredit.Checked Then
                .PensionCredit = "Y"
            Else
                .PensionCredit = "N"
            End If

            .Postcode = txtPostcode.Text.Trim.ToUpper
            .ProfessionalID = ddlOTName.SelectedValue
            .PropertyType = ddlGenProType.SelectedValue

            If chkProveTitle.Checked Then
                .ProveTitle = "Y"
            Else
                .ProveTitle = "N"
            End If

            .Religion = ddlReligion.SelectedValue
            ' The amount is copied as typed, without trimming; the keypress filter on this box is
            ' the only check shown here.
            .SavingAmount = txtMoreLessThan.Text

            ' "M" or "L" records which side of the amount the savings are on, matching the codes
            ' LoadClient reads.
            If rbMoreThan.Checked Then
                .Savings = "M"
            ElseIf rbLessThan.Checked Then
                .Savings = "L"
            Else
                .Savings = String.Empty
            End If

            .Surname = txtSurname.Text.Trim.ToUpper
            .Telephone = txtTelephone.Text.Trim

            If chkTenancyAgree.Checked Then
                .TenancyAgree = "Y"
            Else
                .TenancyAgree = "N"
            End If

            .Tenure = ddlTenure.SelectedValue
            .Title = ddlTitle.SelectedValue
            .WhereHeld = txtWhereHeld.Text.Trim

            ' Both audit fields get the same login whether this is an insert or an update. With no
            ' session user they keep the entity's defaults.
            If Not oEC_User Is Nothing Then
                .AddedBy = oEC_User.Login
                .ChangedBy = oEC_User.Login
            End If
        End With

        Return oEC_Client

    End Function

#End Region

#Region "Loading Client"

    ''' <summary>
    ''' Runs only when both action and clientid are in the query string. The raw clientid is stored
    ''' in hdClientId, so a later Update uses it as the key to change. If the client is not found,
    ''' the form stays as LoadControls left it.
    ''' </summary>
    Private Sub LoadClient()
        If Not Request.QueryString("action") Is Nothing Then
            If Not Request.QueryString("clientid") Is Nothing Then

                Dim oCC_Client As New CAMS_BL.CC_Client
                Dim oEC_Client As CAMS_BL.EC_Client
                Dim strClientId As String

                Try
                    strClientId = Request.QueryString("clientid")
                    oEC_Client = oCC_Client.GetClientByID(strClientId)

                    If Not oEC_Client Is Nothing Then
                        With oEC_Client
                            hdClientId.Value = strClientId

                            ' Every string property is trimmed before use, so a Nothing value in
                            ' the record throws, and the Catch block passes that on.
                            txtAddress.Text = .Address.Trim
                            txtAgeProperty.Text = .AgeProperty.Trim
                            txtAppBirthDate.Text = .ApplDOB.Trim
                            txtAppNINumber.Text = .ApplIDN.Trim
                            txtComments.Text = .Comments.Trim
                            txtContact1.Text = .ContactName1.Trim
                            txtContact2.Text = .ContactName2.Trim
                            txtContact3.Text = .ContactName3.Trim

                            ' Any code other than F or C clears both radio buttons, so
                            ' SetProperties will save an empty string for it.
                            If .DeedOrganized.Trim = "F" Then
                                rbFold.Checked = True
                            ElseIf .DeedOrganized.Trim = "C" Then
                                rbClient.Checked = True
                            Else
                                rbClient.Checked = False
                                rbFold.Checked = False
                            End If

                            txtAppEmail.Text = .Email.Trim
                            ' These selections need the lists that LoadControls filled earlier in
                            ' the same request.
                            Util.SelectValueFromDropDown(ddlEthnicity, .Ethnicity.Trim)
                            Util.SelectValueFromDropDown(Me.ddlGender, .Gender.Trim)

                            If .IncomeSupport.Trim = "Y" Then
                                chkIncomeSupport.Checked = True
                            Else
                                chkIncomeSupport.Checked = False
                            End If

                            If .LandConsent.Trim = "Y" Then
                                chkLandlordConsent.Checked = True
                            Else
                                chkLandlordConsent.Checked = False
                            End If

                            If .LoftInsulation.Trim = "Y" Then
                                chkLoftInsulation.Checked = True
                            Else
                                chkLoftInsulation.Checked = False
                            End If

                            Util.SelectValueFromDropDown(ddlMaritalStatus, .MaritalStatus.Trim)

                            txtMobile.Text = .Mobile.Trim

                            If .MortConsent.Trim = "Y" Then
                                chkMortgageConsent.Checked = True
                            Else
                                chkMortgageConsent.Checked = False
                            End If

                            If .Mortgage.Trim = "Y" Then
                                chkMortgage.Checked = True
                            Else
                                chkMortgage.Checked = False
                            End If

                            txtName.Text = .Name.Trim
                            txtNameOnDeeds.Text = .NameDeed.Trim

                            If .OccupPension.Trim = "Y" Then
                                chkOccupPension.Checked = True
                            Else
                                chkOccupPension.Checked = False
                            End If

                            If .OtherIncome.Trim = "Y" Then
                                chkOtherIncome.Checked = True
                            Else
                                chkOtherIncome.Checked = False
                            End If

                            If .OtherOccupants.Trim = "Y" Then
                                chkClientWithOccup.Checked = True
                            Else
                                chkClientWithOccup.Checked = False
                            End If

                            txtPartBirthDate.Text = .PartDOB.Trim
                            txtPartnerNINumber.Text = .PartIDN.Trim

                            If .Pension.Trim = "Y" Then
                                chkPension.Checked = True
                            Else
                                chkPension.Checked = False
                            End If

                            If .PensionCredit.Trim = "Y" Then
                                chkPensionCredit.Checked = True
                            Else
                                chkPensionCredit.Checked = False
                            End If

                            txtPostcode.Text = .Postcode.Trim
                            Util.SelectValueFromDropDown(ddlOTName, .ProfessionalID.Trim)
                            ' Setting the selection in code does not raise the change event, so
                            ' the handler is called to fill the professional's contact boxes.
                            Me.ddlOTName_SelectedIndexChanged(Nothing, Nothing)

                            Util.SelectValueFromDropDown(ddlGenProType, .PropertyType.Trim)

                            If .ProveTitle.Trim = "Y" Then
                                chkProveTitle.Checked = True
                            Else
                                chkProveTitle.Checked = False
                            End If

                            Util.SelectValueFromDropDown(Me.ddlReligion, .Religion.Trim)
                            txtMoreLessThan.Text = .SavingAmount.Trim

                            ' Any code other than M or L leaves both savings buttons cleared.
                            If .Savings.Trim = "M" Then
                                rbMoreThan.Checked = True
                            ElseIf .Savings.Trim = "L" Then
                                rbLessThan.Checked = True
                            Else
                                rbMoreThan.Checked = False
                                rbLessThan.Checked = False
                            End If

                            txtSurname.Text = .Surname.Trim
                            txtTelephone.Text = .Telephone.Trim

                            If .TenancyAgree.Trim = "Y" Then
                                chkTenancyAgree.Checked = True
                            Else
                                chkTenancyAgree.Checked = False
                            End If

                            Util.SelectValueFromDropDown(ddlTenure, .Tenure.Trim)
                            Util.SelectValueFromDropDown(ddlTitle, .Title.Trim)
                            txtWhereHeld.Text = .WhereHeld.Trim
                        End With
                    End If
                Catch ex As Exception
                    ' The exception is rethrown unchanged, so load failures reach the page's
                    ' normal error handling instead of showing a half-filled form.
                    Throw
                End Try
            End If
        End If
    End Sub

#End Region

End Class
