''' <summary>The contractors (minimal version for the reports: the members they call).</summary>
Public Class CC_Contractor

#Region "Methods"

    ''' <summary>
    ''' A page of contractors by company name (first table: CONTRACTORID, COMPANYNAME, record_count);
    ''' page 0 with 0 records per page gives them all.
    ''' </summary>
    Public Function GetContractors(ByVal prmPage As Integer, ByVal prmRecordsPerPage As Integer) As DataSet
        Dim strSql As String = "select contractorid, companyname, count(*) over () as record_count from contractors order by companyname"
        If prmRecordsPerPage = 0 Then Return dataBase.Fill(Nothing, "CONTRACTORS", strSql)
        Return dataBase.Fill(Nothing, "CONTRACTORS", strSql & " limit @p0 offset @p1", prmRecordsPerPage, Math.Max(prmPage - 1, 0) * prmRecordsPerPage)
    End Function

    ''' <summary>The contractor with the id, or Nothing.</summary>
    Public Function GetContractorByID(ByVal prmContractorId As Integer) As EC_Contractor
        Dim ds As DataSet = dataBase.Fill(Nothing, "CONTRACTOR", "select contractorid, companyname from contractors where contractorid = @p0", prmContractorId)
        If ds.Tables(0).Rows.Count = 0 Then Return Nothing
        Dim objContractor As New EC_Contractor
        With ds.Tables(0).Rows(0)
            objContractor.ContractorId = CInt(.Item("contractorid"))
            objContractor.CompanyName = .Item("companyname").ToString
        End With
        Return objContractor
    End Function

#End Region

End Class
