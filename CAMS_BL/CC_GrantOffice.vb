Partial Public Class CC_GrantOffice

    ''' <summary>The grant offices the user advises (first table: GRANTOFFICEID, NAME).</summary>
    Public Function GetGrantOfficeByAdvisor(ByVal prmUserId As Integer) As DataSet
        Return dataBase.Fill(Nothing, "GO", "select g.grantofficeid, g.name from grantoffices g join grantoffice_advisors a on a.grantofficeid = g.grantofficeid where a.userid = @p0 order by g.name", prmUserId)
    End Function

    ''' <summary>The grant office with that abbreviation, or Nothing.</summary>
    Public Function GetGrantOfficeByID(ByVal prmGrantOfficeId As String) As EC_GrantOffice
        Dim ds As DataSet = dataBase.Fill(Nothing, "GO", "select grantofficeid, name, address, postcode from grantoffices where grantofficeid = @p0", prmGrantOfficeId)
        If ds.Tables(0).Rows.Count = 0 Then Return Nothing
        Dim dr As DataRow = ds.Tables(0).Rows(0)
        Return New EC_GrantOffice With {.GrantOfficeID = dr("grantofficeid").ToString, .Name = dr("name").ToString, .Address = dr("address").ToString, .Postcode = dr("postcode").ToString}
    End Function

End Class
