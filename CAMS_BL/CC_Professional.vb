Partial Public Class CC_Professional

    ''' <summary>The professional with the id, or Nothing.</summary>
    Public Function GetProfessionalByID(ByVal prmProfessionalId As Integer) As EC_Professional
        Dim ds As DataSet = dataBase.Fill(Nothing, "PROFESSIONALS", "select address, postcode, email, telephone from professionals where professionalid = @p0", prmProfessionalId)
        If ds.Tables(0).Rows.Count = 0 Then Return Nothing
        Dim dr As DataRow = ds.Tables(0).Rows(0)
        Dim oProfessional As New EC_Professional
        oProfessional.Address = dr("address").ToString
        oProfessional.Postcode = dr("postcode").ToString
        oProfessional.Email = dr("email").ToString
        oProfessional.Telephone = dr("telephone").ToString
        Return oProfessional
    End Function

End Class
