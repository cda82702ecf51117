Imports CAMS_ADMIN
Imports System.Text

''' <summary>
''' Report page for grant types by area; it presets a fiscal-year range and quarter that start in
''' April.
''' </summary>
Public Class frmGTByAreas
    Inherits CAMSBasePage

    Protected WithEvents txtYearIni As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtYearEnd As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlQuarter As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents btnExport As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents mnuCams As Global.CAMS.Menu

#Region "Web Form Designer Generated Code"

    'Llamada exigida por el Diseñador de Web Forms de ASP.NET.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'Declaración de marcador de posición requerida por el Diseñador de Web Forms.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: el Diseñador de Web Forms de ASP.NET requiere esta llamada de método
        'No la modifique con el editor de código.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'si la pagina se esta llamando por primera vez, se redirecciona a pag. 
        'de acuerdo con el usuario logeado
        If Not Page.IsPostBack Then

            Dim User As EC_User = Me.GetUserFromSession

            If Not User Is Nothing Then
                ' A user whose access group lacks this page is sent to the access-denied message.
                If Not Me.HasAccessTo(Me.GetControlID("frmGTByAreas.aspx"), User.AccessGroup) Then
                    Me.RedirectToMsgPage(Constants.CONST_ERROR_ACCESSDENIED_TOPAGE, "")
                End If
            End If
        End If


        ' Highlights Reports > Grant Type by Ind. Areas in the menu.
        mnuCams.CurrentGroup = Constants.MENU_REPORTS_ID
        mnuCams.CurrentItem = Constants.MENU_REPORTS_GRANTTYPEINDAREAS_ID
        txtYearIni.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNO')")
        txtYearEnd.Attributes.Add("onKeyPress", "fnOnlyDigits(event,'decNO')")
        txtYearIni.Attributes.Add("onblur", "ValidateYear('txtYearIni')")
        txtYearEnd.Attributes.Add("onblur", "ValidateYear('txtYearEnd')")

        ' Defaults are set only on the first request so a postback keeps the user's entries.
        If Not Page.IsPostBack Then
            Me.LoadControls()
            ' Must run after LoadControls because it selects a quarter from the filled list.
            DefaultControlValue()
        End If
        If Not IsPostBack Then
            Dim sb As New StringBuilder
            sb.Append("<script language='Javascript'>")
            ' Writes the path into the first frame of the parent window, so the page only works
            ' inside that frameset.
            sb.Append("var pag = window.parent.frames(0);")
            sb.Append("pag.document.all.lblPath.innerHTML='Reports/Grant Type by Ind. Areas'")
            sb.Append("</script>")
            Response.Write(sb.ToString)
        End If
    End Sub

    Private Sub LoadControls()
        Dim oCCCase As New CAMS_BL.CC_Case
        Dim ds As DataSet

        Try
            ds = oCCCase.GetDataForControls()
            If Not ds Is Nothing Then
                ' Each quarter's IDSEQUENCE is both the shown text and the value, after a leading
                ' "All" item.
                Util.FillDropDownList(ds.Tables("QUARTERS").DefaultView, Me.ddlQuarter, "IDSEQUENCE", "IDSEQUENCE", True, "All")
            End If
        Catch
            Throw
        End Try
    End Sub


    Private Sub DefaultControlValue()

        txtYearIni.Text = CStr(Date.Today.Year)
        txtYearEnd.Text = CStr(Date.Today.Year + 1)

        ' The quarter is only preset when the list was filled; an empty list stays as it is.
        If ddlQuarter.Items.Count > 0 Then
            ' Fiscal quarters start in April: April to June is Q1 and January to March is Q4. The
            ' strings must match IDSEQUENCE values in the list.
            If (Date.Today.Month >= 4) And (Date.Today.Month <= 6) Then
                Util.SelectValueFromDropDown(ddlQuarter, "Q1")
            ElseIf (Date.Today.Month >= 7) And (Date.Today.Month <= 9) Then
                Util.SelectValueFromDropDown(ddlQuarter, "Q2")
            ElseIf (Date.Today.Month >= 8) And (Date.Today.Month <= 12) Then
                Util.SelectValueFromDropDown(ddlQuarter, "Q3")
            ElseIf (Date.Today.Month >= 1) And (Date.Today.Month <= 3) Then
                Util.SelectValueFromDropDown(ddlQuarter, "Q4")
                ' January to March belongs to the fiscal year that began the previous April, so
                ' both years shift back one; a current year of N gives N-1 to N.
                txtYearIni.Text = CStr(Date.Today.Year - 1)
                txtYearEnd.Text = CStr(Date.Today.Year)
            End If
        End If


    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.RedirectToHome()
    End Sub
End Class
