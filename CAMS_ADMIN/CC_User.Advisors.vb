Partial Public Class CC_User

    ''' <summary>The users of the access group (first table: USERID, FULLNAME), as the grant offices page lists its advisors.</summary>
    Public Function GetUsersByAccessGroup(ByVal prmAccessGroup As String) As DataSet
        Return dataBase.Fill(Nothing, "USERS", "select userid, fullname from users where accessgroup = @p0 order by fullname, userid", prmAccessGroup)
    End Function

End Class
