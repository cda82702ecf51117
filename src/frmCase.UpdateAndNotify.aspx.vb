' Handles three jobs on the case page: editing the contractor-estimate grid, computing Y/N
' performance flags from target and actual dates, and emailing a notification when a case's SL21
' issue state changes. UpdateCoEstimate rebuilds a table from the grid's rendered cells,
' overwrites the row selected by hdRowId with the edit controls, and rebinds the grid.
' AssignCoEstimate copies the chosen contractor id into the SL21 contractor dropdown. Both then
' reset the estimate edit controls and call CleanHidden. SendNotification decides whether a change
' warrants an email and who receives it, and PrepareNotification builds the recipient list and
' sends it.
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Globalization
Imports CAMS_ADMIN
Imports CAMS_BL
Imports System.Web.UI.HtmlControls
Imports PACNET.WebControls

Partial Public Class frmCase
    Inherits CAMSBasePage

#Region " UpdateItemFromControl "

    ''' <summary>
    ''' Saves the estimate edit controls back into the grid row whose position is held in hdRowId.
    ''' </summary>
    Private Sub UpdateCoEstimate()
        Dim ind As Integer
        Dim drv As DataRow
        Dim dtCoEstimate As DataTable

        ' The parse is only a guard: if hdCEItemID is not an integer, the edit controls are
        ' cleared and nothing is saved.
        Try
            ind = Convert.ToInt32(Me.hdCEItemID.Value)
        Catch ex As Exception
            Util.SelectValueFromDropDown(Me.ddlEst_Contractor, String.Empty)
            Me.txtEst_Rec.Text = String.Empty
            Me.txtEst_Req.Text = String.Empty
            Me.CleanHidden()
            Return
        End Try

        ' Contractor and requested date are required. On failure, only hdEvent is cleared, so the
        ' user's partial input stays in the controls.
        If Me.ddlEst_Contractor.SelectedValue.Equals(String.Empty) OrElse Me.txtEst_Req.Text.Equals(String.Empty) Then
            Me.hdEvent.Value = String.Empty
            Return
        End If


        If Not Me.hdRowId.Value.Equals(String.Empty) Then

            ' The grid is rebuilt from its rendered cell text, with cells 1 to 5 mapped to the
            ' five columns below.
            dtCoEstimate = New DataTable("COESTIMATES")

            dtCoEstimate.Columns.Add("CONTRACTORID")
            dtCoEstimate.Columns.Add("COMPANYNAME")
            dtCoEstimate.Columns.Add("DATEREQ")
            dtCoEstimate.Columns.Add("DATEREC")
            dtCoEstimate.Columns.Add("NEWESTIMATE")

            Dim i As Integer
            For i = 0 To Me.dgCoEstimates.Items.Count - 1
                Try

                    ' Rows with an empty cell 1 are skipped, and a non-integer cell 1 throws into
                    ' the empty catch. hdRowId indexes the rebuilt table, so a skipped row shifts
                    ' later positions. For example, if grid row 1 is blank, table row 1 holds grid
                    ' row 2.
                    If Not Me.dgCoEstimates.Items(i).Cells(1).Text.Equals(String.Empty) Then
                        drv = dtCoEstimate.NewRow()

                        drv("CONTRACTORID") = Convert.ToInt32(Me.dgCoEstimates.Items(i).Cells(1).Text)
                        drv("COMPANYNAME") = Me.dgCoEstimates.Items(i).Cells(2).Text
                        drv("DATEREQ") = Me.dgCoEstimates.Items(i).Cells(3).Text
                        drv("DATEREC") = Me.dgCoEstimates.Items(i).Cells(4).Text
                        drv("NEWESTIMATE") = Me.dgCoEstimates.Items(i).Cells(5).Text

                        dtCoEstimate.Rows.Add(drv)
                    End If

                Catch ex As Exception

                End Try
            Next

            ' A non-numeric or out-of-range hdRowId throws here and is swallowed. The table is
            ' still rebound unchanged below.
            Try
                dtCoEstimate.Rows(CInt(Me.hdRowId.Value)).Item("CONTRACTORID") = Me.ddlEst_Contractor.SelectedValue
                dtCoEstimate.Rows(CInt(Me.hdRowId.Value)).Item("COMPANYNAME") = Me.ddlEst_Contractor.SelectedItem.Text
                dtCoEstimate.Rows(CInt(Me.hdRowId.Value)).Item("DATEREQ") = Me.txtEst_Req.Text
                dtCoEstimate.Rows(CInt(Me.hdRowId.Value)).Item("DATEREC") = Me.txtEst_Rec.Text
                ' The flag depends on the case-level txtFA_ApprovalDate, not on anything in the
                ' edited row.
                If Not txtFA_ApprovalDate.Text.Trim.Equals(String.Empty) Then
                    dtCoEstimate.Rows(CInt(Me.hdRowId.Value)).Item("NEWESTIMATE") = "Y"
                Else
                    dtCoEstimate.Rows(CInt(Me.hdRowId.Value)).Item("NEWESTIMATE") = "N"
                End If
                ' Commits the edits so the rows bind as unchanged data.
                dtCoEstimate.AcceptChanges()
            Catch ex As Exception

            End Try

            Me.dgCoEstimates.DataSource = dtCoEstimate.DefaultView
            Me.dgCoEstimates.DataBind()

        End If

        Util.SelectValueFromDropDown(Me.ddlEst_Contractor, String.Empty)
        Me.txtEst_Rec.Text = String.Empty
        Me.txtEst_Req.Text = String.Empty
        Me.CleanHidden()


    End Sub

    ''' <summary>
    ''' Selects the contractor held in hdCEItemID in the SL21 dropdown, refreshes the estimates
    ''' list, and then resets the estimate edit controls.
    ''' </summary>
    Private Sub AssignCoEstimate()
        Dim ind As Integer
        Try
            ind = Convert.ToInt32(Me.hdCEItemID.Value)
        Catch ex As Exception
            Util.SelectValueFromDropDown(Me.ddlEst_Contractor, String.Empty)
            Me.txtEst_Rec.Text = String.Empty
            Me.txtEst_Req.Text = String.Empty
            Me.CleanHidden()
            Return
        End Try

        ' Convert.ToInt32 throws on an empty string, so when this point is reached from text, the
        ' value is already non-empty.
        If Not Me.hdCEItemID.Value.Equals(String.Empty) Then
            Util.SelectValueFromDropDown(Me.ddlSL21_Contractor, Me.hdCEItemID.Value)
        End If

        RefreshCoEstimatesList()

        Util.SelectValueFromDropDown(Me.ddlEst_Contractor, String.Empty)
        Me.txtEst_Rec.Text = String.Empty
        Me.txtEst_Req.Text = String.Empty
        Me.CleanHidden()

    End Sub

    ''' <summary>
    ''' Sets three flags from three target/actual date pairs, each in its own Try so one bad date
    ''' does not affect the others. With no target, the flag is empty. With a target but no actual,
    ''' it is "N" once today reaches the target and empty before that. With an actual, it is "Y"
    ''' when the actual is on or before the target, otherwise "N". For example, target 10th and
    ''' visited 12th gives "N".
    ''' </summary>
    Private Sub SetPerfomanceMeasure()

        Dim dtFirstVisitDueDate As DateTime
        Dim dtAmendedDueDate As DateTime
        Dim dtCompDueDate As DateTime

        Try
            If Me.txtVisit_VisitTarget.Text.Trim.Equals(String.Empty) = True Then
                Me.txtPMFirst.Text = String.Empty
            Else
                If Me.txtVisit_ClientVisited.Text.Trim.Equals(String.Empty) = True Then
                    ' Today is formatted with strDateFormat and reparsed with myDTFI, the same
                    ' pattern used for the entered dates.
                    dtFirstVisitDueDate = DateTime.Parse(DateTime.Today.ToString(strDateFormat), myDTFI)
                    dtCompDueDate = DateTime.Parse(Me.txtVisit_VisitTarget.Text, myDTFI)
                    ' With >=, the target day itself counts as missed while the step is still
                    ' pending. A completed step on the target day counts as met (<= below).
                    If dtFirstVisitDueDate >= dtCompDueDate Then
                        Me.txtPMFirst.Text = "N"
                    Else
                        Me.txtPMFirst.Text = String.Empty
                    End If
                Else
                    dtFirstVisitDueDate = DateTime.Parse(Me.txtVisit_ClientVisited.Text, myDTFI)
                    dtCompDueDate = DateTime.Parse(Me.txtVisit_VisitTarget.Text, myDTFI)
                    If dtFirstVisitDueDate <= dtCompDueDate Then
                        Me.txtPMFirst.Text = "Y"
                    Else
                        Me.txtPMFirst.Text = "N"
                    End If
                End If
            End If
        Catch ex As Exception
            Me.txtPMFirst.Text = String.Empty
        Finally
        End Try
        ' Same rule for the approval date against its target.
        Try
            If Me.txtFA_TargetApp.Text.Trim.Equals(String.Empty) = True Then
                Me.txtPMAmended.Text = String.Empty
            Else
                If Me.txtFA_AppDate.Text.Trim.Equals(String.Empty) = True Then
                    dtAmendedDueDate = DateTime.Parse(DateTime.Today.ToString(strDateFormat), myDTFI)
                    dtCompDueDate = DateTime.Parse(Me.txtFA_TargetApp.Text, myDTFI)
                    If dtAmendedDueDate >= dtCompDueDate Then
                        Me.txtPMAmended.Text = "N"
                    Else
                        Me.txtPMAmended.Text = String.Empty
                    End If
                Else
                    dtAmendedDueDate = DateTime.Parse(Me.txtFA_AppDate.Text, myDTFI)
                    dtCompDueDate = DateTime.Parse(Me.txtFA_TargetApp.Text, myDTFI)
                    If dtAmendedDueDate <= dtCompDueDate Then
                        Me.txtPMAmended.Text = "Y"
                    Else
                        Me.txtPMAmended.Text = "N"
                    End If
                End If
            End If
        Catch ex As Exception
            Me.txtPMAmended.Text = String.Empty
        Finally

        End Try

        ' Same rule for the completion or payment date against the works target.
        Try
            If Me.txtWC_Target.Text.Trim.Equals(String.Empty) = True Then
                Me.txtPMComp.Text = String.Empty
            Else
                If Me.txtWC_CompPaid.Text.Trim.Equals(String.Empty) = True Then
                    dtCompDueDate = DateTime.Parse(DateTime.Today.ToString(strDateFormat), myDTFI)
                    Dim dtCompTargetDate As DateTime = DateTime.Parse(Me.txtWC_Target.Text, myDTFI)
                    If dtCompDueDate >= dtCompTargetDate Then
                        Me.txtPMComp.Text = "N"
                    Else
                        Me.txtPMComp.Text = String.Empty
                    End If
                Else
                    dtCompDueDate = DateTime.Parse(Me.txtWC_CompPaid.Text, myDTFI)
                    Dim dtCompTargetDate As DateTime = DateTime.Parse(Me.txtWC_Target.Text, myDTFI)
                    If dtCompDueDate <= dtCompTargetDate Then
                        Me.txtPMComp.Text = "Y"
                    Else
                        Me.txtPMComp.Text = "N"
                    End If
                End If
            End If
        Catch ex As Exception
            Me.txtPMComp.Text = String.Empty
        Finally
        End Try
    End Sub

#End Region

#Region " SendNotification "
    ''' <summary>
    ''' Emails the other party when the SL21 issue value on the saved case differs from the one held
    ''' in hdFA_Issued.
    ''' </summary>
    Private Sub SendNotification(ByVal prmCase As EC_Case)
        Dim objECUser As EC_User = GetUserFromSession()
        Dim intHAID As Integer = 0
        Dim intTAID As Integer = 0

        If Not prmCase.HA.Equals(String.Empty) Then
            ' Both HA and TA must be set. A non-numeric value throws here and is not caught in
            ' this method.
            intHAID = Convert.ToInt32(prmCase.HA)
        Else
            Exit Sub
        End If
        If Not prmCase.TA.Equals(String.Empty) Then
            intTAID = Convert.ToInt32(prmCase.TA)
        Else
            Exit Sub
        End If


        If Not prmCase.AppSL21.Trim.Equals(Me.hdFA_Issued.Value.Trim) Then
            If objECUser IsNot Nothing Then
                ' Setting the SL21 value (by HA or AO) notifies the TA user. Clearing it (by TA or
                ' AO) sends CaseUnlocked to the HA user. Other groups trigger nothing.
                If Not prmCase.AppSL21.Trim.Equals(String.Empty) And (objECUser.AccessGroup = "HA" Or objECUser.AccessGroup = "AO") Then
                    PrepareNotification(NotificationType.SL21Issued, intTAID)
                ElseIf prmCase.AppSL21.Trim.Equals(String.Empty) And (objECUser.AccessGroup = "TA" Or objECUser.AccessGroup = "AO") Then
                    PrepareNotification(NotificationType.CaseUnlocked, intHAID)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the recipient list with every manager from GetManagersToNotify as Cc and the given
    ''' user appended last as To. It then sends the notification with the case id and applicant NIN.
    ''' </summary>
    Private Sub PrepareNotification(ByVal prmNotifType As NotificationType, ByVal prmUserId As Integer)
        Dim arrTo() As Recipient
        Dim objManagers As DataSet
        Dim objSysAdmin As New CAMS_ADMIN.CC_User
        objManagers = objSysAdmin.GetManagersToNotify
        Dim objECUserTo As CAMS_ADMIN.EC_User

        Dim objNotification As New Notification(Me.txtCaseId.Text.Trim, Me.txtApplNIN.Text.Trim)

        If objManagers IsNot Nothing Then

            Dim i As Integer
            For i = 0 To objManagers.Tables(0).Rows.Count - 1
                ' The array grows by one element per manager row.
                ReDim Preserve arrTo(i)
                arrTo(i) = New Recipient
                arrTo(i).Email = CType(objManagers.Tables(0).Rows(i).Item("EMAIL"), String)
                arrTo(i).SendAs = SendType.SEND_Cc
            Next
        End If

        Dim strToEmail As String
        ' If the user is not found, strToEmail stays Nothing and the To recipient gets no address.
        objECUserTo = objSysAdmin.GetUserByID(prmUserId)

        If objECUserTo IsNot Nothing Then
            strToEmail = objECUserTo.Email
        End If


        ' With no managers, the To recipient is the only entry.
        If arrTo Is Nothing OrElse arrTo.Length = 0 Then
            ReDim Preserve arrTo(0)
            arrTo(0) = New Recipient
            arrTo(0).Email = strToEmail
            arrTo(0).SendAs = SendType.SEND_To
        Else
            ' ReDim to the current Length adds one slot. For example, three managers at indices 0
            ' to 2 become four elements, and the To recipient takes index 3.
            ReDim Preserve arrTo(arrTo.Length)
            arrTo(arrTo.GetUpperBound(0)) = New Recipient
            arrTo(arrTo.GetUpperBound(0)).Email = strToEmail
            arrTo(arrTo.GetUpperBound(0)).SendAs = SendType.SEND_To
        End If
        objNotification.Recipients = arrTo
        objNotification.Notification_Type = prmNotifType

        ' Send failures are swallowed, so the caller continues as if the notification succeeded.
        Try
            objNotification.ProcessNotification()
        Catch ex As Exception

        End Try
    End Sub

#End Region
End Class
