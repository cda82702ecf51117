Partial Public Class CC_User

    ''' <summary>
    ''' The columns FillUsers selects before its where clause; ToUser reads each of them by name, so
    ''' a column removed here breaks ToUser.
    ''' </summary>
    Private Const USER_COLUMNS As String = "select userid, login, password, name, surname, abbreviation, accessgroup, email, emailnotif, connectoutside, addedby, changedby from users"

    Public Function GetUserByLogin(ByVal prmLogin As String) As DataSet
        Return FillUsers(" where login = @p0", prmLogin)
    End Function

    Public Function GetUserObjectByLogin(ByVal prmLogin As String) As EC_User
        Return ToUser(GetUserByLogin(prmLogin))
    End Function

    Public Function GetUserByID(ByVal prmUserId As Integer) As EC_User
        Return ToUser(FillUsers(" where userid = @p0", prmUserId))
    End Function

    ''' <summary>
    ''' The users of the condition, with the password as Util.Encrypt gave it: the column keeps that
    ''' string's UTF-8 bytes, since it may hold character 0, which a text column refuses.
    ''' </summary>
    Private Function FillUsers(ByVal strWhere As String, ByVal prmValue As Object) As DataSet
        Dim ds As DataSet = dataBase.Fill(Nothing, "USERS", USER_COLUMNS & strWhere, prmValue)
        Dim dt As DataTable = ds.Tables(0)
        ' The bytes column is renamed so that a text column can take the name "password", which
        ' ToUser and the callers of GetUserByLogin read.
        dt.Columns("password").ColumnName = "passwordbytes"
        dt.Columns.Add("password", GetType(String))
        For Each dr As DataRow In dt.Rows
            ' Decodes each row's bytes as UTF-8, the reverse of the GetBytes call in SaveUser and
            ' UpdateUser.
            dr("password") = System.Text.Encoding.UTF8.GetString(dr("passwordbytes"))
        Next
        Return ds
    End Function

    Private Function ToUser(ByVal ds As DataSet) As EC_User
        ' No matching user gives Nothing; UpdateUser turns that into "NOEXISTS".
        If ds.Tables(0).Rows.Count = 0 Then Return Nothing
        ' Only the first row is read; SaveUser refuses a second user with the same login.
        Dim dr As DataRow = ds.Tables(0).Rows(0)
        Dim oUser As New EC_User
        oUser.UserID = dr("userid")
        oUser.Login = dr("login").ToString
        ' Reads the decoded text column that FillUsers added, not the stored bytes.
        oUser.Password = dr("password").ToString
        oUser.Name = dr("name").ToString
        oUser.Surname = dr("surname").ToString
        oUser.Abbreviation = dr("abbreviation").ToString
        oUser.AccessGroup = dr("accessgroup").ToString
        oUser.Email = dr("email").ToString
        oUser.EmailNotif = dr("emailnotif").ToString
        oUser.ConnectOutside = dr("connectoutside").ToString
        oUser.AddedBy = dr("addedby").ToString
        oUser.ChangedBy = dr("changedby").ToString
        Return oUser
    End Function

End Class
