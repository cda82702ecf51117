''' <summary>
''' Cases per grant type (rows) and grant office (area, columns), each table with its caption row
''' and totals row.
''' </summary>
Public Class CC_GTByIndAreas

#Region "Constants"
    Private Const STATUS_CLOSED As String = "CL"
    Private Const STATUS_CANCELLED As String = "CA"
#End Region

#Region "Methods"

    ''' <summary>The workload now: the cases neither closed nor cancelled. It takes no period.</summary>
    Public Function PrepareTableSummWorkLoad(ByVal prmDateIni As String, ByVal prmDateEnd As String) As DataSet
        Return Prepare("status not in (@p0, @p1)", STATUS_CLOSED, STATUS_CANCELLED)
    End Function

    ''' <summary>The cases whose SL21 was issued in the period.</summary>
    Public Function PrepareTableGTonSL21(ByVal prmDateIni As String, ByVal prmDateEnd As String) As DataSet
        Return Prepare(InPeriod("appsl21"), prmDateIni, prmDateEnd)
    End Function

    ''' <summary>The cases that went on site in the period.</summary>
    Public Function PrepareTableGTonSite(ByVal prmDateIni As String, ByVal prmDateEnd As String) As DataSet
        Return Prepare(InPeriod("sl21onsite"), prmDateIni, prmDateEnd)
    End Function

    ''' <summary>The cases completed on site in the period.</summary>
    Public Function PrepareTableGTCompOnSite(ByVal prmDateIni As String, ByVal prmDateEnd As String) As DataSet
        Return Prepare(InPeriod("wccos"), prmDateIni, prmDateEnd)
    End Function

    Private Function InPeriod(ByVal prmDateColumn As String) As String
        Return prmDateColumn & " between to_date(@p0::text, 'DD/MM/YYYY') and to_date(@p1::text, 'DD/MM/YYYY')"
    End Function

    Private Function Prepare(ByVal strWhere As String, ByVal ParamArray prmValues() As Object) As DataSet
        Dim dsData As New DataSet
        dataBase.Fill(dsData, "GRANTTYPES", "select granttypeid, granttypeid as caption from granttypes order by granttypeid")
        dataBase.Fill(dsData, "AREAS", "select grantofficeid, name from grantoffices order by name")
        dataBase.Fill(dsData, "COUNTS", "select granttypeid, grantofficeid, count(*) from cases where " & strWhere & " group by granttypeid, grantofficeid", prmValues)

        Dim dsResult As New DataSet
        dsResult.Tables.Add(CrossTab.Build("Grant Type", dsData.Tables("GRANTTYPES"), dsData.Tables("AREAS"), dsData.Tables("COUNTS")))
        Return dsResult
    End Function

#End Region

End Class
