''' <summary>
''' Targets met and not met per grant type, for the application (reminder 2) and completion
''' (reminder 4) targets of case_targets that fall in a period given as dd/MM/yyyy text. A target is
''' met when its actual date is on or before it; not met when the actual date is later, or when
''' there is none and the target is today or past; otherwise it is still pending.
''' </summary>
Public Class CC_TargetsMet

#Region "Constants"
    Private Const APPLICATION_TARGET As Integer = 2
    Private Const COMPLETION_TARGET As Integer = 4
#End Region

#Region "Methods"

    ''' <summary>First table: GRANTTYPE, CASES, MET, NOTMET, CASESONTARGET (percentage met).</summary>
    Public Function GetAppTargets(ByVal prmDateIni As String, ByVal prmDateEnd As String) As DataSet
        Return GetTargets(APPLICATION_TARGET, prmDateIni, prmDateEnd)
    End Function

    ''' <summary>The same columns for the completion targets.</summary>
    Public Function GetCOMPTargets(ByVal prmDateIni As String, ByVal prmDateEnd As String) As DataSet
        Return GetTargets(COMPLETION_TARGET, prmDateIni, prmDateEnd)
    End Function

    Private Function GetTargets(ByVal prmReminderId As Integer, ByVal prmDateIni As String, ByVal prmDateEnd As String) As DataSet
        Dim strSql As String = "select c.granttypeid as granttype, count(*) as cases, " &
            "count(*) filter (where t.actual <= t.target) as met, " &
            "count(*) filter (where t.actual > t.target or (t.actual is null and current_date >= t.target)) as notmet, " &
            "round(100.0 * count(*) filter (where t.actual <= t.target) / count(*), 2) as casesontarget " &
            "from case_targets t join cases c on c.caseid = t.caseid " &
            "where t.reminderid = @p0 and t.target between to_date(@p1::text, 'DD/MM/YYYY') and to_date(@p2::text, 'DD/MM/YYYY') " &
            "group by c.granttypeid order by c.granttypeid"
        Return dataBase.Fill(Nothing, "TARGETS", strSql, prmReminderId, prmDateIni, prmDateEnd)
    End Function

#End Region

End Class
