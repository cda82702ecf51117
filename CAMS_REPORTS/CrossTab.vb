''' <summary>
''' Builds the count tables of the area reports, whose pages print the rows as they come: a caption
''' row, one row per row key with its count under each column key and their total, and a totals row.
''' </summary>
Friend Module CrossTab

    ''' <param name="dtRows">Row keys and captions (first two columns).</param>
    ''' <param name="dtColumns">Column keys and captions (first two columns).</param>
    ''' <param name="dtCounts">Row key, column key and count; keys not listed are left out.</param>
    Friend Function Build(ByVal prmCorner As String, ByVal dtRows As DataTable, ByVal dtColumns As DataTable, ByVal dtCounts As DataTable) As DataTable
        Dim dtResult As New DataTable("CROSSTAB")
        Dim counts As New Dictionary(Of String, Integer)
        Dim totals(dtColumns.Rows.Count) As Integer
        Dim drCaptions As DataRow

        For Each drCount As DataRow In dtCounts.Rows
            counts(drCount(0).ToString & vbTab & drCount(1).ToString) = Convert.ToInt32(drCount(2))
        Next

        dtResult.Columns.Add("CAPTION")
        For c As Integer = 0 To dtColumns.Rows.Count - 1
            dtResult.Columns.Add("C" & c)
        Next
        dtResult.Columns.Add("TOTAL")

        drCaptions = dtResult.NewRow
        drCaptions(0) = prmCorner
        For c As Integer = 0 To dtColumns.Rows.Count - 1
            drCaptions(c + 1) = dtColumns.Rows(c)(1).ToString
        Next
        drCaptions("TOTAL") = "Total"
        dtResult.Rows.Add(drCaptions)

        For Each drKey As DataRow In dtRows.Rows
            Dim drResult As DataRow = dtResult.NewRow
            Dim nRow As Integer = 0
            drResult(0) = drKey(1).ToString
            For c As Integer = 0 To dtColumns.Rows.Count - 1
                Dim n As Integer = 0
                counts.TryGetValue(drKey(0).ToString & vbTab & dtColumns.Rows(c)(0).ToString, n)
                drResult(c + 1) = n
                nRow += n
                totals(c) += n
            Next
            drResult("TOTAL") = nRow
            totals(dtColumns.Rows.Count) += nRow
            dtResult.Rows.Add(drResult)
        Next

        Dim drTotals As DataRow = dtResult.NewRow
        drTotals(0) = "Total"
        For c As Integer = 0 To dtColumns.Rows.Count
            drTotals(c + 1) = totals(c)
        Next
        dtResult.Rows.Add(drTotals)
        Return dtResult
    End Function

End Module
