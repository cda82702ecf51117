Partial Public Class CC_User

#Region "Settings > Users"

    ''' <summary>One page of users (userid first) by login, which never changes, with the total in record_count; 0, 0 gives every user.</summary>
    Public Function GetUsers(ByVal nPage As Integer, ByVal nRecordsPerPage As Integer) As DataSet
        Return dataBase.FillPage("USERS", "select u.userid, u.surname, u.name, u.abbreviation, u.login, a.description as accessgroup, u.email, count(*) over () as record_count " &
                             "from users u join accessgroups a on a.idsequence = u.accessgroup order by u.login", nPage, nRecordsPerPage)
    End Function

    ''' <summary>The access groups (IDSEQUENCE = the group code, DESCRIPTION).</summary>
    Public Function GetDataForControls() As DataSet
        Return dataBase.Fill(Nothing, "ACCESSGROUPS", "select idsequence, description from accessgroups order by description")
    End Function

    ''' <summary>Adds the user; "USEREXISTS" when the abbreviation is used in the access group, "LOGINEXISTS" when the login is used.</summary>
    Public Function SaveUser(ByVal oUser As EC_User, ByRef strMessage As String) As Boolean
        Try
            If dataBase.Exists("select 1 from users where accessgroup = @p0 and abbreviation = @p1", oUser.AccessGroup, oUser.Abbreviation) Then
                strMessage = "USEREXISTS"
                Return False
            End If
            If dataBase.Exists("select 1 from users where login = @p0", oUser.Login) Then
                strMessage = "LOGINEXISTS"
                Return False
            End If
            dataBase.Execute("insert into users (login, password, name, surname, abbreviation, accessgroup, email, emailnotif, connectoutside, addedby) values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)",
                             oUser.Login, System.Text.Encoding.UTF8.GetBytes(oUser.Password), oUser.Name, oUser.Surname, oUser.Abbreviation, oUser.AccessGroup, oUser.Email, oUser.EmailNotif, oUser.ConnectOutside, oUser.AddedBy)
            Return True
        Catch ex As Exception
            strMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Updates the user; "ERROR_LOGIN" when the login changes; when the access group changes, "ERROR_HA"/"ERROR_TA"
    ''' if the user is the HA/TA of a case and "ERROR_GO" if the user advises a grant office.
    ''' </summary>
    Public Function UpdateUser(ByVal oUser As EC_User, ByRef strMessage As String) As Boolean
        Try
            Dim oOld As EC_User = GetUserByID(oUser.UserID)
            If oOld Is Nothing Then
                strMessage = "NOEXISTS"
                Return False
            End If
            If oOld.Login <> oUser.Login Then
                strMessage = "ERROR_LOGIN"
                Return False
            End If
            If oOld.AccessGroup <> oUser.AccessGroup Then
                If dataBase.Exists("select 1 from cases where ha = @p0", oUser.UserID) Then
                    strMessage = "ERROR_HA"
                    Return False
                End If
                If dataBase.Exists("select 1 from cases where ta = @p0", oUser.UserID) Then
                    strMessage = "ERROR_TA"
                    Return False
                End If
                If dataBase.Exists("select 1 from grantoffice_advisors where userid = @p0", oUser.UserID) Then
                    strMessage = "ERROR_GO"
                    Return False
                End If
            End If
            dataBase.Execute("update users set password = @p1, name = @p2, surname = @p3, abbreviation = @p4, accessgroup = @p5, email = @p6, emailnotif = @p7, connectoutside = @p8, changedby = @p9, datechanged = now() where userid = @p0",
                             oUser.UserID, System.Text.Encoding.UTF8.GetBytes(oUser.Password), oUser.Name, oUser.Surname, oUser.Abbreviation, oUser.AccessGroup, oUser.Email, oUser.EmailNotif, oUser.ConnectOutside, oUser.ChangedBy)
            Return True
        Catch ex As Exception
            strMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Deletes the user; refused (False) when no such user or while a case or grant office refers to the user.</summary>
    Public Function DeleteUser(ByVal oUser As EC_User, ByRef strMessage As String) As Boolean
        Return dataBase.ExecuteOnRecord("delete from users where userid = @p0", strMessage, oUser.UserID)
    End Function

#End Region

End Class
