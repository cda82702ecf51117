' Shows two editable grids of threshold values, dgGTT from GetGrantTypes and dgRS from
' GetReminders, and saves them through the business layer. Client script posts back with hdEvent
' and a row index in a hidden field. Page_Load then either copies the selected row's label values
' into the text boxes or writes the text box values back into that row's labels. The grid labels
' hold the edited values between postbacks, because the grids are only bound on first load and
' after a save. btnSave_Click reads every row's labels, sends them to CC_Reminder.Update and
' CC_GrantType.UpdateGrantType, and then rebinds both grids from stored data.
Imports CAMS_ADMIN
Imports CAMS_BL
Imports System.Text
Imports System.Web.UI.WebControls

Public Class frmReminders
    Inherits CAMSBasePage


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' txtThresholdM edits the threshold of the selected dgGTT row. txtThresholdW and txtTTTRBRT
    ''' edit the two values of the selected dgRS row.
    ''' </summary>
    Protected WithEvents txtThresholdM As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtThresholdW As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTTTRBRT As System.Web.UI.WebControls.TextBox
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
    ''' Postback event handlers such as btnSave_Click run after this method, so any label update
    ''' driven by hdEvent is already applied when a save reads the labels.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Put user code to initialize the page here
        If Not IsPostBack Then
            Dim userObj As EC_User
            userObj = GetUserFromSession()
            If Not userObj Is Nothing Then

                ' The access check runs only when a user is in session. With no user, ValidateUser
                ' below also changes nothing, so the controls keep their markup visibility.
                If HasAccessTo(GetControlID("frmReminders.aspx"), userObj.AccessGroup) = False Then
                    RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "")
                End If
            End If


            ValidateUser()
        End If

        mnuCams.CurrentGroup = Constants.MENU_SETTINGS_ID
        mnuCams.CurrentItem = Constants.MENU_SETTINGS_THRESHOLD_ID
        ' fnOnlyDigits is client script and is not shown here. It gets the same 'decNo' argument
        ' for all three boxes, which limits what can be typed but not what can be posted.
        txtThresholdM.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNo')")
        txtThresholdW.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNo')")
        txtTTTRBRT.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNo')")
        ' hdEvent selects one action per postback. Only the update events are cleared here, so a
        ' later postback does not copy the text boxes into the labels again. A select event keeps
        ' its value.
        If IsPostBack Then
            If hdEvent.Value = "selrow_GTT" Then
                SelectRow_GTT(Convert.ToInt32(hdRowId_GTT.Value))
                ShowItem_GTT(Convert.ToInt32(hdRowId_GTT.Value))
            ElseIf hdEvent.Value = "selrow_RS" Then
                SelectRow_RS(Convert.ToInt32(hdRowId_RS.Value))
                ShowItem_RS(Convert.ToInt32(hdRowId_RS.Value))
            ElseIf hdEvent.Value = "update_GTT" Then
                UpdateGridGTT()
                hdEvent.Value = ""
            ElseIf hdEvent.Value = "update_RS" Then
                UpdateGridRS()
                hdEvent.Value = ""
            End If
        Else
            ' Binding happens only on first load. On postbacks the grid rows and label texts come
            ' from the previous render, and SelectRow and UpdateGrid work on those.
            LoadDatagrids()
        End If
        If Not IsPostBack Then
            Dim strScript As New StringBuilder
            strScript.Append("<script language='Javascript'>")
            strScript.Append("var pag = window.parent.frames(0);")
            ' The script runs in the first frame of the parent window and sets its lblPath
            ' element. It is written only on the first load.
            strScript.Append("pag.document.all.lblPath.innerHTML='Settings/Thresholds Reminders'")
            strScript.Append("</script>")
            Response.Write(strScript.ToString())
        End If
    End Sub
    ''' <summary>
    ''' Shows the editing controls, the save button and the refresh buttons for access group "MA"
    ''' and hides them for every other group. Nothing changes when no user is in session.
    ''' </summary>
    Private Sub ValidateUser()
        Dim userObj As EC_User
        userObj = GetUserFromSession()
        If Not userObj Is Nothing Then
            If userObj.AccessGroup = "MA" Then
                btnSave.Visible = True
                btnRefreshGTT.Visible = True
                txtThresholdM.Visible = True
                btnRefreshRS.Visible = True
                txtTTTRBRT.Visible = True
                txtThresholdW.Visible = True
                lblThresholdGTT.Visible = True
                lblThresholdRS.Visible = True
                lblTTTRBRT.Visible = True
            Else
                btnSave.Visible = False
                btnRefreshGTT.Visible = False
                txtThresholdM.Visible = False
                btnRefreshRS.Visible = False
                txtTTTRBRT.Visible = False
                txtThresholdW.Visible = False
                lblThresholdGTT.Visible = False
                lblThresholdRS.Visible = False
                lblTTTRBRT.Visible = False

            End If
        End If
    End Sub
    ''' <summary>
    ''' Shows either dgGTT and its edit controls or the no-rows message lblMsgGTT. ValidateUser runs
    ''' last, so for group "MA" the label, text box and refresh button end up visible even when
    ''' booValue is True.
    ''' </summary>
    Private Sub SetNoRowFoundGTT(ByVal booValue As Boolean)
        dgGTT.Visible = Not booValue
        lblThresholdGTT.Visible = Not booValue
        txtThresholdM.Visible = Not booValue
        btnRefreshGTT.Visible = Not booValue
        lblMsgGTT.Visible = booValue
        ValidateUser()
    End Sub
    Private Sub SetNoRowFoundRS(ByVal booValue As Boolean)
        dgRS.Visible = Not booValue
        lblThresholdRS.Visible = Not booValue
        txtThresholdW.Visible = Not booValue
        lblTTTRBRT.Visible = Not booValue
        txtTTTRBRT.Visible = Not booValue
        btnRefreshRS.Visible = Not booValue
        lblFooterRS.Visible = Not booValue
        lblMsgRS.Visible = booValue

        ValidateUser()
    End Sub

    ''' <summary>
    ''' Each grid is loaded in its own Try, so a failure on grant types still lets the reminders
    ''' load. A missing DataSet, an empty first table or any exception all lead to the no-rows state
    ''' for that grid.
    ''' </summary>
    Private Sub LoadDatagrids()
        Dim ds As Data.DataSet
        Dim objReminder As New CC_Reminder
        Try
            ds = objReminder.GetGrantTypes
            If Not ds Is Nothing Then
                ' A DataSet with no tables makes Tables(0) throw, and the Catch below turns that
                ' into the no-rows state.
                If ds.Tables(0).Rows.Count > 0 Then
                    dgGTT.DataSource = ds.Tables(0).DefaultView
                    dgGTT.DataBind()
                    SetNoRowFoundGTT(False)
                Else
                    SetNoRowFoundGTT(True)
                End If
            Else
                SetNoRowFoundGTT(True)
            End If
        Catch ex As Exception
            SetNoRowFoundGTT(True)
        End Try
        Try
            ds = objReminder.GetReminders
            If Not ds Is Nothing Then
                If ds.Tables(0).Rows.Count > 0 Then
                    dgRS.DataSource = ds.Tables(0).DefaultView
                    dgRS.DataBind()
                    SetNoRowFoundRS(False)
                Else
                    SetNoRowFoundRS(True)
                End If
            Else
                SetNoRowFoundRS(True)
            End If
        Catch ex As Exception
            SetNoRowFoundRS(True)
        End Try

    End Sub


    ''' <summary>
    ''' dgGTT rows have cell 1 as grant type ID, cell 2 with label lblTHm and cell 3 as description.
    ''' dgRS rows have cell 1 as reminder ID, cell 3 with lblTHw and cell 4 with lblTTTRBRTw.
    ''' </summary>
    Protected WithEvents dgGTT As System.Web.UI.WebControls.DataGrid
    Protected WithEvents dgRS As System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' Filled by client script with "selrow_GTT", "selrow_RS", "update_GTT" or "update_RS" before
    ''' posting back.
    ''' </summary>
    Protected WithEvents hdEvent As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdRowId_GTT As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdItemID_GTT As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdRowId_RS As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdItemID_RS As System.Web.UI.HtmlControls.HtmlInputHidden

    ''' <summary>
    ''' Re-applies the alternating styles and then marks one row. For example, with 4 rows and rowID
    ''' 2, rows 0 and 2 get PAGE_GRID_ITEM and rows 1 and 3 get PAGE_GRID_ALTERNATING, then row 2 is
    ''' set to PAGE_GRID_ITEM_SELECTED. An out-of-range rowID throws at the first line and is
    ''' swallowed, so the styles stay as they were.
    ''' </summary>
    Private Sub SelectRow_GTT(ByVal rowID As Integer)
        Dim i As Integer
        Try
            If dgGTT.Items.Count > 0 Then
                ' The row's cell 1 text is stored in hdItemID_GTT so it goes back with the next
                ' postback.
                hdItemID_GTT.Value = dgGTT.Items(rowID).Cells(1).Text

                For i = 0 To dgGTT.Items.Count - 1
                    If i Mod 2 = 0 Then
                        dgGTT.Items(i).CssClass = "PAGE_GRID_ITEM"

                    Else
                        dgGTT.Items(i).CssClass = "PAGE_GRID_ALTERNATING"
                    End If
                Next
                dgGTT.Items(rowID).CssClass = "PAGE_GRID_ITEM_SELECTED"
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SelectRow_RS(ByVal rowID As Integer)
        Dim i As Integer
        Try
            If dgRS.Items.Count > 0 Then
                hdItemID_RS.Value = dgRS.Items(rowID).Cells(1).Text

                For i = 0 To dgRS.Items.Count - 1
                    If i Mod 2 = 0 Then
                        dgRS.Items(i).CssClass = "PAGE_GRID_ITEM"
                    Else
                        dgRS.Items(i).CssClass = "PAGE_GRID_ALTERNATING"
                    End If
                Next
                dgRS.Items(rowID).CssClass = "PAGE_GRID_ITEM_SELECTED"
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Loads the threshold label of the chosen row into txtThresholdM. The text goes through
    ''' Convert.ToInt32, so "15" shows as 15, while "" or "15.5" throws and leaves the box empty.
    ''' </summary>
    Private Sub ShowItem_GTT(ByVal rowID As Integer)
        txtThresholdM.Text = String.Empty
        Dim lblT As Label = CType(dgGTT.Items(rowID).Cells(2).FindControl("lblTHm"), Label)
        Try
            If dgGTT.Items.Count > 0 Then
                If Not lblT Is Nothing Then
                    txtThresholdM.Text = Convert.ToInt32(lblT.Text)
                Else
                    txtThresholdM.Text = String.Empty
                End If
            End If
        Catch ex As Exception
            txtThresholdM.Text = String.Empty
        End Try
    End Sub
    ''' <summary>
    ''' Fills txtThresholdW and txtTTTRBRT from the chosen reminder row. Each value is converted in
    ''' its own Try, so a bad threshold does not block the TTTRBRT value.
    ''' </summary>
    Private Sub ShowItem_RS(ByVal rowID As Integer)
        txtThresholdW.Text = String.Empty
        txtTTTRBRT.Text = String.Empty
        Dim lblT As Label = CType(dgRS.Items(rowID).Cells(3).FindControl("lblTHw"), Label)
        Dim lblTBR As Label = CType(dgRS.Items(rowID).Cells(4).FindControl("lblTTTRBRTw"), Label)


        ' Reminder rows whose cell 1 text is "2" or "4" make the threshold box read-only. This is
        ' set before the values are loaded, so it holds even when loading fails.
        If dgRS.Items(rowID).Cells(1).Text.Trim.Equals("2") Or dgRS.Items(rowID).Cells(1).Text.Trim.Equals("4") Then
            txtThresholdW.ReadOnly = True
            txtThresholdW.CssClass = "PAGE_CONTROL_READONLY"
        Else
            txtThresholdW.ReadOnly = False
            txtThresholdW.CssClass = "PAGE_CONTROL_TEXT"
        End If

        Try
            If dgRS.Items.Count > 0 Then
                Try
                    If Not lblT Is Nothing Then
                        txtThresholdW.Text = Convert.ToInt32(lblT.Text)
                    Else
                        txtThresholdW.Text = String.Empty
                    End If
                Catch
                    txtThresholdW.Text = String.Empty
                End Try
                Try
                    If Not lblTBR Is Nothing Then
                        txtTTTRBRT.Text = Convert.ToInt32(lblTBR.Text)
                    Else
                        txtTTTRBRT.Text = String.Empty
                    End If
                Catch
                    txtTTTRBRT.Text = String.Empty
                End Try
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Writes txtThresholdM into the lblTHm label of the selected row. The text is copied as typed,
    ''' and saveGrantTypes later sends it as the threshold. With an empty hdRowId_GTT nothing
    ''' happens.
    ''' </summary>
    Private Sub UpdateGridGTT()
        If Not hdRowId_GTT.Value.Equals(String.Empty) Then
            Dim rowId As Integer
            rowId = CType(hdRowId_GTT.Value, Integer)
            Dim lblT As Label = CType(dgGTT.Items(rowId).Cells(2).FindControl("lblTHm"), Label)


            If Not lblT Is Nothing Then
                lblT.Text = txtThresholdM.Text
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies both reminder text boxes into the selected dgRS row's labels, which saveReminders
    ''' reads on the next save.
    ''' </summary>
    Private Sub UpdateGridRS()
        If Not hdRowId_RS.Value.Equals(String.Empty) Then
            Dim rowId As Integer
            rowId = CType(hdRowId_RS.Value, Integer)
            Dim lblTw As Label = CType(dgRS.Items(rowId).Cells(3).FindControl("lblTHw"), Label)
            Dim lblTBRw As Label = CType(dgRS.Items(rowId).Cells(4).FindControl("lblTTTRBRTw"), Label)

            If Not lblTw Is Nothing Then
                lblTw.Text = txtThresholdW.Text
                lblTBRw.Text = txtTTTRBRT.Text
            End If
        End If
    End Sub


    ''' <summary>
    ''' Every item except the header gets a view link that calls fnSelRow_GTT with its ItemIndex,
    ''' which the client sends back as hdRowId_GTT. Items without a DataItem, such as a footer, get
    ''' their label cleared.
    ''' </summary>
    Private Sub dgGTT_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgGTT.ItemDataBound
        Dim rowview As DataRowView
        Dim lblTHm As Label
        If e.Item.ItemType <> ListItemType.Header Then

            e.Item.Cells(0).Text = "<a href=""#"" onclick=""fnSelRow_GTT(" & e.Item.ItemIndex.ToString() & ")""><img src=""../images/view.gif"" border=0></a>"
            rowview = CType(e.Item.DataItem, DataRowView)
            lblTHm = CType(e.Item.FindControl("lblTHm"), Label)
            If Not rowview Is Nothing Then


                If Not lblTHm Is Nothing Then
                    lblTHm.Text = rowview("THRESHOLD")
                End If

            Else
                If Not lblTHm Is Nothing Then
                    lblTHm.Text = ""
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Works like dgGTT_ItemDataBound, but sets two labels from the THRESHOLD and TTTRBRT columns
    ''' and builds links that call fnSelRow_RS.
    ''' </summary>
    Private Sub dgRS_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgRS.ItemDataBound
        Dim rowview As DataRowView
        Dim lblTHw As Label
        Dim lblTBR As Label
        If e.Item.ItemType <> ListItemType.Header Then

            e.Item.Cells(0).Text = "<a href=""#"" onclick=""fnSelRow_RS(" & e.Item.ItemIndex.ToString() & ")""><img src=""../images/view.gif"" border=0></a>"
            rowview = CType(e.Item.DataItem, DataRowView)
            lblTHw = CType(e.Item.FindControl("lblTHw"), Label)
            lblTBR = CType(e.Item.FindControl("lblTTTRBRTw"), Label)
            If Not rowview Is Nothing Then


                If Not lblTHw Is Nothing Then
                    lblTHw.Text = rowview("THRESHOLD")
                End If
                If Not lblTBR Is Nothing Then
                    lblTBR.Text = rowview("TTTRBRT")
                End If

            Else
                If Not lblTHw Is Nothing Then
                    lblTHw.Text = ""
                End If
                If Not lblTBR Is Nothing Then
                    lblTBR.Text = ""
                End If
            End If
        End If
    End Sub


    Protected WithEvents lblMsgRS As System.Web.UI.WebControls.Label
    Protected WithEvents lblMsgGTT As System.Web.UI.WebControls.Label
    Protected WithEvents lblThresholdRS As System.Web.UI.WebControls.Label
    Protected WithEvents lblThresholdGTT As System.Web.UI.WebControls.Label
    Protected WithEvents lblFooterRS As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Starts as False on each request. Either save method sets it when a row fails, and
    ''' btnSave_Click checks it only after both grids have been saved and reloaded.
    ''' </summary>
    Private bSaveFailed As Boolean
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        RedirectToHome()
    End Sub

    ''' <summary>
    ''' Both grids are saved from their label values. They are then rebound from the business
    ''' layer, so the grids show what was stored and the selection highlight is cleared. A row that
    ''' was not stored then sends the user to the error message.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Reminders are saved before grant types. A failure in one does not stop the other.
        ' LoadDatagrids runs before the redirect check, so the data is rebound even when the save
        ' failed.
        saveReminders()
        saveGrantTypes()
        LoadDatagrids()
        If bSaveFailed Then RedirectToMsgPage(Constants.CONST_ERROR_UNEXPECTED)
    End Sub
    ''' <summary>
    ''' Builds a new EC_Reminder per dgRS row from cell 1 and the two labels, then calls Update. A
    ''' False result or any exception marks the save as failed.
    ''' </summary>
    Private Sub saveReminders()
        Dim lblTHw As Label
        Dim lblTTTRBRTw As Label

        Dim objReminder As New CC_Reminder
        Dim oEC_Reminder As EC_Reminder
        Dim iRowDG As Integer
        ' Each row is updated in its own Try. A row that fails to parse or update is skipped and
        ' marked as failed, and the remaining rows are still saved.
        For iRowDG = 0 To dgRS.Items.Count - 1
            oEC_Reminder = New EC_Reminder
            Try
                lblTHw = CType(dgRS.Items(iRowDG).Cells(3).FindControl("lblTHw"), Label)
                lblTTTRBRTw = CType(dgRS.Items(iRowDG).Cells(4).FindControl("lblTTTRBRTw"), Label)
                ' A reminder ID that is not numeric throws here, so that row is skipped and
                ' counted as failed before Update is called.
                oEC_Reminder.ReminderID = Convert.ToInt32(dgRS.Items(iRowDG).Cells(1).Text.Trim)
                If Not lblTHw Is Nothing Then
                    oEC_Reminder.Threshold = lblTHw.Text.Trim
                End If
                If Not lblTTTRBRTw Is Nothing Then
                    oEC_Reminder.TTTRBRT = lblTTTRBRTw.Text.Trim
                End If


                ' A missing label leaves that property unset on the new EC_Reminder, and the row
                ' is still sent to Update.
                If Not objReminder.Update(oEC_Reminder, "") Then bSaveFailed = True
            Catch
                bSaveFailed = True
            End Try

        Next
    End Sub

    ''' <summary>
    ''' Sends every dgGTT row to UpdateGrantType with its ID from cell 1, its description and the
    ''' lblTHm threshold. A False result or an exception marks the save as failed, and the loop
    ''' continues.
    ''' </summary>
    Private Sub saveGrantTypes()
        Dim lblTHm As Label
        Dim objGrantType As New CC_GrantType
        Dim grt As EC_GrantType
        Dim iRowDG As Integer
        For iRowDG = 0 To dgGTT.Items.Count - 1
            grt = New EC_GrantType
            Try
                lblTHm = CType(dgGTT.Items(iRowDG).Cells(2).FindControl("lblTHm"), Label)
                ' Cells(3) holds the description. It is sent back with the threshold as shown
                ' in the grid; the &nbsp; of an empty cell goes back as an empty description.
                grt.GrantTypeID = dgGTT.Items(iRowDG).Cells(1).Text.Trim
                grt.Description = dgGTT.Items(iRowDG).Cells(3).Text.Trim.Replace("&nbsp;", "")
                If Not lblTHm Is Nothing Then
                    grt.Threshold = lblTHm.Text.Trim
                End If

                ' The second argument is always an empty string in both save methods.
                If Not objGrantType.UpdateGrantType(grt, "") Then bSaveFailed = True
            Catch
                bSaveFailed = True
            End Try
        Next
    End Sub


    ''' <summary>
    ''' These are HTML input buttons, and their visibility is set by ValidateUser and the no-rows
    ''' methods.
    ''' </summary>
    Protected WithEvents btnRefreshGTT As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnRefreshRS As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' On every request its CurrentGroup and CurrentItem are set to the settings threshold entries
    ''' in Page_Load.
    ''' </summary>
    Protected WithEvents mnuCams As Menu
    Protected WithEvents lblTTTRBRT As System.Web.UI.WebControls.Label
End Class
