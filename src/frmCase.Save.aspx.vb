' Builds and persists the case record edited on this multi-tab form, and keeps the Visit-tab
' reference numbers and the estimates grid in step with the user's choices. Save reads the hidden
' action code and routes to Insert, Update or Delete. Each of those first calls SetProperties,
' which copies every tab's controls into one case entity, calls SetCoEstimates for the estimates
' grid and stamps the comments with the session user. Hidden fields carry state between postbacks:
' the previous status and completion paid date drive the status and comment rules, the grant
' office prefix seeds the reference numbers, and the selected grid row's ID is kept for the page.
' Insert, Update and Delete each end with a redirect to the message page carrying a success or
' failure key.
Imports CAMS_BL
Imports CAMS_ADMIN

Partial Public Class frmCase
	Inherits CAMSBasePage

#Region "Page Components"

#End Region

#Region "Visit Tab"
#End Region

#Region "Architect Tab"
#End Region

#Region "DR Tab"

#End Region

#Region "FA Tab"
#End Region

#Region "SL21"
#End Region

#Region "WC Tab"
#End Region

#Region "Comm Tab"
#End Region

#Region "Page Routines"
    ''' <summary>
    ''' The prefix is the digits of the chosen grant office's postcode followed by a hyphen. It is
    ''' an empty string when no office is selected, when no office is found or when the lookup
    ''' throws, and just "-" when the postcode is not exactly seven characters long.
    ''' </summary>
    Private Function GetGOPrefix() As String
        ' **************************************************************************
        '	Input: 	none
        '	Output:	string
        '	Purpose:	Format the GrantOffice postcode with required format.
        ' **************************************************************************
        Dim sResult As String = ""
        If ddlVisit_GO.SelectedValue.Equals(String.Empty) Then
            sResult = ""
        Else
            Dim oBL_GO As New CC_GrantOffice
            Dim oEC_GO As EC_GrantOffice
            Try
                oEC_GO = oBL_GO.GetGrantOfficeByID(ddlVisit_GO.SelectedValue.Trim)
                If Not oEC_GO Is Nothing Then
                    'Extract Postode 
                    Dim j As Integer
                    Dim iNumber As Integer
                    Dim sPCode As String
                    ' Mid is one-based, so the j = 0 pass throws and is swallowed, and passes 1 to
                    ' Length visit each character. Any character that Convert.ToInt32 rejects,
                    ' such as a letter or space, also throws and is skipped, so only digits are
                    ' kept, in order. Example: the seven-character postcode "AB1 2CD" yields "12",
                    ' giving the prefix "12-". A six-character postcode yields "-" whatever digits
                    ' it holds.
                    For j = 0 To oEC_GO.Postcode.Length
                        Try
                            iNumber = Convert.ToInt32(Mid(oEC_GO.Postcode, j, 1))
                            sPCode = sPCode & Mid(oEC_GO.Postcode, j, 1)
                        Catch
                        End Try
                    Next
                    ' **** END
                    sResult = IIf(oEC_GO.Postcode.Length = 7, sPCode, String.Empty) & "-"
                End If
            Catch ex As Exception
                ' Any failure here, including a postcode that is Nothing, makes the prefix empty
                ' rather than "-".
                sResult = ""
            End Try
        End If
        Return sResult
    End Function

    ''' <summary>
    ''' Recomputes the prefix whenever the grant office changes and keeps it in hdVisit_GOPrefix.
    ''' The reference number boxes are overwritten with just the prefix, so any text typed after an
    ''' earlier prefix is lost.
    ''' </summary>
    Private Sub ddlVisit_GO_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlVisit_GO.SelectedIndexChanged
        hdVisit_GOPrefix.Value = GetGOPrefix()
        If Not ddlVisit_GT.SelectedValue.Trim.Equals(String.Empty) Then
            txtVisit_RefNum.Text = hdVisit_GOPrefix.Value
        End If
        ' The simultaneous reference number is reset only when the simultaneous box is ticked and
        ' its own grant type has a value.
        If chkVisit_Sim.Checked Then
            If Not ddlVisit_GT_Sim.SelectedValue.Trim.Equals(String.Empty) Then
                txtVisit_RefNum_Sim.Text = hdVisit_GOPrefix.Value
            End If
        End If
    End Sub

    Private Sub dgCoEstimates_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgCoEstimates.ItemDataBound
        If e.Item.ItemType <> System.Web.UI.WebControls.ListItemType.Header Then
            ' Every row except the header, including any footer, gets raw HTML in its first cell:
            ' a view icon whose click calls the client-side fnSelRow with that row's ItemIndex.
            e.Item.Cells(0).Text = "<a href=""" & "#" & """ onclick=""" & "fnSelRow(" & e.Item.ItemIndex.ToString & ")" & """><img src=""" & "../images/view.gif" & """ border=" & "0" & "></a>"
        End If
    End Sub

	Private Sub SelectRow(ByVal rowID As Integer)
		' **************************************************************************
		'	Input: 	rowID
		'	Output:	none
		'	Purpose:	Highlight the selected row of the estimates grid
		' **************************************************************************
		Try
            ' Highlights the selected Row.
			If dgCoEstimates.Items.Count > 0 Then
                ' The ID is read from the row's second cell before any styling. A rowID outside
                ' the grid throws here, and the empty Catch leaves both the hidden field and the
                ' row styles unchanged.
                hdCEItemID.Value = dgCoEstimates.Items(rowID).Cells(1).Text

                Dim x As Integer
                ' Every row is reset to its even/odd style first, so that after repeated
                ' selections only one row is marked as selected.
                For x = 0 To dgCoEstimates.Items.Count - 1
                    If x Mod 2 = 0 Then
                        dgCoEstimates.Items(x).CssClass = "PAGE_GRID_ITEM"
                    Else
                        dgCoEstimates.Items(x).CssClass = "PAGE_GRID_ALTERNATING"
                    End If
                Next
                dgCoEstimates.Items(rowID).CssClass = "PAGE_GRID_ITEM_SELECTED"
			End If
		Catch
		End Try
	End Sub

	Private Sub Save()
		' **************************************************************************
		'	Input: 	None
		'	Output:	None
		'	Purpose:	Handle the save operation
		' **************************************************************************
		If hdAction.Value.Equals("I") Then
			' Insert a new record
			Insert()
		ElseIf hdAction.Value.Equals("U") Then
			' Update a record
			Update()
		ElseIf hdAction.Value.Equals("D") Then
			' Delete a record
			Delete()
		End If
		' hdEvent is cleared after any action code, including one that matches none of "I", "U" or
		' "D" and so saves nothing.
		hdEvent.Value = String.Empty
	End Sub

	Private Sub Insert()
		' **************************************************************************
		' Handles the INSERT mode..
		' **************************************************************************
		Dim oBL_Case As New CC_Case
		Dim oEC_Case As EC_Case
		Dim lMessage As String

        oEC_Case = SetProperties()
        If Not oEC_Case Is Nothing Then
            If oBL_Case.SaveCase(oEC_Case, "M", lMessage) Then
                ' On success the message page gets a query suffix with action=u and the entity's
                ' CaseID, read after SaveCase returns.
                RedirectToMsgPage("INS_SUCCESS", "&action=u&caseid=" + oEC_Case.CaseID)
            Else
                RedirectToMsgPage("INS_NOSUCCESS", "")
            End If
        End If
	End Sub

	Private Sub Update()
		' **************************************************************************
		' Handles the UPDATE mode..
		' **************************************************************************
		Dim oBL_Case As New CC_Case
		Dim oEC_Case As EC_Case
		Dim lMessage As String

		oEC_Case = SetProperties()
		If Not oEC_Case Is Nothing Then
			If oBL_Case.UpdateCase(oEC_Case, "M", lMessage) Then
                ' The notification is sent only after UpdateCase reports success, and before the
                ' redirect. A failed update sends nothing.
                SendNotification(oEC_Case)
                RedirectToMsgPage("UPD_SUCCESS", "&action=u&caseid=" + oEC_Case.CaseID)
			Else
				RedirectToMsgPage("UPD_NOSUCCESS", "")
			End If
		End If
	End Sub

	Private Sub Delete()
		' **************************************************************************
		' Handles the DELETE mode..
		' **************************************************************************
		Dim oBL_Case As New CC_Case
		Dim oEC_Case As EC_Case
		Dim lMessage As String

		oEC_Case = SetProperties()
		If Not oEC_Case Is Nothing Then
			' DeleteCase takes no mode argument, unlike save and update, but the whole entity is
			' still built from the form. On success the message page is pointed home rather than
			' back at the case.
			If oBL_Case.DeleteCase(oEC_Case, lMessage) Then
                RedirectToMsgPage("DEL_SUCCESS", "&goto=home")
			Else
				RedirectToMsgPage("DEL_NOSUCCESS", "")
			End If
		End If
	End Sub

	Private Function SetProperties() As EC_Case
		' **************************************************************************
		' Build the case entity from the page controls.
		' **************************************************************************
		Dim oEC_Case As New EC_Case
		Dim oEC_User As EC_User

		' The session user is read once. When it is Nothing, Comments, AddedBy and ChangedBy are
		' never set, so a new comment typed on the Comm tab is not carried on the entity.
		oEC_User = GetUserFromSession()

		With oEC_Case
			.CaseID = txtCaseId.Text.Trim
			.ApplIDN = txtApplNIN.Text.Trim.ToUpper

            ' If the completion paid date is entered, close the case unless it is being cancelled.
            If Not txtWC_CompPaid.Text.Trim.Equals(String.Empty) And Not ddlStatus.SelectedValue.Equals("CA") Then
                ' Example: a completion paid date is present and the dropdown shows "A", so "CL"
                ' is saved. With the dropdown on "CA" the date is ignored and the case stays
                ' cancelled.
                .Status = "CL"
            Else
                ' If the user eliminates the completion paid date then set the case to normal unless the case is being cancelled.
                If txtWC_CompPaid.Text.Trim.Equals(String.Empty) And Not hdWC_CompPaid.Value.Trim.Equals(String.Empty) And Not ddlStatus.SelectedValue.Equals("CA") Then
                    ' This applies only when the box is now empty but the hidden field holds a
                    ' previous completion date. For example, with that date cleared and the
                    ' dropdown on "CL", the status saved is "N".
                    .Status = "N"
                Else
                    ' Otherwise the dropdown wins, including when neither completion date field
                    ' has a value.
                    .Status = ddlStatus.SelectedValue.Trim
                End If
            End If

			.ReasonId = ddlReason.SelectedValue
			.Stage = txtStage.Text.Trim
			' The reminder has three states. Neither radio checked stores an empty string rather
			' than "0".
			If rbReminderOn.Checked = True Then
				.Reminder = "1"
			ElseIf rbReminderOff.Checked = True Then
				.Reminder = "0"
			Else
				.Reminder = String.Empty
			End If

			.GrantTypeId = ddlVisit_GT.SelectedValue.Trim
			.GrantOfficeId = ddlVisit_GO.SelectedValue.Trim
			.HA = ddlVisit_HA.SelectedValue.Trim
			.OGAmdSche = txtVisit_AmendedSch.Text
			.OGCContact = txtVisit_ClientContact.Text
			.OGCVisited = txtVisit_ClientVisited.Text
			.OGRefNum = txtVisit_RefNum.Text.Trim.ToUpper
			.OGRefSche = txtVisit_RefSch.Text
			.OGSGrantTypeId = ddlVisit_GT_Sim.SelectedValue
			' Checkboxes throughout map to "Y" or "N". The radio pairs use their own codes and
			' fall back to an empty string.
			If chkVisit_Sim.Checked = True Then
				.OGSimult = "Y"
			Else
				.OGSimult = "N"
			End If
			.OGSRefNum = txtVisit_RefNum_Sim.Text.Trim.ToUpper

			.ProfessionalId = ddlArch_Arch.SelectedValue
			If chkArch_BCPR.Checked = True Then
				.ArchBControl = "Y"
			Else
				.ArchBControl = "N"
			End If
			.ArchSPRec = txtArch_SPRec.Text
			.ArchSPReq = txtArch_SPReq.Text
			.ArchWDRec = txtArch_WDRec.Text
			.ArchWDReq = txtArch_WDReq.Text

			' Estimates are read from the grid rows as rendered on the page. See SetCoEstimates.
			.CoEstimates = SetCoEstimates()

			If chkDR_LndCons.Checked = True Then
				.CDLandCons = "Y"
			Else
				.CDLandCons = "N"
			End If
			.CDLandRec = txtDR_LndConsRec.Text
			.CDLandReq = txtDR_LndConsReq.Text
			If chkDR_MortCons.Checked = True Then
				.CDMortCons = "Y"
			Else
				.CDMortCons = "N"
			End If
			.CDMortRec = txtDR_MortConsRec.Text
			.CDMortReq = txtDR_MortConsReq.Text
			If chkDR_ProofTitle.Checked = True Then
				.CDProof = "Y"
			Else
				.CDProof = "N"
			End If
			.CDProofRec = txtDR_ProofRec.Text
			.CDProofReq = txtDR_ProofReq.Text

			.AppAproval = txtFA_ApprovalDate.Text
            .AppClientPortion = txtFA_PortionAmount.Text.Trim
			.AppDate = txtFA_AppDate.Text
			.AppFoldInt = txtFA_FoldInterest.Text.Trim
			' "F" or "O" comes from the money source radios, with an empty string when neither is
			' chosen. The Other description is stored either way.
			If rbFA_Fold.Checked = True Then
				.AppMoney = "F"
			ElseIf rbFA_Other.Checked = True Then
				.AppMoney = "O"
			Else
				.AppMoney = String.Empty
			End If
			.AppMoneyDesc = txtFA_Other.Text.Trim
			.AppRevSch = txtFA_RevSch.Text
			If chkFA_A.Checked = True Then
				.AppSL20A = "Y"
			Else
				.AppSL20A = "N"
			End If
			If chkFA_B.Checked = True Then
				.AppSl20B = "Y"
			Else
				.AppSl20B = "N"
			End If
			If chkFA_C.Checked = True Then
				.AppSL20C = "Y"
			Else
				.AppSL20C = "N"
			End If
			.AppSL20Rec = txtFA_SL20Rec.Text
			.AppSL20Req = txtFA_SL20Req.Text
			.AppSL21 = txtFA_Issued.Text

			.ContractorId = ddlSL21_Contractor.SelectedValue
			.TA = ddlSL21_TA.SelectedValue
			.SL21ConfAssig = txtSL21_ConfAssig.Text
			.SL21OnSite = txtSL21_OnSite.Text

			If chkWC_BuildingControl.Checked = True Then
				.WCBControl = "Y"
			Else
				.WCBControl = "N"
			End If
			If chkWC_CommCard.Checked = True Then
				.WCCommCard = "Y"
			Else
				.WCCommCard = "N"
			End If
			If chkWC_CompCard.Checked = True Then
				.WCCompCard = "Y"
			Else
				.WCCompCard = "N"
			End If
			If chkWC_HR7.Checked = True Then
				.WCHR7 = "Y"
			Else
				.WCHR7 = "N"
			End If
			If chkWC_Niceic.Checked = True Then
				.WCNICEIC = "Y"
			Else
				.WCNICEIC = "N"
			End If
			If chkWC_FinalInvoice.Checked = True Then
				.WCFinalInv = "Y"
			Else
				.WCFinalInv = "N"
			End If
			If chkWC_Other.Checked = True Then
				.WCOtherDoc = "Y"
			Else
				.WCOtherDoc = "N"
			End If
			If chkWC_SnagList.Checked = True Then
				.WCSnag = "Y"
			Else
				.WCSnag = "N"
			End If

			.WCDescDoc = txtWC_Other.Text.Trim
			.WCCOMP = txtWC_CompPaid.Text
			.WCCOS = txtWC_CompOnSite.Text
			.WCDateRec = txtWC_DateRec.Text
			.WCGrant = txtWC_Grant.Text.Trim
			.WCOverCost = txtWC_OverallCost.Text.Trim
			.WCSGrant = txtWC_SGrant.Text.Trim
			.WCSOverCost = txtWC_SOverallCost.Text.Trim

			If Not oEC_User Is Nothing Then
				' Add the current date and loggedin user id as prefix to the comments 
                Dim sCaseStatus As String
                Dim oSB As New System.Text.StringBuilder
				' The status entries compare the dropdown with hdStatus, the previous status,
				' rather than with the computed .Status. Only a move into "CA", or a move from
				' "CA" to "N", is logged.
				If ddlStatus.SelectedValue.Trim.Equals("CA") AndAlso Not hdStatus.Value.Equals("CA") Then
					' Case status changed... Add to the comments
                    sCaseStatus = ""
					' Maps the previous code to a label. A code outside this list leaves the label
					' empty, so the entry reads "from  to Cancelled".
					Select Case hdStatus.Value
						Case "N"
                            sCaseStatus = "Normal"
                        Case "A"
                            sCaseStatus = "Attention"
                        Case "IA"
                            sCaseStatus = "Immediate Attention"
                        Case "CL"
                            sCaseStatus = "Closed"
                        Case "CA"
                            sCaseStatus = "Cancelled"
                    End Select
                    ' Each entry header is the server's day/month/year without zero padding, then
                    ' the user's login, then a dashed rule.
                    oSB.Append(vbCrLf & "-- " & Now.Day & "/" & Now.Month & "/" & Now.Year & " - " & oEC_User.Login & " --------------------------")
                    oSB.Append(vbCrLf & "Status has changed from " & sCaseStatus & " to Cancelled")
                    oSB.Append(vbCrLf & vbCrLf)
                Else
                    If (hdStatus.Value.Equals("CA") And ddlStatus.SelectedValue.Trim.Equals("N")) Then
                        oSB.Append(vbCrLf & "-- " & Now.Day & "/" & Now.Month & "/" & Now.Year & " - " & oEC_User.Login & " --------------------------")
                        oSB.Append(vbCrLf & "Status has changed from Cancelled to Normal")
                        oSB.Append(vbCrLf & vbCrLf)
                    End If
                End If

                ' A new comment becomes its own stamped entry after any status entry. Example: a
                ' change from N to CA plus a new comment gives the status entry, then the comment
                ' entry, then the earlier text.
                If Not txtComm_NewComm.Text.Trim.Equals(String.Empty) Then
                    oSB.Append(vbCrLf & "-- " & Now.Day & "/" & Now.Month & "/" & Now.Year & " - " & oEC_User.Login & " --------------------------")
                    oSB.Append(vbCrLf & txtComm_NewComm.Text)
                    oSB.Append(vbCrLf & vbCrLf)
                End If
                ' The earlier comment text is appended last, as posted back from the page, so the
                ' history reads newest first and the whole history is resent on every save.
                oSB.Append(txtComm_PrevComm.Text)
                .Comments = oSB.ToString
                .AddedBy = oEC_User.Login
                .ChangedBy = oEC_User.Login

            End If
        End With

        'Return
        SetProperties = oEC_Case


    End Function

    ''' <summary>
    ''' Rebuilds the estimates array from the grid's rendered cells: cell 1 is the contractor ID,
    ''' cells 3 and 4 are the requested and received dates, and cell 5 is the estimate text. Returns
    ''' Nothing when the grid is empty or no row has an integer ID.
    ''' </summary>
    Private Function SetCoEstimates() As EC_CoEstimates()

        Dim ceID As Integer
        Dim oEC_CoEstimates As EC_CoEstimates()
        Dim ceIndex As Integer
        Dim oEC_CoEstimate As EC_CoEstimates
        Dim ceCo As Integer = dgCoEstimates.Items.Count - 1

        For ceIndex = 0 To ceCo
            Try
                ' The ID is parsed first, so a row whose second cell is not an integer throws
                ' before the array grows, and the outer empty Catch skips that row entirely.
                ceID = Convert.ToInt32(dgCoEstimates.Items(ceIndex).Cells(1).Text)

                ' Increase the array by 1
                If (oEC_CoEstimates Is Nothing) Then
                    ReDim Preserve oEC_CoEstimates(0)

                    ' Instantiate the new object
                    oEC_CoEstimates(0) = New EC_CoEstimates
                Else
                    ' The array grows by one per kept row, and ReDim Preserve keeps the earlier
                    ' entries. For example, three valid rows build the array through sizes 1, 2
                    ' and 3.
                    ReDim Preserve oEC_CoEstimates(oEC_CoEstimates.Length)

                    ' Instantiate the new object
                    oEC_CoEstimates(oEC_CoEstimates.Length - 1) = New EC_CoEstimates
                End If

                ' Get a reference to the newly created item
                oEC_CoEstimate = oEC_CoEstimates(oEC_CoEstimates.GetUpperBound(0))

                ' Assign the appropriate values
                With oEC_CoEstimate
                    .ContractorID = ceID

                    Try
                        ' Date.Parse with myDTFI only checks the text; the stored value is the
                        ' cell's original text. Text that does not parse, such as a blank cell,
                        ' becomes an empty string.
                        .DateReq = Date.Parse(dgCoEstimates.Items(ceIndex).Cells(3).Text, myDTFI)
                        .DateReq = dgCoEstimates.Items(ceIndex).Cells(3).Text
                    Catch
                        .DateReq = String.Empty
                    End Try

                    Try
                        .DateRec = Date.Parse(dgCoEstimates.Items(ceIndex).Cells(4).Text, myDTFI)
                        .DateRec = dgCoEstimates.Items(ceIndex).Cells(4).Text
                    Catch
                        .DateRec = String.Empty
                    End Try


                    ' The estimate text is copied without checks or trimming.
                    .NewEstimate = dgCoEstimates.Items(ceIndex).Cells(5).Text
                End With
            Catch
            End Try
        Next

        SetCoEstimates = oEC_CoEstimates
    End Function
#End Region

End Class
