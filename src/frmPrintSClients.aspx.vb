' Builds a client listing that the browser downloads as a spreadsheet. It reads the search
' criteria stored in session under "SClientParams" and shows them HTML-encoded in header labels,
' along with the current user and the print time. It then runs the same search through
' CC_Client.GetClients and binds the result to the grid. Row binding relies on strSymbol, which
' FillReport reads from app settings before it calls DataBind, because binding is what fires
' ItemDataBound.
Imports CAMS_BL
Imports System.Data
Imports CAMS_ADMIN
Imports System.Configuration
''' <summary>
''' Holds the criteria as strings that default to "". The value fields are passed to the search,
''' while the *Label fields carry the display text of the coded criteria for the report header.
''' </summary>
Public Class SearchClientParameters
    Public Surname As String = ""
    Public Name As String = ""
    Public ApplNin As String = ""
    Public Address As String = ""
    Public Postcode As String = ""
    Public Gender As String = ""
    Public Religion As String = ""
    Public OYThan As String = ""
    Public Age As String = ""
    Public IniDVisited As String = ""
    Public FinDVisited As String = ""
    Public Saving As String = ""
    Public SavAmount As String = ""
    Public WPension As String = ""
    Public WOCCPen As String = ""
    Public WIncSup As String = ""
    Public WOthInc As String = ""
    Public WPenCred As String = ""
    'Labels
    Public ReligionLabel As String = ""
    Public GenderLabel As String = ""
    Public OYThanLabel As String = ""
    Public SavingLabel As String = ""
End Class

Public Class frmPrintSClient
    Inherits CAMSBasePage
    Protected WithEvents lblPrintDate As System.Web.UI.WebControls.Label
    Protected WithEvents dgResults As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblUser As System.Web.UI.WebControls.Label
    Protected WithEvents lblSurname As System.Web.UI.WebControls.Label
    Protected WithEvents lblName As System.Web.UI.WebControls.Label
    Protected WithEvents lblApplNIN As System.Web.UI.WebControls.Label
    Protected WithEvents lblAddress As System.Web.UI.WebControls.Label
    Protected WithEvents lblPostcode As System.Web.UI.WebControls.Label
    Protected WithEvents lblGender As System.Web.UI.WebControls.Label
    Protected WithEvents lblReligion As System.Web.UI.WebControls.Label
    Protected WithEvents lblAge As System.Web.UI.WebControls.Label
    Protected WithEvents lblVisitedIni As System.Web.UI.WebControls.Label
    Protected WithEvents lblVisitedFin As System.Web.UI.WebControls.Label
    Protected WithEvents lblOYThan As System.Web.UI.WebControls.Label
    Protected WithEvents lblMoreLessThan As System.Web.UI.WebControls.Label
    Protected WithEvents lblSavingAmount As System.Web.UI.WebControls.Label
    Protected WithEvents lblWPension As System.Web.UI.WebControls.Label
    Protected WithEvents lblWPensioCredit As System.Web.UI.WebControls.Label
    Protected WithEvents lblWOP As System.Web.UI.WebControls.Label
    Protected WithEvents lblWOI As System.Web.UI.WebControls.Label
    Protected WithEvents lblWIS As System.Web.UI.WebControls.Label

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Day-first, 24-hour stamp, so 2:05 pm prints as "14:05" after the date.
    ''' </summary>
    Private strDateFormat As String = "dd/MM/yyyy HH:mm"
    ''' <summary>
    ''' Prepended to every amount cell, so it must be set before the grid binds.
    ''' </summary>
    Private strSymbol As String

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The entities render as "S>Amount" and "S<Amount". Columns 13 and 14 are also the cells
        ' ItemDataBound fills with amounts, so the grid's column order must keep them there.
        dgResults.Columns(13).HeaderText = "S&gt;Amount"
        dgResults.Columns(14).HeaderText = "S&lt;Amount"
        FillReport()
        ' These headers make the browser save the rendered HTML page as ClientListing.xls instead
        ' of displaying it.
        Response.ContentType = "application/vnd.ms-excel"
        Response.Charset = ""

        Response.AppendHeader("content-disposition", "attachment; filename=ClientListing.xls")
        ' Keeps the hidden view state field out of the exported output.
        EnableViewState = False
    End Sub

    Private Sub FillReport()
        Dim oClient As New CAMS_BL.CC_Client
        Dim sParams As SearchClientParameters
        Dim oUser As EC_User = GetUserFromSession()

        Dim dsClients As DataSet
        ' An empty session yields Nothing here. An object of another type stored under this key
        ' would throw an InvalidCastException.
        sParams = CType(Session("SClientParams"), SearchClientParameters)


        If Not oUser Is Nothing Then lblUser.Text = Server.HtmlEncode(oUser.Name & " " & oUser.Surname)
        lblPrintDate.Text = Now.ToString(strDateFormat)

        strSymbol = ConfigurationSettings.AppSettings("Symbol")

        ' Without saved criteria, only the user and date are filled and the grid is never bound.
        If Not sParams Is Nothing Then
            lblSurname.Text = Server.HtmlEncode(sParams.Surname)
            lblName.Text = Server.HtmlEncode(sParams.Name)
            lblApplNIN.Text = Server.HtmlEncode(sParams.ApplNin)
            lblAddress.Text = Server.HtmlEncode(sParams.Address)
            lblPostcode.Text = Server.HtmlEncode(sParams.Postcode)
            ' Gender, religion, the older/younger choice and the saving comparison show their
            ' label text, not the codes sent to the search.
            lblGender.Text = Server.HtmlEncode(sParams.GenderLabel)
            lblReligion.Text = Server.HtmlEncode(sParams.ReligionLabel)
            lblOYThan.Text = Server.HtmlEncode(sParams.OYThanLabel)
            lblAge.Text = Server.HtmlEncode(sParams.Age)
            lblVisitedIni.Text = Server.HtmlEncode(sParams.IniDVisited)
            lblVisitedFin.Text = Server.HtmlEncode(sParams.FinDVisited)
            lblMoreLessThan.Text = Server.HtmlEncode(sParams.SavingLabel)
            lblSavingAmount.Text = Server.HtmlEncode(sParams.SavAmount)
            lblWPension.Text = Server.HtmlEncode(sParams.WPension)
            lblWPensioCredit.Text = Server.HtmlEncode(sParams.WPenCred)
            lblWOP.Text = Server.HtmlEncode(sParams.WOCCPen)
            lblWOI.Text = Server.HtmlEncode(sParams.WOthInc)
            lblWIS.Text = Server.HtmlEncode(sParams.WIncSup)

        Try
            With sParams
                ' The arguments are positional, and the income fields go in a different order from
                ' the class (WIncSup, WPenCred, WOthInc), so they must match GetClients' parameter
                ' order.
                dsClients = oClient.GetClients(0, 0, .Surname, .Name, .ApplNin, .Address, .Postcode, _
                                .Gender, .Religion, .OYThan, .Age, .IniDVisited, _
                                .FinDVisited, .Saving, .SavAmount, .WPension, .WOCCPen, _
                                .WIncSup, .WPenCred, .WOthInc)
            End With
        Catch ex As Exception
            ' A failed search binds Nothing and goes on to the error page.
            dsClients = Nothing
            Throw
        Finally
            ' This binds even after a failure, leaving an empty grid, and the caught exception is
            ' rethrown once this block ends.
            dgResults.DataSource = dsClients
            dgResults.DataBind()
        End Try

        End If
    End Sub

    ''' <summary>
    ''' Formats the applicant id and the two saving amounts in each bound row.
    ''' </summary>
    Private Sub dgResults_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgResults.ItemDataBound
        If e.Item.ItemType = System.Web.UI.WebControls.ListItemType.Header Then
            Exit Sub
        End If

        Dim dtr As DataRowView = CType(e.Item.DataItem, DataRowView)

        ' Rows without a DataRowView, such as footer or pager rows, are left untouched.
        If Not dtr Is Nothing Then
            ' The id is encoded, but the non-breaking space prefix is added as a raw entity.
            e.Item.Cells(2).Text = "&nbsp;" & Server.HtmlEncode(Convert.ToString(dtr("APPLIDN")))
            ' Example: 1234.5 shows as "£1,234.50". Because "#" digits are optional, 0.5 shows as
            ' "£.50" with no leading zero.
            e.Item.Cells(13).Text = strSymbol + String.Format("{0:#,###.00}", dtr("MOREAMOUNT"))
            ' With "#" placeholders, zero prints as the symbol plus ".00". A DBNull amount formats
            ' as "", so the cell holds only the symbol.
            e.Item.Cells(14).Text = strSymbol + String.Format("{0:#,###.00}", dtr("LESSAMOUNT"))
        End If
    End Sub

End Class
