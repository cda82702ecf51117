Option Explicit On 

Imports System
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Collections
Imports System.Configuration
Imports System.Text

'******************************************
'*   User Control : Displays the menu options
'*     Created: 09/11/2004
'******************************************
#Region "Menu"
''' <summary>
''' User control that renders the application menu as literal HTML. Home entries go into pholdHeader
''' and all other entries go into pholMenu. The host sets CurrentGroup and CurrentItem before Load
''' to choose what is expanded and highlighted.
''' </summary>
Public Class Menu
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Raised through doItemClick so the host page can react to a menu command.
    ''' </summary>
    Public Event ItemClick As CommandEventHandler

    Protected WithEvents pholMenu As System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents lblVersionValue As System.Web.UI.WebControls.Label

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents pholdHeader As System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents imgHome As System.Web.UI.WebControls.Image
    Protected WithEvents lnbLogout As System.Web.UI.WebControls.LinkButton
    Protected WithEvents hlnkHelp As System.Web.UI.WebControls.HyperLink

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
    ''' Inserted inside the anchor tag of entries whose Id appears in _errorMarkList.
    ''' </summary>
    Private Const STYLE_ERROR_MARK As String = " style=""color:red"" "
    Protected menuOptions() As MenuItem
    ''' <summary>
    ''' A CurrentGroup of 0 makes Page_Load stop before any menu entries are built.
    ''' </summary>
    Protected _currentGroup As Integer = 0
    Protected _currentItem As Integer = 0
    Private _RoleIds As System.Collections.IList


#Region "Public Properties"

    ''' <summary>
    ''' A selected entry renders as an inert href=# link. sameGroup and otherGroup both render as a
    ''' ShowWarning link.
    ''' </summary>
    Public Enum MenuElementType
        selected = 0
        sameGroup = 1
        otherGroup = 2
    End Enum

    Property CurrentGroup() As Integer
        Get
            Return _currentGroup
        End Get
        Set(ByVal Value As Integer)
            _currentGroup = Value
        End Set
    End Property

    Property CurrentItem() As Integer
        Get
            Return _currentItem
        End Get
        Set(ByVal Value As Integer)
            _currentItem = Value
        End Set
    End Property

    Property RoleIds As System.Collections.IList
        Get
            Return _RoleIds
        End Get
        Set(ByVal Value As System.Collections.IList)
            _RoleIds = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Matched as ",id," so the list needs leading and trailing commas. With ",3,7," both 3 and 7
    ''' match, while "3,7" would match neither.
    ''' </summary>
    Private _errorMarkList As String
    ''' <summary>
    ''' ShowWarning asks for confirmation before navigating. The variant below navigates straight
    ''' away.
    ''' </summary>
    Const strScriptWithConfirmation As String = "<script language=""javascript"">" & _
                                    " " & vbTab & "function ShowWarning(page){" & _
                                    " " & vbTab & vbTab & "if(confirm(""Navigating to another menu option will discard your current input. Do you want to continue?""))" & _
                                    vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "window.location = page;" & _
                                    vbTab & vbTab & vbTab & vbTab & vbTab & "}" & _
                                    " </script>"

    Const strScriptWithoutConfirmation As String = " <script language=""javascript"">" & _
                                    " " & vbTab & "function nothing(){} " & _
                                    " function ShowWarning(page){" & _
                                    "  window.location = page;" & _
                                    " }" & _
                                    "</script>"
    Private strScriptAbout As String

    ''' <summary>
    ''' The trailing "/" is added here, unlike in the base page. A missing AppPath setting makes
    ''' EndsWith throw. The version, home icon, about script text and help link are set before the
    ''' group check, so they appear even when no menu is built.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strAppPath As String = System.Configuration.ConfigurationSettings.AppSettings("AppPath")

        If Not strAppPath.EndsWith("/") Then
            strAppPath &= "/"
        End If

        lblVersionValue.Text = System.Configuration.ConfigurationSettings.AppSettings("AppVersion")
        imgHome.ImageUrl = strAppPath & "images/icono_home.gif"
        strScriptAbout = "<script language=javascript>function fnAbout(){ " & _
            "popabout=window.open(""" & strAppPath & "about/frmAbout.aspx"",""about"",""height=450px,width=500px,top=0,left=0"");} </script>"
        hlnkHelp.Target = "_blank"
        hlnkHelp.Text = "Help"
        hlnkHelp.NavigateUrl = strAppPath & "About/CAMSUserManual.pdf"

        '************************************************************
        'Inicializa el header
        '**********************************

        If _currentGroup = 0 Then
            Exit Sub
        End If

        menuOptions = ApplicationMenu.createMenuOptions()
        Me.Page.RegisterClientScriptBlock("FrmAbout", Me.strScriptAbout)

        If menuOptions Is Nothing Then
            Exit Sub
        End If
        generateMenu(menuOptions, 0, True)
        ' The no-confirmation ShowWarning is registered only if nothing already holds the
        ' "ConfirmationMessage" key. A host page that registers the confirming version first under
        ' that key gets the prompt instead.
        If Not Page.IsClientScriptBlockRegistered("ConfirmationMessage") Then
            Page.RegisterClientScriptBlock("ConfirmationMessage", strScriptWithoutConfirmation)
        End If
    End Sub

    ''' <summary>
    ''' Recurses through the option tree. Only a group whose Id matches the current group or the
    ''' current item is expanded at level+1 with IsSelGroup True; other groups stay collapsed. For
    ''' example, with Home, group 10 holding items 11 and 12, and group 20, where CurrentGroup is 10
    ''' and CurrentItem is 12: Home goes to the header, group 10 is selected, 11 is sameGroup, 12 is
    ''' selected, then a break, then group 20 as otherGroup and another break. The top-level call
    ''' passes True, so ungrouped top-level items render as sameGroup.
    ''' </summary>
    Private Sub generateMenu(ByVal options() As MenuItem, ByVal level As Integer, ByVal IsSelGroup As Boolean)
        Dim i As Integer
        Dim o_lit As Literal

        For i = 0 To options.Length - 1
            o_lit = New Literal()

            If options(i).IsHome Then
                If options(i).Id = Me._currentItem Then
                    AddHomeHeader(MenuElementType.selected, options(i))
                Else
                    AddHomeHeader(MenuElementType.otherGroup, options(i))
                End If
            Else
                If options(i).IsGroup Then
                    'Se esta procesando un grupo
                    If options(i).Id = Me._currentGroup Then
                        AddMenuElement(MenuElementType.selected, options(i), level)
                        If Not options(i).SubOptions Is Nothing Then
                            generateMenu(options(i).SubOptions, level + 1, True)
                        End If
                    Else
                        If options(i).Id = Me._currentItem Then
                            AddMenuElement(MenuElementType.selected, options(i), level)
                            If Not options(i).SubOptions Is Nothing Then
                                generateMenu(options(i).SubOptions, level + 1, True)
                            End If
                        Else
                            AddMenuElement(MenuElementType.otherGroup, options(i), level)
                        End If
                    End If
                Else
                    'Se esta procesando un item
                    If options(i).Id = Me._currentItem Then
                        AddMenuElement(MenuElementType.selected, options(i), level)
                    Else
                        If IsSelGroup Then
                            AddMenuElement(MenuElementType.sameGroup, options(i), level)
                        Else
                            AddMenuElement(MenuElementType.otherGroup, options(i), level)
                        End If
                    End If
                End If
                ' The break follows the whole expanded subtree, because the recursion above runs
                ' first. It is added only for non-home entries at level 0.
                If level = 0 Then
                    o_lit = New Literal()
                    o_lit.Text = "<br>"
                    pholMenu.Controls.Add(o_lit)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' The selected home entry gets a dead link. Any other home entry navigates through ShowWarning
    ''' to its Href. strStyle_errMark stays empty on both paths.
    ''' </summary>
    Private Sub AddHomeHeader(ByVal eType As MenuElementType, ByVal menuElem As MenuItem)
        Dim literalText As New Literal()
        Dim strStyle_errMark As String = ""

        If eType = MenuElementType.selected Then
            literalText.Text = strStyle_errMark & "<a href='#' class=MENU_HOME>" & menuElem.Description & "</a><br>"
            GoTo FINALIZE
        End If
        literalText.Text = strStyle_errMark & "<a href=javascript:ShowWarning('" & menuElem.Href & "');" & " class=MENU_HOME>" & menuElem.Description & "</a><br>"

FINALIZE:
        pholdHeader.Controls.Add(literalText)

    End Sub

    'Adiciona un literal al placeholder con la opcion principal o secundaria (menuElem)
    Private Sub AddMenuElement(ByVal eType As MenuElementType, ByVal menuElem As MenuItem, ByVal level As Integer)
        Dim textoFormato As String = ""
        Dim strStyle_errMark As String = ""
        Dim i As Integer

        If IsInErrorMarkList(menuElem.Id) Then
            strStyle_errMark = STYLE_ERROR_MARK
            For i = 0 To level - 2
                textoFormato = textoFormato & "&nbsp;&nbsp;"
            Next
            textoFormato = textoFormato & "&nbsp<span class=errorMark>*</span>"
        Else
            For i = 0 To level - 1
                textoFormato = textoFormato & "&nbsp;&nbsp;"
            Next
        End If

        Dim literalText As New Literal()
        Select Case eType
            Case MenuElementType.selected
                literalText.Text = textoFormato & "<a " & strStyle_errMark & " href=# class=MENU_ITEM>" & menuElem.Description & "</a><br>"
            Case MenuElementType.sameGroup
                literalText.Text = textoFormato & "<a  " & strStyle_errMark & " href=javascript:ShowWarning('" & menuElem.Href & "');" & " class=MENU_ITEM>" & menuElem.Description & "</a><br>"
            Case MenuElementType.otherGroup
                literalText.Text = textoFormato & "<a  " & strStyle_errMark & " href=javascript:ShowWarning('" & menuElem.Href & "');" & " class=MENU_ITEM>" & menuElem.Description & "</a><br>"
        End Select

        pholMenu.Controls.Add(literalText)

    End Sub

#Region "Page Events"

    Protected Sub doItemClick(ByVal e As CommandEventArgs)
        RaiseEvent ItemClick(Me, e)
    End Sub

    Private Sub LinkButton_Click(ByVal sender As System.Object, ByVal e As CommandEventArgs)
        doItemClick(e)
    End Sub

    ''' <summary>
    ''' A Nothing list marks no entry. The Id is wrapped in commas so that 1 does not match inside
    ''' 12.
    ''' </summary>
    Private Function IsInErrorMarkList(ByVal ItemId As Integer) As Boolean
        If _errorMarkList Is Nothing Then
            Return False
        End If
        Return _errorMarkList.IndexOf("," & ItemId.ToString.Trim & ",") >= 0
    End Function

    ''' <summary>
    ''' Destroys the session, then writes a script that moves the parent window to the login page.
    ''' Without Response.End, the rest of the page still renders after the script.
    ''' </summary>
    Private Sub lnbLogout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnbLogout.Click
        KillSession()
        Dim strAppPath As String = System.Configuration.ConfigurationSettings.AppSettings("AppPath")
        If Not strAppPath.EndsWith("/") Then
            strAppPath &= "/"
        End If
        Dim strScript As New StringBuilder
        strScript.Append("<script language=""javascript"">")
        strScript.Append("     window.parent.location=""" & strAppPath & "frmLogin.aspx""")
        strScript.Append("</script>")
        Response.Write(strScript.ToString)
    End Sub

#End Region

    ''' <summary>
    ''' Errors from clearing or abandoning the session are swallowed, unlike the base page's Logout,
    ''' which passes them on.
    ''' </summary>
    Private Sub KillSession()
        Try
            Session.Clear()
            Session.Abandon()
        Catch
            '
            'Session is destroyed & nothing is returned.
            '
        End Try
    End Sub

End Class
#End Region
#Region "MenuItem"

''' <summary>
''' Node of the menu tree, with children held in SubOptions. Menu's rendering reads Id, Description,
''' Href, IsGroup, IsHome and SubOptions. Error marking comes from the control's list rather than
''' ErrorMark.
''' </summary>
Public Class MenuItem

    Private _id As Integer
    Private _description As String
    Private _reqAlertMessage As Boolean
    Private _href As String
    Private _selected As Boolean
    Private _isGroup As Boolean
    Private _errorMark As Boolean
    Private _subOptions() As MenuItem
    ''' <summary>
    ''' IsHome is set by neither constructor, so home entries must set it through the property.
    ''' </summary>
    Private _isHome As Boolean = False

    Public Sub New(ByVal Id As Integer, _
           ByVal Description As String, _
           ByVal Href As String, _
           ByVal IsGroup As Boolean)
        Me._id = Id
        Me._description = Description
        Me._href = Href
        Me._isGroup = IsGroup
        Me._reqAlertMessage = False
    End Sub

    Public Sub New(ByVal Id As Integer, _
           ByVal Description As String, _
           ByVal Href As String, _
           ByVal IsGroup As Boolean, _
           ByVal ReqAlertMessage As Boolean)
        Me._id = Id
        Me._description = Description
        Me._href = Href
        Me._isGroup = IsGroup
        Me._reqAlertMessage = ReqAlertMessage
    End Sub


    Property IsHome() As Boolean
        Get
            Return Me._isHome
        End Get
        Set(ByVal Value As Boolean)
            Me._isHome = Value
        End Set
    End Property

    Property IsGroup() As Boolean
        Get
            Return Me._isGroup
        End Get
        Set(ByVal Value As Boolean)
            Me._isGroup = Value
        End Set
    End Property

    Property Description() As String
        Get
            Return Me._description
        End Get
        Set(ByVal Value As String)
            Me._description = Value
        End Set
    End Property

    Property ReqAlertMessage() As Boolean
        Get
            Return Me._reqAlertMessage
        End Get
        Set(ByVal Value As Boolean)
            Me._reqAlertMessage = Value
        End Set
    End Property

    Property Href() As String
        Get
            Return Me._href
        End Get
        Set(ByVal Value As String)
            Me._href = Value
        End Set
    End Property

    Property Selected() As Boolean
        Get
            Return Me._selected
        End Get
        Set(ByVal Value As Boolean)
            Me._selected = Value
        End Set
    End Property

    Property ErrorMark() As Boolean
        Get
            Return Me._errorMark
        End Get
        Set(ByVal Value As Boolean)
            Me._errorMark = Value
        End Set
    End Property

    Property SubOptions() As MenuItem()
        Get
            Return Me._subOptions
        End Get
        Set(ByVal Value As MenuItem())
            Me._subOptions = Value
        End Set
    End Property

    Property Id() As Integer
        Get
            Return Me._id
        End Get
        Set(ByVal Value As Integer)
            Me._id = Value
        End Set
    End Property
End Class

#End Region
