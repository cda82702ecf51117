Partial Public Class CC_User

    ''' <summary>The users who asked for the case notifications and have an email (USERID, EMAIL).</summary>
    Public Function GetManagersToNotify() As DataSet
        Return dataBase.Fill(Nothing, "MANAGERS", "select userid, email from users where emailnotif = 'Y' and email <> '' order by userid")
    End Function

End Class
