Partial Public Class CC_Client

    ''' <summary>The client with that NI number, or Nothing.</summary>
    Public Function GetClientByID(ByVal prmClientId As String) As EC_Client
        Dim ds As DataSet = dataBase.Fill(Nothing, "CLIENT", "select applidn, name, surname, address, postcode from clients where applidn = @p0", prmClientId)
        If ds.Tables(0).Rows.Count = 0 Then Return Nothing
        Dim dr As DataRow = ds.Tables(0).Rows(0)
        Return New EC_Client With {.ApplIDN = dr("applidn").ToString, .Name = dr("name").ToString, .Surname = dr("surname").ToString,
                                   .Address = dr("address").ToString, .Postcode = dr("postcode").ToString}
    End Function

End Class
