' Stand-in for Microsoft Excel (Microsoft.Office.Interop.Excel): a workbook read whole into memory with
' ExcelDataReader (cell values and their number formats), or an HTML table saved as .xls, which Excel opens
' as a sheet of the table's text. Save writes the first sheet's displayed text as such an HTML table.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports ExcelDataReader

Namespace Microsoft.Office.Interop.Excel

    Public Class Workbook
        Private ReadOnly _path As String
        Private ReadOnly _owner As Workbooks
        Private ReadOnly _sheets As New Sheets

        Friend Sub New(ByVal path As String, ByVal owner As Workbooks)
            _path = path
            _owner = owner
            Using stream As FileStream = File.OpenRead(path)
                Dim head(3) As Byte
                stream.Read(head, 0, 4)
                stream.Position = 0
                ' An .xlsx (zip) has 1048576 rows, an .xls (a compound document or an HTML table) 65536.
                Dim maxRows As Integer = If(head(0) = &H50 AndAlso head(1) = &H4B, 1048576, 65536)
                Dim reader As IExcelDataReader
                Try
                    reader = ExcelReaderFactory.CreateReader(stream)
                Catch ex As Exceptions.HeaderException
                    stream.Position = 0
                    _sheets.Add(HtmlSheet(New StreamReader(stream).ReadToEnd, maxRows))
                    Return
                End Try
                Using reader
                    Do
                        Dim sheet As New Worksheet(reader.Name, maxRows)
                        While reader.Read()
                            Dim row(reader.FieldCount - 1) As Cell
                            For c As Integer = 0 To reader.FieldCount - 1
                                row(c) = New Cell With {.Value = reader.GetValue(c), .Format = reader.GetNumberFormatString(c)}
                            Next
                            sheet.Grid.Add(New List(Of Cell)(row))
                        End While
                        _sheets.Add(sheet)
                    Loop While reader.NextResult()
                End Using
            End Using
        End Sub

        ' The first table of an HTML page: a row a <tr>, a cell a <td> or <th>, its text without tags, HTML-decoded.
        Private Shared Function HtmlSheet(ByVal html As String, ByVal maxRows As Integer) As Worksheet
            Dim sheet As New Worksheet("Sheet1", maxRows)
            Dim options As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
            Dim table As String = Regex.Match(html, "<table\b.*?</table>", options).Value
            For Each tr As Match In Regex.Matches(table, "<tr\b.*?</tr>", options)
                Dim row As New List(Of Cell)
                For Each td As Match In Regex.Matches(tr.Value, "<t[dh]\b[^>]*>(.*?)</t[dh]>", options)
                    row.Add(New Cell With {.Value = WebUtility.HtmlDecode(Regex.Replace(td.Groups(1).Value, "<[^>]*>", ""))})
                Next
                sheet.Grid.Add(row)
            Next
            Return sheet
        End Function

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return _sheets
            End Get
        End Property

        Public Sub Save()
            Dim sb As New StringBuilder("<table>")
            Dim sheet As Worksheet = _sheets(1)
            For r As Integer = 1 To sheet.Grid.Count
                sb.Append("<tr>")
                For c As Integer = 1 To sheet.Grid(r - 1).Count
                    sb.Append("<td>").Append(WebUtility.HtmlEncode(sheet.CellText(r, c))).Append("</td>")
                Next
                sb.Append("</tr>").Append(vbCrLf)
            Next
            File.WriteAllText(_path, sb.Append("</table>").ToString, Encoding.UTF8)
        End Sub

        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then Save()
            _owner.Remove(Me)
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly _list As New List(Of Worksheet)

        Default Public ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                Return _list(CInt(Index) - 1)
            End Get
        End Property

        Friend Sub Add(ByVal sheet As Worksheet)
            _list.Add(sheet)
        End Sub
    End Class

    Friend Class Cell
        Public Value As Object
        Public Format As String
    End Class

End Namespace
