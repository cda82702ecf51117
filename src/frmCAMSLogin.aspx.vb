Imports System.Configuration
Imports CAMS_ADMIN

Partial Public Class frmLogin
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Clears both message labels first, so a message left from an earlier failed attempt does not
    ''' sit next to the result of this one.
    ''' </summary>
    Private Sub btnLogon_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnLogon.Click

        lblMsgPassword.Text = String.Empty
        lblMsgUser.Text = String.Empty
        ValidateUserLogin()

    End Sub

    ''' <summary>
    ''' Looks the user up by login and checks the password. It then decides whether the request URL
    ''' shares its prefix with the configured intranet URL. Only then is a session created and the
    ''' browser sent to default.htm; otherwise a message goes into one of the two labels, and no
    ''' lookup result shows nothing.
    ''' </summary>
    Public Sub ValidateUserLogin()
        Dim l_dstUser As DataSet
        Dim l_user As New CAMS_ADMIN.CC_User
        Dim l_Origin As String
        Dim lObjUser As CAMS_ADMIN.EC_User
        Dim lIntX As Integer
        Dim lIntY As Integer

        l_Origin = originator()
        lIntX = InStr(l_Origin.Trim.ToLower, "cams")
        lIntY = InStr(ConfigurationSettings.AppSettings("URLIntranet").Trim.ToLower, "cams")

        Try
            l_dstUser = l_user.GetUserByLogin(Me.txtUser.Text)
            If l_dstUser IsNot Nothing Then
                If l_dstUser.Tables(0).Rows.Count > 0 Then
                    ' The typed password is passed through Util.Encrypt and compared with the
                    ' Password column of the first returned row, so the stored value must be in
                    ' that same form.
                    If Util.Encrypt(Me.txtPassword.Text) = l_dstUser.Tables(0).Rows(0)("Password") Then
                        If Left(l_Origin.Trim.ToLower, lIntX + 3) <> Left(ConfigurationSettings.AppSettings("URLIntranet").Trim.ToLower, lIntY + 3) Then
                            ' A prefix differing from the intranet one counts as outside access,
                            ' which is refused when CONNECTOUTSIDE is "N".
                            If l_dstUser.Tables(0).Rows(0)("CONNECTOUTSIDE") = "N" Then
                                lblMsgUser.Text = "User not allowed to login outside Fold."
                                Exit Sub
                            Else
                                lObjUser = l_user.GetUserObjectByLogin(Me.txtUser.Text.Trim)
                                CreateSession(lObjUser)
                                ' Passing True ends the current response, so nothing after the
                                ' redirect runs.
                                Response.Redirect("default.htm", True)
                            End If
                        Else
                            lObjUser = l_user.GetUserObjectByLogin(Me.txtUser.Text.Trim)
                            CreateSession(lObjUser)
                            Response.Redirect("default.htm", True)
                        End If
                    Else
                        lblMsgPassword.Text = "Invalid password, please try again."
                    End If
                Else
                    lblMsgUser.Text = "Invalid User."
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the full request URL, or "unknown" when there is none; "unknown" holds no "cams" and
    ''' so falls into the three-character comparison.
    ''' </summary>
    Public Function originator() As String
        If Not (Request.Url Is Nothing) Then
            originator = Request.Url.ToString
        Else : originator = "unknown"
        End If
    End Function

    ''' <summary>
    ''' The session holds the user as XML text from XmlSerializer, not as an EC_User object.
    ''' </summary>
    Private Sub CreateSession(ByVal prmUser As EC_User)
        Dim lSerializer As New System.Xml.Serialization.XmlSerializer(prmUser.GetType)
        Dim lWriteUserData As New System.IO.StringWriter
        Dim lstrUserString As String

        lSerializer.Serialize(lWriteUserData, prmUser)
        lstrUserString = lWriteUserData.ToString
        Session.Add(Constants.CONST_TYPE_SESSION_NAME, lstrUserString)
        Try
            ' TimeOut is read as minutes; if reading or applying it throws, the session gets 100
            ' minutes.
            Session.Timeout = Convert.ToInt32(ConfigurationSettings.AppSettings("TimeOut"))
        Catch ex As Exception
            Session.Timeout = 100
        End Try
    End Sub

End Class
