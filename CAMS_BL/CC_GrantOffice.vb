Partial Public Class CC_GrantOffice

    ''' <summary>The grant offices the user advises (first table: GRANTOFFICEID, NAME).</summary>
    Public Function GetGrantOfficeByAdvisor(ByVal prmUserId As Integer) As DataSet
        Return dataBase.Fill(Nothing, "GO", "select g.grantofficeid, g.name from grantoffices g join grantoffice_advisors a on a.grantofficeid = g.grantofficeid where a.userid = @p0 order by g.name", prmUserId)
    End Function

End Class
