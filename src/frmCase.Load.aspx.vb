' Fills the case form from a case record read through CC_Case, and keeps the co-estimates grid in
' step with the editor controls beneath it. LoadCase drives the first load: it reads the case
' named in the query string, copies each field into a control, pulls in the applicant through
' BringClient and fills the grid through LoadCoEstimates. It then derives targets from the
' controls it has just set. The grid has no separate store: AddCoEstimate, DeleteCoEstimate and
' RefreshCoEstimatesList each rebuild a DataTable from the rendered grid cells, change it and
' rebind it. hdCEItemID and hdRowId carry the chosen contractor and row into these actions, and
' CleanHidden clears them, with hdEvent, afterwards.
Imports System.Drawing
Imports CAMS_BL.dataBase

Partial Public Class frmCase
    Inherits CAMSBasePage

#Region "Form Loading Actions"

    ''' <summary>
    ''' Copies every field of the case into the form. The order matters because LoadTargets, near
    ''' the end, reads back the text boxes and drop-downs filled here.
    ''' </summary>
    Private Sub LoadCase()
        Dim strCaseId As String
        Dim oEC_Case As CAMS_BL.EC_Case
        Dim dsReminders As DataSet
        ' Nothing happens unless both "action" and "caseid" are in the query string; with either
        ' missing the form keeps whatever it already shows.
        If Not Request.QueryString("action") Is Nothing And Not Request.QueryString("caseid") Is Nothing Then
            Dim oCC_Case As New CAMS_BL.CC_Case
            Try
                strCaseId = Request.QueryString("caseid")

                ' When no case is found for the id, every control is left untouched and no error
                ' is raised.
                oEC_Case = oCC_Case.GetCaseByID(strCaseId)
                If Not oEC_Case Is Nothing Then
                    ' Runs before any control is filled, so a failure here stops the load with the
                    ' form still blank.
                    ValidateAccessToCase(oEC_Case)
                    With oEC_Case
                        Me.txtCaseId.Text = .CaseID.Trim.ToUpper
                        Me.txtApplNIN.Text = .ApplIDN.Trim
                        ' Bring the client details
                        BringClient(.ApplIDN.Trim)

                        ' The status is both selected in the drop-down and kept in hdStatus as
                        ' loaded.
                        Util.SelectValueFromDropDown(Me.ddlStatus, .Status.Trim) : Me.hdStatus.Value = .Status.Trim
                        ' Set the Status indicator colour ('N', 'A', 'IA', 'CL', 'CA')
                        Select Case .Status.Trim
                            ' A status outside these five codes leaves the indicator colour
                            ' unchanged.
                            Case "N" : Me.lblStatusIndicator.BackColor = Color.Green
                            Case "A" : Me.lblStatusIndicator.BackColor = Color.Yellow
                            Case "IA" : Me.lblStatusIndicator.BackColor = Color.Red
                            Case "CL" : Me.lblStatusIndicator.BackColor = Color.Blue
                            Case "CA" : Me.lblStatusIndicator.BackColor = Color.Orange
                        End Select
                        Util.SelectValueFromDropDown(Me.ddlReason, .ReasonId.Trim)
                        Me.txtStage.Text = .Stage.Trim
                        ' Only a trimmed value of exactly "1" turns reminders on; any other value,
                        ' including empty, selects Off.
                        If .Reminder.Trim.Equals("1") Then
                            Me.rbReminderOn.Checked = True : Me.rbReminderOff.Checked = False
                        Else
                            Me.rbReminderOn.Checked = False : Me.rbReminderOff.Checked = True
                        End If
                        Util.SelectValueFromDropDown(Me.ddlVisit_GT, .GrantTypeId.Trim)
                        Util.SelectValueFromDropDown(Me.ddlVisit_HA, .HA.Trim)
                        ' The HA change handler is run directly with Nothing arguments after HA is
                        ' selected and before the grant office is chosen, so the grant office
                        ' selection acts on the state that handler leaves.
                        ddlVisit_HA_SelectedIndexChanged(Nothing, Nothing)
                        Util.SelectValueFromDropDown(Me.ddlVisit_GO, .GrantOfficeId)
                        Me.hdVisit_GOPrefix.Value = GetGOPrefix()
                        ' The amended schedule, and below it the revised schedule, SL21 issue and
                        ' completion paid values, are also copied into hidden fields so the value
                        ' as loaded sits next to the editable box.
                        Me.txtVisit_AmendedSch.Text = .OGAmdSche
                        Me.hdVisit_AmendedSch.Value = .OGAmdSche
                        Me.txtVisit_ClientContact.Text = .OGCContact
                        Me.txtVisit_ClientVisited.Text = .OGCVisited
                        Me.txtVisit_RefNum.Text = .OGRefNum
                        Me.txtVisit_RefSch.Text = .OGRefSche
                        Util.SelectValueFromDropDown(Me.ddlVisit_GT_Sim, .OGSGrantTypeId.Trim)
                        ' Every Y/N flag below follows the same rule: exactly "Y" ticks the box,
                        ' and anything else, including empty or lowercase, clears it.
                        If .OGSimult = "Y" Then Me.chkVisit_Sim.Checked = True Else Me.chkVisit_Sim.Checked = False
                        Me.txtVisit_RefNum_Sim.Text = .OGSRefNum
                        ' Assessment of Grant Template
                        Util.SelectValueFromDropDown(Me.ddlArch_Arch, .ProfessionalId)
                        If .ArchBControl = "Y" Then Me.chkArch_BCPR.Checked = True Else Me.chkArch_BCPR.Checked = False
                        Me.txtArch_SPRec.Text = .ArchSPRec
                        Me.txtArch_SPReq.Text = .ArchSPReq
                        Me.txtArch_WDRec.Text = .ArchWDRec
                        Me.txtArch_WDReq.Text = .ArchWDReq
                        ' Bring the CoEstimates
                        LoadCoEstimates(.CoEstimates)
                        If .CDLandCons = "Y" Then Me.chkDR_LndCons.Checked = True Else Me.chkDR_LndCons.Checked = False
                        Me.txtDR_LndConsRec.Text = .CDLandRec
                        Me.txtDR_LndConsReq.Text = .CDLandReq
                        If .CDMortCons = "Y" Then Me.chkDR_MortCons.Checked = True Else Me.chkDR_MortCons.Checked = False
                        Me.txtDR_MortConsRec.Text = .CDMortRec
                        Me.txtDR_MortConsReq.Text = .CDMortReq
                        If .CDProof = "Y" Then Me.chkDR_ProofTitle.Checked = True Else Me.chkDR_ProofTitle.Checked = False
                        Me.txtDR_ProofRec.Text = .CDProofRec
                        Me.txtDR_ProofReq.Text = .CDProofReq
                        Me.txtFA_ApprovalDate.Text = .AppAproval
                        Me.txtFA_PortionAmount.Text = .AppClientPortion.Trim
                        Me.txtFA_AppDate.Text = .AppDate
                        Me.txtFA_FoldInterest.Text = .AppFoldInt.Trim
                        ' "F" selects Fold and clears the Other text, "O" selects Other and shows
                        ' its description, and any other value clears both radio buttons while
                        ' leaving txtFA_Other as it was.
                        If .AppMoney = "F" Then
                            Me.rbFA_Fold.Checked = True : Me.txtFA_Other.Text = String.Empty
                        ElseIf .AppMoney = "O" Then
                            Me.rbFA_Other.Checked = True : Me.txtFA_Other.Text = .AppMoneyDesc.Trim
                        Else
                            Me.rbFA_Fold.Checked = False : Me.rbFA_Other.Checked = False
                        End If
                        Me.txtFA_RevSch.Text = .AppRevSch : Me.hdFA_RevSch.Value = .AppRevSch
                        If .AppSL20A = "Y" Then Me.chkFA_A.Checked = True Else Me.chkFA_A.Checked = False
                        If .AppSl20B = "Y" Then Me.chkFA_B.Checked = True Else Me.chkFA_B.Checked = False
                        If .AppSL20C = "Y" Then Me.chkFA_C.Checked = True Else Me.chkFA_C.Checked = False
                        Me.txtFA_SL20Rec.Text = .AppSL20Rec
                        Me.txtFA_SL20Req.Text = .AppSL20Req
                        Me.txtFA_Issued.Text = .AppSL21 : Me.hdFA_Issued.Value = .AppSL21
                        Util.SelectValueFromDropDown(Me.ddlSL21_Contractor, .ContractorId)
                        Util.SelectValueFromDropDown(Me.ddlSL21_TA, .TA)
                        Me.txtSL21_ConfAssig.Text = .SL21ConfAssig
                        Me.txtSL21_OnSite.Text = .SL21OnSite
                        ' Bring the Work clause Information
                        If .WCBControl = "Y" Then Me.chkWC_BuildingControl.Checked = True Else Me.chkWC_BuildingControl.Checked = False
                        If .WCCommCard = "Y" Then Me.chkWC_CommCard.Checked = True Else Me.chkWC_CommCard.Checked = False
                        If .WCCompCard = "Y" Then Me.chkWC_CompCard.Checked = True Else Me.chkWC_CompCard.Checked = False
                        If .WCHR7 = "Y" Then Me.chkWC_HR7.Checked = True Else Me.chkWC_HR7.Checked = False
                        If .WCNICEIC = "Y" Then Me.chkWC_Niceic.Checked = True Else Me.chkWC_Niceic.Checked = False
                        If .WCFinalInv = "Y" Then Me.chkWC_FinalInvoice.Checked = True Else Me.chkWC_FinalInvoice.Checked = False
                        ' The line continuation keeps this as one single-line If, so both
                        ' statements after Then run only for "Y" and both after Else run
                        ' otherwise.
                        If .WCOtherDoc = "Y" Then Me.chkWC_Other.Checked = True : Me.txtWC_Other.Text = .WCDescDoc.Trim _
                        Else Me.chkWC_Other.Checked = False : Me.txtWC_Other.Text = String.Empty
                        If .WCSnag = "Y" Then Me.chkWC_SnagList.Checked = True Else Me.chkWC_SnagList.Checked = False
                        Me.txtWC_CompPaid.Text = .WCCOMP : Me.hdWC_CompPaid.Value = .WCCOMP
                        Me.txtWC_CompOnSite.Text = .WCCOS
                        Me.txtWC_DateRec.Text = .WCDateRec
                        Me.txtWC_Grant.Text = .WCGrant.Trim
                        Me.txtWC_OverallCost.Text = .WCOverCost.Trim
                        Me.txtWC_SGrant.Text = .WCSGrant.Trim
                        Me.txtWC_SOverallCost.Text = .WCSOverCost.Trim
                        ' Comments
                        Me.txtComm_PrevComm.Text = .Comments.Trim
                        ' Must stay after the fields above, since the targets are computed from
                        ' txtVisit_*, txtFA_* and the grant type drop-downs just filled.
                        LoadTargets()
                        SetPerfomanceMeasure()

                        ' Reminders are fetched only when On was selected above. A dataset with no
                        ' rows leaves dlReminders' visibility as it already was.
                        If Me.rbReminderOn.Checked = True Then
                            dsReminders = oCC_Case.GetRemindersByCase(.CaseID)
                            If Not dsReminders Is Nothing Then
                                If dsReminders.Tables(0).Rows.Count > 0 Then
                                    Me.dlReminders.Visible = True
                                    Me.dlReminders.DataSource = dsReminders.Tables(0).DefaultView
                                    Me.dlReminders.DataBind()
                                End If
                            End If
                        Else
                            Me.dlReminders.Visible = False
                        End If
                    End With
                End If
            Catch ex As Exception
                ' Any failure inside the load is passed up unchanged to the caller.
                Throw
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Turns the case's co-estimates into a five-column table for dgCoEstimates. With Nothing or an
    ''' empty array the grid gets four blank placeholder rows instead.
    ''' </summary>
    Private Sub LoadCoEstimates(ByVal oCoEstimates As CAMS_BL.EC_CoEstimates())
        Dim drCoEstimate As DataRow
        Dim dtCoEstimates As DataTable

        If oCoEstimates Is Nothing OrElse oCoEstimates.Length = 0 Then
            InitialValuesCoEstimates()
        Else
            ' Columns.Add with only a name creates string columns, so ContractorID is stored as
            ' its text, e.g. 12 becomes "12".
            dtCoEstimates = New DataTable("COESTIMATES")
            dtCoEstimates.Columns.Add("CONTRACTORID")
            dtCoEstimates.Columns.Add("COMPANYNAME")
            dtCoEstimates.Columns.Add("DATEREQ")
            dtCoEstimates.Columns.Add("DATEREC")
            dtCoEstimates.Columns.Add("NEWESTIMATE")
            Dim nIndex As Int32
            For nIndex = 0 To oCoEstimates.Length - 1
                ' Each estimate is added on its own; one that fails is silently left out and the
                ' loop goes on with the next.
                Try
                    drCoEstimate = dtCoEstimates.NewRow()
                    drCoEstimate("CONTRACTORID") = oCoEstimates(nIndex).ContractorID.ToString
                    drCoEstimate("COMPANYNAME") = oCoEstimates(nIndex).Name
                    drCoEstimate("DATEREQ") = oCoEstimates(nIndex).DateReq
                    drCoEstimate("DATEREC") = oCoEstimates(nIndex).DateRec
                    drCoEstimate("NEWESTIMATE") = oCoEstimates(nIndex).NewEstimate

                    dtCoEstimates.Rows.Add(drCoEstimate)

                Catch ex As Exception
                End Try

            Next
            ' Unlike InitialValuesCoEstimates and AddCoEstimate, this does not change the
            ' visibility of column 0.
            dgCoEstimates.DataSource = dtCoEstimates.DefaultView
            dgCoEstimates.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Computes the four target dates from values already in the controls, so it gives meaningful
    ''' results only after those controls are set.
    ''' </summary>
    Private Sub LoadTargets()
        Dim oCC_Case As New CAMS_BL.CC_Case
        ' One try covers all four calls. If, for example, GetApplicationTarget throws, the visit
        ' target is already set but the issue and completion targets keep their previous text, and
        ' no error is shown.
        Try
            ' Bring the visit targets, application targets and issue targets
            ' based on dates and visit dates
            Me.txtVisit_VisitTarget.Text = oCC_Case.GetVisitTarget(Me.txtVisit_ClientContact.Text, Me.txtVisit_RefSch.Text)
            Me.txtFA_TargetApp.Text = oCC_Case.GetApplicationTarget(Me.txtVisit_ClientVisited.Text, Me.txtVisit_AmendedSch.Text, Me.ddlVisit_GT.SelectedValue.Trim, Me.ddlVisit_GT_Sim.SelectedValue.Trim)
            Me.txtFA_TargetIssue.Text = oCC_Case.GetSL21Target(Me.txtFA_ApprovalDate.Text, Me.txtFA_RevSch.Text)
            Me.txtWC_Target.Text = oCC_Case.GetCompTarget(Me.txtFA_ApprovalDate.Text, Me.ddlVisit_GT.SelectedValue.Trim, Me.ddlVisit_GT_Sim.SelectedValue.Trim)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the applicant's address, name, surname and postcode from the client record. On any
    ''' failure these four boxes are blanked while the NIN box keeps the id passed in.
    ''' </summary>
    Private Sub BringClient(ByVal strClientID As String)
        Dim oEC_Client As CAMS_BL.EC_Client
        Dim oCC_Client As New CAMS_BL.CC_Client

        Try
            oEC_Client = oCC_Client.GetClientByID(strClientID)
            If Not oEC_Client Is Nothing Then
                With oEC_Client
                    ' Shows the id exactly as passed in; LoadCase passes it already trimmed.
                    Me.txtApplNIN.Text = strClientID
                    Me.txtApplAddress.Text = .Address.Trim
                    Me.txtApplName.Text = .Name.Trim
                    Me.txtApplSurname.Text = .Surname.Trim
                    Me.txtPostcode.Text = .Postcode.Trim
                End With
            Else
                ' A missing client is thrown so that it takes the same blanking path as a lookup
                ' error.
                Throw New Exception("No reference")
            End If
        Catch ex As Exception
            Me.txtApplAddress.Text = String.Empty
            Me.txtApplName.Text = String.Empty
            Me.txtApplSurname.Text = String.Empty
            Me.txtPostcode.Text = String.Empty
        End Try
    End Sub

    ''' <summary>
    ''' Puts one grid row back into the editor. nIndex picks the grid row for the dates, while the
    ''' contractor comes from hdCEItemID, so the two must refer to the same estimate.
    ''' </summary>
    Private Sub ShowCoEstimate(ByVal nIndex As Int32)
        Try
            ' A non-numeric or empty hdCEItemID fails here and falls into the catch, which clears
            ' the editor.
            Dim nIDX As Int32 = Convert.ToInt32(hdCEItemID.Value)

            Util.SelectValueFromDropDown(ddlEst_Contractor, nIDX.ToString)
            ' The DataGrid renders an empty cell as "&nbsp;", so it is turned back into an empty
            ' string. Cells 3 and 4 are the requested and received dates, one position past the
            ' table columns.
            Me.txtEst_Req.Text = IIf(dgCoEstimates.Items(nIndex).Cells(3).Text = "&nbsp;", "", dgCoEstimates.Items(nIndex).Cells(3).Text)
            Me.txtEst_Rec.Text = IIf(dgCoEstimates.Items(nIndex).Cells(4).Text = "&nbsp;", "", dgCoEstimates.Items(nIndex).Cells(4).Text)
        Catch ex As Exception
            ' Also reached when nIndex is outside the grid's rows.
            Util.SelectValueFromDropDown(ddlEst_Contractor, String.Empty)
            Me.txtEst_Req.Text = String.Empty
            Me.txtEst_Rec.Text = String.Empty
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from its own rendered cells and resets every row's NEWESTIMATE flag from
    ''' the approval date.
    ''' </summary>
    Private Sub RefreshCoEstimatesList()
        Dim drCoEstimate As DataRow
        Dim dtCoEstimates As DataTable

        dtCoEstimates = New DataTable("COESTIMATES")
        dtCoEstimates.Columns.Add("CONTRACTORID")
        dtCoEstimates.Columns.Add("COMPANYNAME")
        dtCoEstimates.Columns.Add("DATEREQ")
        dtCoEstimates.Columns.Add("DATEREC")
        dtCoEstimates.Columns.Add("NEWESTIMATE")
        Dim nIndex As Int32
        For nIndex = 0 To dgCoEstimates.Items.Count - 1
            Try
                drCoEstimate = dtCoEstimates.NewRow()
                ' Rows whose contractor cell is not a number fail here and are dropped by the
                ' empty catch. So a rebuild removes blank placeholder rows, and the grid can come
                ' back with no rows.
                drCoEstimate("CONTRACTORID") = Convert.ToInt32(dgCoEstimates.Items(nIndex).Cells(1).Text)
                drCoEstimate("COMPANYNAME") = dgCoEstimates.Items(nIndex).Cells(2).Text
                drCoEstimate("DATEREQ") = dgCoEstimates.Items(nIndex).Cells(3).Text
                drCoEstimate("DATEREC") = dgCoEstimates.Items(nIndex).Cells(4).Text
                drCoEstimate("NEWESTIMATE") = dgCoEstimates.Items(nIndex).Cells(5).Text
                ' The flag copied from cell 5 is always overwritten. With any approval date
                ' entered, every row becomes "Y"; with the box blank, every row becomes "N".
                If Not Me.txtFA_ApprovalDate.Text.Trim.Equals(String.Empty) Then
                    drCoEstimate("NEWESTIMATE") = "Y"
                Else
                    drCoEstimate("NEWESTIMATE") = "N"
                End If
                dtCoEstimates.Rows.Add(drCoEstimate)
            Catch ex As Exception
            End Try
        Next
        dgCoEstimates.DataSource = dtCoEstimates.DefaultView
        dgCoEstimates.DataBind()
    End Sub

    ''' <summary>
    ''' Clears the hidden fields that pass the pending grid action and the chosen item between
    ''' posts, so the next post does not repeat the last action.
    ''' </summary>
    Private Sub CleanHidden()
        hdEvent.Value = String.Empty
        hdCEItemID.Value = String.Empty
        hdRowId.Value = String.Empty
    End Sub

    ''' <summary>
    ''' Binds four empty rows so the grid shows a blank layout when there are no estimates, and
    ''' hides column 0 for those rows.
    ''' </summary>
    Private Sub InitialValuesCoEstimates()
        Dim drCoEstimate As DataRow
        Dim dtCoEstimates As DataTable

        dtCoEstimates = New DataTable("COESTIMATES")
        dtCoEstimates.Columns.Add("CONTRACTORID")
        dtCoEstimates.Columns.Add("COMPANYNAME")
        dtCoEstimates.Columns.Add("DATEREQ")
        dtCoEstimates.Columns.Add("DATEREC")
        dtCoEstimates.Columns.Add("NEWESTIMATE")
        Dim nIndex As Int32
        For nIndex = 0 To 3
            drCoEstimate = dtCoEstimates.NewRow()
            drCoEstimate("CONTRACTORID") = String.Empty
            drCoEstimate("COMPANYNAME") = String.Empty
            drCoEstimate("DATEREQ") = String.Empty
            drCoEstimate("DATEREC") = String.Empty
            drCoEstimate("NEWESTIMATE") = String.Empty
            dtCoEstimates.Rows.Add(drCoEstimate)
        Next
        ' AddCoEstimate turns this column back on once a real estimate is added.
        dgCoEstimates.Columns(0).Visible = False

        dgCoEstimates.DataSource = dtCoEstimates.DefaultView
        dgCoEstimates.DataBind()
    End Sub


#End Region


#Region "Coestimates List Actions"

    ''' <summary>
    ''' Adds the estimate in the editor to the grid. It needs both a contractor and a requested
    ''' date; without either, it only clears the hidden fields and leaves the editor as it is.
    ''' </summary>
    Private Sub AddCoEstimate()
        If ddlEst_Contractor.SelectedValue.Equals(String.Empty) OrElse Me.txtEst_Req.Text.Equals(String.Empty) Then
            CleanHidden()
            Exit Sub
        End If
        Dim drCoEstimate As DataRow
        Dim dtCoEstimates As DataTable
        Dim dcPrimaryKey(0) As DataColumn
        Dim CEContractorID As Int32

        ' CONTRACTORID is made the primary key so the rebuilt table refuses two rows for one
        ' contractor and Rows.Find can look up the new one.
        dtCoEstimates = New DataTable("COESTIMATES")
        dtCoEstimates.Columns.Add("CONTRACTORID")
        dtCoEstimates.Columns.Add("COMPANYNAME")
        dtCoEstimates.Columns.Add("DATEREQ")
        dtCoEstimates.Columns.Add("DATEREC")
        dtCoEstimates.Columns.Add("NEWESTIMATE")
        dcPrimaryKey(0) = dtCoEstimates.Columns("CONTRACTORID")
        dtCoEstimates.PrimaryKey = dcPrimaryKey
        Dim nIndex As Int32
        For nIndex = 0 To dgCoEstimates.Items.Count - 1
            ' Placeholder rows fail the integer conversion, and a repeated contractor fails the
            ' key constraint on Rows.Add; both are skipped by the empty catch.
            Try
                CEContractorID = Convert.ToInt32(dgCoEstimates.Items(nIndex).Cells(1).Text)
                drCoEstimate = dtCoEstimates.NewRow
                drCoEstimate("CONTRACTORID") = CEContractorID
                drCoEstimate("COMPANYNAME") = dgCoEstimates.Items(nIndex).Cells(2).Text
                drCoEstimate("DATEREQ") = dgCoEstimates.Items(nIndex).Cells(3).Text
                drCoEstimate("DATEREC") = dgCoEstimates.Items(nIndex).Cells(4).Text
                drCoEstimate("NEWESTIMATE") = dgCoEstimates.Items(nIndex).Cells(5).Text

                dtCoEstimates.Rows.Add(drCoEstimate)


            Catch ex As Exception
            End Try
        Next

        ' Repeats the check made on entry, so at this point it always passes.
        If Not Me.ddlEst_Contractor.SelectedValue.Equals(String.Empty) And Not Me.txtEst_Req.Text.Equals(String.Empty) Then
            ' Example: with contractors 12 and 15 listed, choosing 15 finds the row and exits. The
            ' grid is not rebound, and the editor and hidden fields keep their values.
            If Not dtCoEstimates.Rows.Find(Me.ddlEst_Contractor.SelectedValue) Is Nothing Then
                'duplicate key!!!
                Exit Sub
            End If

            drCoEstimate = dtCoEstimates.NewRow
            drCoEstimate("CONTRACTORID") = Me.ddlEst_Contractor.SelectedValue
            drCoEstimate("COMPANYNAME") = Me.ddlEst_Contractor.SelectedItem.Text
            drCoEstimate("DATEREQ") = Me.txtEst_Req.Text
            drCoEstimate("DATEREC") = Me.txtEst_Rec.Text
            ' A new estimate is flagged "Y" when an approval date is filled in and "N" otherwise,
            ' as in RefreshCoEstimatesList.
            If Not Me.txtFA_ApprovalDate.Text.Trim.Equals(String.Empty) Then
                drCoEstimate("NEWESTIMATE") = "Y"
            Else
                drCoEstimate("NEWESTIMATE") = "N"
            End If
            dtCoEstimates.Rows.Add(drCoEstimate)
        End If

        ' Shows column 0 again, which InitialValuesCoEstimates hides for the placeholder rows.
        dgCoEstimates.Columns(0).Visible = True
        dgCoEstimates.DataSource = dtCoEstimates.DefaultView
        dgCoEstimates.DataBind()

        ' The editor and hidden fields are cleared only after a successful add, ready for the next
        ' entry.
        Util.SelectValueFromDropDown(ddlEst_Contractor, String.Empty)
        Me.txtEst_Rec.Text = String.Empty
        Me.txtEst_Req.Text = String.Empty
        CleanHidden()
    End Sub

    ''' <summary>
    ''' Removes the grid row named by hdRowId. hdCEItemID must hold a number, or the editor is
    ''' cleared and nothing is deleted.
    ''' </summary>
    Private Sub DeleteCoEstimate()
        Dim nSelectedCE As Int32
        Try
            ' The parsed value only acts as a gate here; a non-numeric item id takes the early
            ' exit.
            nSelectedCE = Convert.ToInt32(hdCEItemID.Value)
        Catch ex As Exception
            Util.SelectValueFromDropDown(ddlEst_Contractor, String.Empty)
            Me.txtEst_Rec.Text = String.Empty
            Me.txtEst_Req.Text = String.Empty
            CleanHidden()
            Exit Sub
        End Try

        Dim drCoEstimate As DataRow
        Dim dtCoEstimates As DataTable

        ' Without a row id nothing is removed, but the editor and hidden fields are still cleared
        ' below.
        If Not hdRowId.Value.Equals(String.Empty) Then
            dtCoEstimates = New DataTable("COESTIMATES")
            dtCoEstimates.Columns.Add("CONTRACTORID")
            dtCoEstimates.Columns.Add("COMPANYNAME")
            dtCoEstimates.Columns.Add("DATEREQ")
            dtCoEstimates.Columns.Add("DATEREC")
            dtCoEstimates.Columns.Add("NEWESTIMATE")
            Dim nIndex As Int32
            For nIndex = 0 To dgCoEstimates.Items.Count - 1
                ' Only cells that are exactly empty are skipped. Deleting by position below
                ' matches the grid's row numbers only when no row was skipped.
                If Not dgCoEstimates.Items(nIndex).Cells(1).Text.Equals(String.Empty) Then
                    drCoEstimate = dtCoEstimates.NewRow()
                    drCoEstimate("CONTRACTORID") = dgCoEstimates.Items(nIndex).Cells(1).Text
                    drCoEstimate("COMPANYNAME") = dgCoEstimates.Items(nIndex).Cells(2).Text
                    drCoEstimate("DATEREQ") = dgCoEstimates.Items(nIndex).Cells(3).Text
                    drCoEstimate("DATEREC") = dgCoEstimates.Items(nIndex).Cells(4).Text
                    drCoEstimate("NEWESTIMATE") = dgCoEstimates.Items(nIndex).Cells(5).Text
                    dtCoEstimates.Rows.Add(drCoEstimate)
                End If
            Next
            ' hdRowId holds the zero-based row position as text and is converted to an integer
            ' index here; a value past the last row throws and is not caught.
            dtCoEstimates.Rows(hdRowId.Value).Delete()
            ' AcceptChanges removes the deleted row for good, so it is not bound again as a
            ' deleted row.
            dtCoEstimates.AcceptChanges()
            dgCoEstimates.DataSource = dtCoEstimates.DefaultView
            dgCoEstimates.DataBind()
            ' If the contractor chosen for SL21 no longer has an estimate, that choice is cleared.
            ' Example: SL21 set to 15 and 15's row deleted, so Select returns no rows and the
            ' drop-down is reset.
            If dtCoEstimates.Select("CONTRACTORID='" & Me.ddlSL21_Contractor.SelectedValue & "'").Length = 0 Then
                Util.SelectValueFromDropDown(Me.ddlSL21_Contractor, String.Empty)
            End If
        End If

        Util.SelectValueFromDropDown(ddlEst_Contractor, String.Empty)
        Me.txtEst_Rec.Text = String.Empty
        Me.txtEst_Req.Text = String.Empty
        CleanHidden()
        ' When the last estimate is removed, the four blank placeholder rows are restored so the
        ' grid keeps its layout.
        If dgCoEstimates.Items.Count = 0 Then
            InitialValuesCoEstimates()
        End If
    End Sub

#End Region

End Class
