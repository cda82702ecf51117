''' <summary>The contractors' workload: their open cases by stage.</summary>
Public Class CC_ContractorWork

#Region "Constants"
    Private Const STAGE_SL21 As String = "SL21"
    Private Const STAGE_ONSITE As String = "OS"
    Private Const STATUS_CLOSED As String = "CL"
    Private Const STATUS_CANCELLED As String = "CA"
#End Region

#Region "Methods"

    ''' <summary>
    ''' First table, one row per contractor: COMPANYNAME, SL21 and OS (its open cases at those stages) and
    ''' TOTAL (its share of all of them, as a percentage). Second table, one row: TOTSL21, TOTOS.
    ''' </summary>
    Public Function GetContractorWorkLoad() As DataSet
        Dim dsData As New DataSet
        dataBase.Fill(dsData, "WORKLOAD", "select ct.companyname, count(c.caseid) filter (where c.stage = @p0) as sl21, " &
                      "count(c.caseid) filter (where c.stage = @p1) as os, " &
                      "coalesce(round(100.0 * count(c.caseid) / nullif(sum(count(c.caseid)) over (), 0), 2), 0) as total " &
                      "from contractors ct left join cases c on c.contractorid = ct.contractorid and c.stage in (@p0, @p1) and c.status not in (@p2, @p3) " &
                      "group by ct.contractorid, ct.companyname order by ct.companyname", STAGE_SL21, STAGE_ONSITE, STATUS_CLOSED, STATUS_CANCELLED)
        dataBase.Fill(dsData, "TOTALS", "select count(*) filter (where stage = @p0) as totsl21, count(*) filter (where stage = @p1) as totos " &
                      "from cases where contractorid is not null and status not in (@p2, @p3)", STAGE_SL21, STAGE_ONSITE, STATUS_CLOSED, STATUS_CANCELLED)
        Return dsData
    End Function

    ''' <summary>One row per stage: STAGE (its description) and CASES (the contractor's cases at it).</summary>
    Public Function GetContractorWorkLoadPerStage(ByVal prmContractorId As Integer) As DataSet
        Return dataBase.Fill(Nothing, "STAGES", "select s.description as stage, count(c.caseid) as cases " &
                             "from stages s left join cases c on c.stage = s.idsequence and c.contractorid = @p0 " &
                             "group by s.idsequence, s.description, s.sortorder order by s.sortorder", prmContractorId)
    End Function

#End Region

End Class
