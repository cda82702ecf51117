Imports CAMS_ADMIN
Imports System
Imports System.Text
Imports System.IO
Imports System.Xml.Serialization
''' <summary>
''' Base class for the application's web pages. During Init it loads the application settings, sends
''' visitors who have no session to the login page, and registers the client-side input and trim
''' scripts on each page.
''' </summary>
Public Class CAMSBasePage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' These four fields are filled from AppSettings in InitializeProperties and are exposed
    ''' read-only. A field is Nothing when its key is missing from configuration.
    ''' </summary>
    Private _strAppName As String
    Private _strAppPath As String
    Private _strLogoPath As String
    Private _strAppVersion As String

    Public ReadOnly Property ApplicationName() As String
        Get
            Return _strAppName
        End Get
    End Property

    Public ReadOnly Property ApplicationPath() As String
        Get
            Return _strAppPath
        End Get
    End Property

    Public ReadOnly Property ApplicationVersion() As String
        Get
            Return _strAppVersion
        End Get
    End Property

    Public ReadOnly Property LogoPath() As String
        Get
            Return _strLogoPath
        End Get
    End Property



    ''' <summary>
    ''' Settings are loaded before the session check because RedirectToLogin builds its URL from
    ''' _strAppPath. If a redirect happens, Response.End stops the page before the scripts are
    ''' registered.
    ''' </summary>
    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        MyBase.OnInit(e)
        InitializeProperties()
        InitializeSession()
        RegisterJavascripts()
    End Sub

    Private Sub InitializeProperties()
        _strAppName = System.Configuration.ConfigurationSettings.AppSettings("AppName")
        _strAppPath = System.Configuration.ConfigurationSettings.AppSettings("AppPath")
        _strAppVersion = System.Configuration.ConfigurationSettings.AppSettings("AppVersion")
        _strLogoPath = System.Configuration.ConfigurationSettings.AppSettings("LogoPath")
    End Sub

    ''' <summary>
    ''' Registers four script blocks under fixed keys, so a second registration under the same key
    ''' is ignored. Trim calls RTrim and LTrim, so those two must stay registered alongside it.
    ''' </summary>
    Private Sub RegisterJavascripts()
        Dim strScript As New StringBuilder
        strScript.Append("<script language=""javascript"">")
        strScript.Append("var isIE = document.all?true:false;")
        strScript.Append("var isNS = document.layers?true:false;")
        ' fnOnlyDigits accepts key codes 48 to 57 and Enter (13). A dot (46) passes only when
        ' decReq is 'decOK' and the field has no dot yet. For example, "." is accepted after "12"
        ' but rejected after "1.2".
        strScript.Append("function fnOnlyDigits(e,decReq) {")
        strScript.Append("   var key = (isIE) ? window.event.keyCode : e.which;")
        strScript.Append("   var obj = (isIE) ? event.srcElement : e.target;")
        strScript.Append("   var isNum = (key > 47 && key < 58 || key==13) ? true:false;")
        strScript.Append("   var dotOK = (key==46 && decReq=='decOK' && (obj.value.indexOf(""."")<0 || obj.value.length==0)) ? true:false;")
        strScript.Append("   window.event.keyCode = (!isNum && !dotOK && isIE) ? 0:key;")
        strScript.Append("   e.which = (!isNum && !dotOK && isNS) ? 0:key;")
        strScript.Append("   return (isNum || dotOK);")
        strScript.Append("}")
        strScript.Append("</script>")
        Me.Page.RegisterClientScriptBlock("fnOnlyDigits", strScript.ToString)

        strScript = New StringBuilder
        strScript.Append("<script language=""javascript"">")
        strScript.Append("   function Trim(Trim_VALUE){")
        strScript.Append("       if(Trim_VALUE.length < 1){" & vbTab & "return""""; }")
        strScript.Append("       Trim_VALUE = RTrim(Trim_VALUE);")
        strScript.Append("       Trim_VALUE = LTrim(Trim_VALUE);")
        strScript.Append("       if(Trim_VALUE==""""){ return """";}")
        strScript.Append("       else{ return Trim_VALUE;}")
        strScript.Append("   }")
        strScript.Append("</script>")
        Me.Page.RegisterClientScriptBlock("Trim", strScript.ToString)

        strScript = New StringBuilder
        strScript.Append("<script language=""javascript"">")
        ' RTrim strips only character 32, scanning from the end. For "ab  ", iTemp skips positions
        ' 3 and 2 and stops at 'b', which returns substring(0,2), "ab". A value made only of
        ' spaces returns "".
        strScript.Append("   function RTrim(VALUE){")
        strScript.Append("       var w_space = String.fromCharCode(32);")
        strScript.Append("       var v_length = VALUE.length;")
        strScript.Append("       var strTemp = """";")
        strScript.Append("       if(v_length < 0){return"""";}")
        strScript.Append("       var iTemp = v_length -1;")
        strScript.Append("       while(iTemp > -1){")
        strScript.Append("       if(VALUE.charAt(iTemp) == w_space){}")
        strScript.Append("       else{strTemp = VALUE.substring(0,iTemp +1);")
        strScript.Append("       break;}")
        strScript.Append("       iTemp = iTemp-1;}")
        strScript.Append("       return strTemp;")
        strScript.Append("   }")
        strScript.Append("</script>")
        Me.Page.RegisterClientScriptBlock("RTrim", strScript.ToString)

        strScript = New StringBuilder
        strScript.Append("<script language=""javascript"">")
        ' LTrim mirrors RTrim from the start. It keeps everything from the first non-space
        ' character to the end.
        strScript.Append("   function LTrim(VALUE){")
        strScript.Append("       var w_space = String.fromCharCode(32);")
        strScript.Append("       if(v_length < 1){return"""";}")
        strScript.Append("       var v_length = VALUE.length;")
        strScript.Append("       var strTemp = """";")
        strScript.Append("       var iTemp = 0;")
        strScript.Append("       while(iTemp < v_length){")
        strScript.Append("       if(VALUE.charAt(iTemp) == w_space){}")
        strScript.Append("       else{strTemp = VALUE.substring(iTemp,v_length);")
        strScript.Append("       break;}")
        strScript.Append("       iTemp = iTemp + 1;}")
        strScript.Append("       return strTemp;")
        strScript.Append("   }")
        strScript.Append("</script>")
        Me.Page.RegisterClientScriptBlock("LTrim", strScript.ToString)
    End Sub

    ''' <summary>
    ''' Writes a script that sets window.parent.location, so an enclosing frameset navigates as a
    ''' whole, then ends the response. Nothing for an Integer is 0, so an error number of 0 cannot
    ''' be sent and omits errid. AppPath is concatenated as is, so it must end with "/".
    ''' </summary>
    Protected Sub RedirectToLogin(Optional ByVal nErrorNumber As Integer = Nothing)
        Dim strScript As New StringBuilder
        strScript.Append("<script language=""javascript"">")
        If nErrorNumber <> Nothing Then
            strScript.Append("     window.parent.location=""" & _strAppPath & "frmLogin.aspx?errid=" & nErrorNumber.ToString & """")
        Else
            strScript.Append("     window.parent.location=""" & _strAppPath & "frmLogin.aspx""")
        End If
        strScript.Append("</script>")
        Response.Write(strScript.ToString)
        Response.End()
    End Sub

    Protected Sub RedirectToHome()
        Response.Redirect(_strAppPath + "frmHome.aspx", True)
    End Sub

    ''' <summary>
    ''' A blank or whitespace-only message ID does nothing, and execution continues in the caller.
    ''' strParams is appended directly after errid, so it must start with "&amp;".
    ''' </summary>
    Protected Sub RedirectToMsgPage(ByVal strMsgID As String, Optional ByVal strParams As String = "")
        If Not strMsgID.Trim.Equals(String.Empty) Then
            Response.Redirect(_strAppPath + "frmMessage.aspx?redirect=" + Me.Request.Path + "&errid=" + strMsgID + strParams, True)
        End If
    End Sub

    ''' <summary>
    ''' Both access helpers create a fresh CC_Security for each call and return its answer
    ''' unchanged.
    ''' </summary>
    Public Function GetControlID(ByVal prmControlName As String) As String
        Dim objAdmin As New CAMS_ADMIN.CC_Security
        Return objAdmin.GetControlID(prmControlName)
    End Function

    Public Function HasAccessTo(ByVal prmPageId As String, ByVal prmAccessGroupId As String) As Boolean
        Dim objAdmin As New CAMS_ADMIN.CC_Security
        Return objAdmin.GetHasAccessToControl(prmPageId, prmAccessGroupId)
    End Function

    ''' <summary>
    ''' A missing session entry sends the user to login with the access-denied error, which ends the
    ''' response during Init.
    ''' </summary>
    Private Sub InitializeSession()
        If Me.Session.Item(Constants.CONST_TYPE_SESSION_NAME) Is Nothing Then
            RedirectToLogin(Constants.CONST_ERROR_ACCESSDENIED_TOAPP)
        End If
    End Sub

    ''' <summary>
    ''' The session entry holds an EC_User serialized as XML, and it is deserialized on every call.
    ''' Changes to the returned object are therefore not written back to the session. Any failure,
    ''' including a missing entry, redirects to login.
    ''' </summary>
    Protected Function GetUserFromSession() As EC_User
        Try
            Dim userFromSession As EC_User
            Dim userSerializer As New XmlSerializer(GetType(EC_User))
            Dim userReader As New StringReader(Me.Session.Item(Constants.CONST_TYPE_SESSION_NAME))
            userFromSession = CType(userSerializer.Deserialize(userReader), EC_User)
            If Not userFromSession Is Nothing Then
                Return userFromSession
            Else
                Throw New Exception("User session is not referenced.")
            End If
        Catch e As Exception
            RedirectToLogin()
        End Try
    End Function

    ''' <summary>
    ''' Clears and abandons the session, and passes any exception back to the caller.
    ''' </summary>
    Protected Function Logout()
        Try
            Session.Clear()
            Session.Abandon()
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
