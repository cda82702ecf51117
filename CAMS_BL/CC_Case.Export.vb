Partial Public Class CC_Case

    ' A case in the layout of the import workbook: CaseID, then its columns in the import's order, dates as
    ' dd-Mon-yyyy and codes (HA abbreviation, grant office, grant types, status, reason) as the import reads them.
    Private Const EXPORT_SELECT As String = "select c.caseid as ""CaseID"", cl.surname, cl.name, t.description as titledesc, cl.address, " &
        "to_char(cl.appldob, 'DD-Mon-YYYY') as dob, cl.telephone as tel, c.applidn, u.abbreviation as ha, to_char(c.ogrefsche, 'DD-Mon-YYYY') as schedule, " &
        "to_char(c.ogccontact, 'DD-Mon-YYYY') as client, to_char(c.ogcvisited, 'DD-Mon-YYYY') as visit, to_char(c.ogamdsche, 'DD-Mon-YYYY') as amended, " &
        "c.grantofficeid as go, c.granttypeid as gtype, c.ogrefnum as refnum, c.ogsgranttypeid as sgtype, c.ogsrefnum as srefnum, " &
        "to_char(c.appdate, 'DD-Mon-YYYY') as application, to_char(c.appaproval, 'DD-Mon-YYYY') as approved, to_char(c.apprevsch, 'DD-Mon-YYYY') as revised, " &
        "co.companyname as contractorname, to_char(c.sl21onsite, 'DD-Mon-YYYY') as onsite, to_char(c.wccos, 'DD-Mon-YYYY') as coms, " &
        "to_char(c.wccomp, 'DD-Mon-YYYY') as comp, c.wcovercost as ovcost, c.wcgrant as cgrant, c.wcsovercost as sovcost, c.wcsgrant as scgrant, c.status, " &
        "to_char(c.canceldate, 'DD-Mon-YYYY') as cancdate, c.reasonid as reasoncode, c.comments as comment " &
        "from cases c left join clients cl on cl.applidn = c.applidn left join titles t on t.idsequence = cl.title " &
        "left join users u on u.userid = c.ha left join contractors co on co.contractorid = c.contractorid "

    ''' <summary>The cases added from prmDateIni to prmDateEnd (dd/MM/yyyy) with the status ("All": any), in the import's layout.</summary>
    Public Function GetCasestoExport(ByVal prmDateIni As String, ByVal prmDateEnd As String, ByVal prmStatus As String) As DataSet
        Return dataBase.Fill(Nothing, "CASES", EXPORT_SELECT & "where c.dateadded::date between to_date(@p0, 'DD/MM/YYYY') and to_date(@p1, 'DD/MM/YYYY') " &
                             "and (@p2 = 'All' or c.status = @p2) order by c.caseid", prmDateIni, prmDateEnd, prmStatus)
    End Function

    ''' <summary>
    ''' The open cases a user works on, in the import's layout: an HA's (TA's) own cases in the HA (TA) stages;
    ''' for the other groups every open case.
    ''' </summary>
    Public Function GetWorkOffline(ByVal prmUserId As Integer, ByVal prmAccessGroup As String) As DataSet
        Dim strSql As String = EXPORT_SELECT & "where c.status not in ('CL', 'CA') "
        If prmAccessGroup = "HA" Or prmAccessGroup = "TA" Then
            strSql &= "and " & If(prmAccessGroup = "HA", "c.ha", "c.ta") & " = @p0 and c.stage in (select idsequence from stages where accessgroup = @p1) "
        End If
        Return dataBase.Fill(Nothing, "CASES", strSql & "order by c.caseid", prmUserId, prmAccessGroup)
    End Function

End Class
