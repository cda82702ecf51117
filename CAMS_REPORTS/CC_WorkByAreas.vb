''' <summary>
''' The cases added in a period (dd/MM/yyyy text) per grant office (area) by their stage.
''' </summary>
Public Class CC_WorkByAreas

#Region "Methods"

    ''' <summary>
    ''' First table: a caption row (Area, the stages, Total), then one row per grant office with
    ''' its cases at each stage and their total. Second table: one row of the totals.
    ''' </summary>
    Public Function GetWorkbyAreas(ByVal prmDateIni As String, ByVal prmDateEnd As String) As DataSet
        Dim dsData As New DataSet
        Dim dtAreas, dtTotals As DataTable

        dataBase.Fill(dsData, "AREAS", "select grantofficeid, name from grantoffices order by name")
        dataBase.Fill(dsData, "STAGES", "select idsequence, description from stages order by sortorder")
        dataBase.Fill(dsData, "COUNTS", "select grantofficeid, stage, count(*) from cases " &
                      "where cast(dateadded as date) between to_date(@p0::text, 'DD/MM/YYYY') and to_date(@p1::text, 'DD/MM/YYYY') " &
                      "group by grantofficeid, stage", prmDateIni, prmDateEnd)

        dtAreas = CrossTab.Build("Area", dsData.Tables("AREAS"), dsData.Tables("STAGES"), dsData.Tables("COUNTS"))
        dtAreas.TableName = "WORKBYAREAS"
        dtTotals = dtAreas.Clone
        dtTotals.TableName = "TOTALS"
        dtTotals.ImportRow(dtAreas.Rows(dtAreas.Rows.Count - 1))
        dtAreas.Rows.RemoveAt(dtAreas.Rows.Count - 1)

        Dim dsResult As New DataSet
        dsResult.Tables.Add(dtAreas)
        dsResult.Tables.Add(dtTotals)
        Return dsResult
    End Function

#End Region

End Class
