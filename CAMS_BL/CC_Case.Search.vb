Partial Public Class CC_Case

#Region "Case searches"

    ''' <summary>True when a case with the id exists (ids compare without regard to case).</summary>
    Public Function CaseExists(ByVal prmCaseId As String) As Boolean
        Return dataBase.Exists("select 1 from cases where upper(caseid) = upper(@p0)", prmCaseId)
    End Function

    ''' <summary>
    ''' One page (1-based) of the cases matching every criterion given; an empty criterion is not
    ''' applied. Page and size 0 return all rows. Ref. num, surname, address and postcode match any
    ''' part of the value; with prmSimRefNum / prmSimGT "Y" the simultaneous reference number /
    ''' grant type of the case is searched instead of its own. prmIsFromMyCases "Y" tells that the
    ''' call lists a user's cases: the user is then given as prmHA or prmTA like any other criterion.
    ''' Every row carries record_count, the number of matching rows over all pages, as a decimal:
    ''' the pages divide it by the page size and round the quotient with Decimal.Round.
    ''' </summary>
    Public Function GetCases(ByVal prmPage As Integer, ByVal prmRecordsPerPage As Integer, ByVal prmIsFromMyCases As String, _
                             ByVal prmCaseId As String, ByVal prmRefNum As String, ByVal prmSimRefNum As String, _
                             ByVal prmGT As String, ByVal prmSimGT As String, ByVal prmSurname As String, _
                             ByVal prmAddress As String, ByVal prmPostcode As String, ByVal prmStatus As String, _
                             ByVal prmGO As String, ByVal prmStage As String, ByVal prmHA As String, _
                             ByVal prmTA As String, ByVal prmContractor As String) As DataSet
        Dim values As New List(Of Object)
        Dim strWhere As String = " where 1 = 1"

        dataBase.AddCondition(strWhere, values, "upper(c.caseid) = upper(@p{0})", prmCaseId)
        dataBase.AddCondition(strWhere, values, If(prmSimRefNum = "Y", "c.ogsrefnum", "c.ogrefnum") & " ilike '%' || @p{0} || '%'", prmRefNum)
        dataBase.AddCondition(strWhere, values, If(prmSimGT = "Y", "c.ogsgranttypeid", "c.granttypeid") & " = @p{0}", prmGT)
        dataBase.AddCondition(strWhere, values, "cl.surname ilike '%' || @p{0} || '%'", prmSurname)
        dataBase.AddCondition(strWhere, values, "cl.address ilike '%' || @p{0} || '%'", prmAddress)
        dataBase.AddCondition(strWhere, values, "cl.postcode ilike '%' || @p{0} || '%'", prmPostcode)
        dataBase.AddCondition(strWhere, values, "c.status = @p{0}", prmStatus)
        dataBase.AddCondition(strWhere, values, "c.grantofficeid = @p{0}", prmGO)
        dataBase.AddCondition(strWhere, values, "c.stage = @p{0}", prmStage)
        If prmHA <> "" Then dataBase.AddCondition(strWhere, values, "c.ha = @p{0}", Convert.ToInt32(prmHA))
        If prmTA <> "" Then dataBase.AddCondition(strWhere, values, "c.ta = @p{0}", Convert.ToInt32(prmTA))
        If prmContractor <> "" Then dataBase.AddCondition(strWhere, values, "c.contractorid = @p{0}", Convert.ToInt32(prmContractor))

        Dim strSql As String = "select c.caseid, cl.surname, cl.name, cl.address, cl.postcode, s.status, c.stage, c.granttypeid, " & _
            "g.name as grantoffice, ha.fullname as haname, ta.fullname as taname, co.companyname as contractor, " & _
            "(count(*) over ())::numeric as record_count " & _
            "from cases c join casestatus s on s.idsequence = c.status " & _
            "left join clients cl on cl.applidn = c.applidn " & _
            "left join grantoffices g on g.grantofficeid = c.grantofficeid " & _
            "left join users ha on ha.userid = c.ha " & _
            "left join users ta on ta.userid = c.ta " & _
            "left join contractors co on co.contractorid = c.contractorid" & _
            strWhere & " order by c.caseid"
        Return dataBase.FillPage("CASES", strSql, prmPage, prmRecordsPerPage, values.ToArray)
    End Function

#End Region

End Class
