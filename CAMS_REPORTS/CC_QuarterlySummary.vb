''' <summary>
''' The quarterly summary: each table has a caption column (DESCRIPTION) and one column per quarter
''' (Q1 to Q4); a quarter whose dates are not set in EC_Quarters gives NULL.
''' </summary>
Public Class CC_QuarterlySummary

#Region "Constants"
    Private Const VISIT_TARGET As Integer = 1
    ' The quarter bounds are the parameters @p0 to @p7; the captions and other values follow.
    Private Const QUARTERS_SQL As String = "with q as (select " &
        "to_date(@p0::text, 'DD/MM/YYYY') as i1, to_date(@p1::text, 'DD/MM/YYYY') as e1, " &
        "to_date(@p2::text, 'DD/MM/YYYY') as i2, to_date(@p3::text, 'DD/MM/YYYY') as e2, " &
        "to_date(@p4::text, 'DD/MM/YYYY') as i3, to_date(@p5::text, 'DD/MM/YYYY') as e3, " &
        "to_date(@p6::text, 'DD/MM/YYYY') as i4, to_date(@p7::text, 'DD/MM/YYYY') as e4) "
#End Region

#Region "Methods"

    ''' <summary>Visits made, applications made and applications approved in each quarter.</summary>
    Public Function GetTableA(ByVal prmQuarters As EC_Quarters) As DataSet
        Return Fill("TABLEA", QUARTERS_SQL & CountRow(8, "ogcvisited") & " union all " & CountRow(9, "appdate") & " union all " & CountRow(10, "appaproval"),
                    prmQuarters, "Visits", "Applications", "Approvals")
    End Function

    ''' <summary>SL21s issued and completions paid in each quarter.</summary>
    Public Function GetTableB(ByVal prmQuarters As EC_Quarters) As DataSet
        Return Fill("TABLEB", QUARTERS_SQL & CountRow(8, "appsl21") & " union all " & CountRow(9, "wccomp"), prmQuarters, "SL21s issued", "Completions")
    End Function

    ''' <summary>
    ''' Exactly two rows over the cases completed (paid) in each quarter: the over cost, and the grant
    ''' it is a percentage of (simultaneous grants included).
    ''' </summary>
    Public Function GetGCDetails(ByVal prmQuarters As EC_Quarters) As DataSet
        Return Fill("GCDETAILS", QUARTERS_SQL &
                    SumRow(8, "coalesce(wcovercost, 0) + coalesce(wcsovercost, 0)") & " union all " &
                    SumRow(9, "coalesce(wcgrant, 0) + coalesce(wcsgrant, 0)"), prmQuarters, "Over cost", "Grant")
    End Function

    ''' <summary>One row per grant type: the applications of that type approved in each quarter.</summary>
    Public Function GetGrantTypes(ByVal prmQuarters As EC_Quarters) As DataSet
        Return Fill("GRANTTYPES", QUARTERS_SQL & "select g.granttypeid as description, " &
                    Quarters("(select count(*) from cases c where c.granttypeid = g.granttypeid and c.appaproval between i{0} and e{0})") &
                    " from granttypes g, q order by g.granttypeid", prmQuarters)
    End Function

    ''' <summary>One row: of the visits made in each quarter, the percentage made by their target.</summary>
    Public Function GetPercentageOfVisitsComp(ByVal prmQuarters As EC_Quarters) As DataSet
        Return Fill("VISITS", QUARTERS_SQL & "select @p8::text as description, " &
                    Quarters("(select round(100.0 * count(*) filter (where actual <= target) / nullif(count(*), 0), 2) from case_targets where reminderid = @p9 and actual between i{0} and e{0})") &
                    " from q", prmQuarters, "Visits made on time", VISIT_TARGET)
    End Function

    Private Function CountRow(ByVal prmCaption As Integer, ByVal prmDateColumn As String) As String
        Return "select @p" & prmCaption & "::text as description, " & Quarters("(select count(*) from cases where " & prmDateColumn & " between i{0} and e{0})") & " from q"
    End Function

    Private Function SumRow(ByVal prmCaption As Integer, ByVal prmAmount As String) As String
        Return "select @p" & prmCaption & "::text as description, " & Quarters("(select coalesce(sum(" & prmAmount & "), 0) from cases where wccomp between i{0} and e{0})") & " from q"
    End Function

    ''' <summary>The four quarter columns of a figure whose SQL names the quarter number as {0}.</summary>
    Private Function Quarters(ByVal prmFigure As String) As String
        Dim strColumns As New System.Text.StringBuilder
        For n As Integer = 1 To 4
            If n > 1 Then strColumns.Append(", ")
            strColumns.Append("case when i" & n & " is not null then " & String.Format(prmFigure, n) & " end as q" & n)
        Next
        Return strColumns.ToString
    End Function

    Private Function Fill(ByVal prmTable As String, ByVal strSql As String, ByVal prmQuarters As EC_Quarters, ByVal ParamArray prmValues() As Object) As DataSet
        Dim values As New List(Of Object)
        With prmQuarters
            values.AddRange(New Object() {.Q1DateIni, .Q1DateEnd, .Q2DateIni, .Q2DateEnd, .Q3DateIni, .Q3DateEnd, .Q4DateIni, .Q4DateEnd})
        End With
        values.AddRange(prmValues)
        Return dataBase.Fill(Nothing, prmTable, strSql, values.ToArray)
    End Function

#End Region

End Class
