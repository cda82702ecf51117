' Stand-in for Microsoft Excel (Microsoft.Office.Interop.Excel): a worksheet's cells in memory, shown as
' Excel displays them (dates and numbers through their number format).
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Excel

    Public Class Worksheet
        Friend ReadOnly Grid As New List(Of List(Of Cell))
        Friend ReadOnly MaxRows As Integer

        Friend Sub New(ByVal sheetName As String, ByVal rows As Integer)
            Name = sheetName
            MaxRows = rows
        End Sub

        Public Property Name As String

        ''' <summary>An address such as "A1", "A1:AG1", "Z:AC" or "A:E, G:I" (areas separated by commas).</summary>
        Public ReadOnly Property Range(ByVal Cell1 As Object) As Range
            Get
                Dim areas As New List(Of Integer())
                For Each part As String In CStr(Cell1).Split(","c)
                    Dim ends() As String = part.Trim.ToUpper.Split(":"c)
                    Dim a() As Integer = ParseCell(ends(0), 1)
                    Dim b() As Integer = ParseCell(ends(ends.Length - 1), MaxRows)
                    areas.Add(New Integer() {a(0), a(1), b(0), b(1)})
                Next
                Return New Range(Me, areas)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, New List(Of Integer()) From {New Integer() {1, 1, MaxRows, Integer.MaxValue}})
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me, New List(Of Integer()) From {New Integer() {1, 1, MaxRows, Integer.MaxValue}}, True)
            End Get
        End Property

        ' "AD12" -> {12, 30}; a column alone takes the given row.
        Private Shared Function ParseCell(ByVal address As String, ByVal defaultRow As Integer) As Integer()
            Dim m As Match = Regex.Match(address, "^([A-Z]+)(\d*)$")
            Dim col As Integer = 0
            For Each ch As Char In m.Groups(1).Value
                col = col * 26 + (AscW(ch) - 64)
            Next
            Return New Integer() {If(m.Groups(2).Value = "", defaultRow, CInt(m.Groups(2).Value)), col}
        End Function

        Friend Function GetCell(ByVal r As Integer, ByVal c As Integer, Optional ByVal create As Boolean = False) As Cell
            If create Then
                While Grid.Count < r : Grid.Add(New List(Of Cell)) : End While
                While Grid(r - 1).Count < c : Grid(r - 1).Add(New Cell) : End While
            End If
            If r > Grid.Count OrElse c > Grid(r - 1).Count Then Return Nothing
            Return Grid(r - 1)(c - 1)
        End Function

        ''' <summary>The cell's text as Excel shows it.</summary>
        Friend Function CellText(ByVal r As Integer, ByVal c As Integer) As String
            Dim cell As Cell = GetCell(r, c)
            If cell Is Nothing OrElse cell.Value Is Nothing OrElse IsDBNull(cell.Value) Then Return String.Empty
            Dim v As Object = cell.Value
            If TypeOf v Is String Then Return CStr(v)
            If TypeOf v Is Boolean Then Return If(CBool(v), "TRUE", "FALSE")
            Dim fmt As String = Regex.Replace(If(cell.Format, "General").Split(";"c)(0), "\[[^\]]*\]", "")
            If TypeOf v Is DateTime Then
                Dim dateFormat As String = NetDateFormat(fmt)
                If dateFormat IsNot Nothing Then Return CDate(v).ToString(dateFormat, CultureInfo.InvariantCulture)
                v = CDate(v).ToOADate()
            End If
            Dim d As Double = Convert.ToDouble(v, CultureInfo.InvariantCulture)
            If fmt <> "" AndAlso fmt <> "General" AndAlso fmt <> "@" Then
                Try
                    ' Excel formats numbers by its own number-format rules, using the user's
                    ' regional separators. Here the Excel code is passed to .NET's custom numeric
                    ' formatting with the invariant culture. Codes that .NET reads differently
                    ' show differently, and a code that raises FormatException falls back to the
                    ' General text below.
                    Return d.ToString(fmt, CultureInfo.InvariantCulture)
                Catch ex As FormatException
                End Try
            End If
            ' Excel's General format shows about eleven significant digits and switches to
            ' scientific notation for very large or very small numbers. This stub always writes
            ' plain decimals with up to ten decimal places.
            Return d.ToString("0.##########", CultureInfo.InvariantCulture)
        End Function

        ' An Excel date format (dd-mmm-yyyy, d/m/yy h:mm AM/PM, ...) as a .NET one; Nothing when it shows no date or time.
        Private Shared Function NetDateFormat(ByVal fmt As String) As String
            Dim sb As New StringBuilder
            Dim hasDate As Boolean = False
            Dim lastToken As Char = " "c
            Dim ampm As Boolean = fmt.ToUpper.Contains("AM/PM")
            Dim i As Integer = 0
            While i < fmt.Length
                Dim ch As Char = fmt(i)
                Dim lc As Char = Char.ToLower(ch)
                If ch = "\"c AndAlso i + 1 < fmt.Length Then
                    sb.Append("\"c).Append(fmt(i + 1))
                    i += 2
                ElseIf ch = """"c Then
                    Dim j As Integer = fmt.IndexOf(""""c, i + 1)
                    If j < 0 Then j = fmt.Length
                    sb.Append("'").Append(fmt.Substring(i + 1, j - i - 1)).Append("'")
                    i = j + 1
                ElseIf fmt.Substring(i).ToUpper.StartsWith("AM/PM") Then
                    sb.Append("tt")
                    i += 5
                ElseIf "ymdhs".IndexOf(lc) >= 0 Then
                    Dim n As Integer = 1
                    While i + n < fmt.Length AndAlso Char.ToLower(fmt(i + n)) = lc
                        n += 1
                    End While
                    Select Case lc
                        Case "y"c : sb.Append(If(n <= 2, "yy", "yyyy"))
                        Case "d"c : sb.Append(New String("d"c, Math.Min(n, 4)))
                        Case "h"c : sb.Append(New String(If(ampm, "h"c, "H"c), Math.Min(n, 2)))
                        Case "s"c : sb.Append(New String("s"c, Math.Min(n, 2)))
                        Case "m"c
                            Dim nextToken As Match = Regex.Match(fmt.Substring(i + n), "[ymdhs]", RegexOptions.IgnoreCase)
                            If n <= 2 AndAlso (lastToken = "h"c OrElse (nextToken.Success AndAlso nextToken.Value.ToLower = "s")) Then
                                sb.Append(New String("m"c, n))
                            Else
                                sb.Append(New String("M"c, Math.Min(n, 4)))
                            End If
                    End Select
                    If lc = "y"c OrElse lc = "d"c OrElse lc = "h"c OrElse lc = "m"c Then hasDate = True
                    lastToken = lc
                    i += n
                Else
                    sb.Append("\"c).Append(ch)
                    i += 1
                End If
            End While
            Return If(hasDate, sb.ToString, Nothing)
        End Function

        ' Excel's sort of a block of rows: by the text of one column, ascending, empty cells last.
        Friend Sub SortRows(ByVal firstRow As Integer, ByVal lastRow As Integer, ByVal keyColumn As Integer)
            If lastRow > Grid.Count Then lastRow = Grid.Count
            If lastRow <= firstRow Then Return
            Dim block As List(Of List(Of Cell)) = Grid.GetRange(firstRow - 1, lastRow - firstRow + 1)
            Dim keys As New Dictionary(Of List(Of Cell), String)
            For k As Integer = 0 To block.Count - 1
                keys(block(k)) = CellText(firstRow + k, keyColumn)
            Next
            ' Excel's ascending sort puts numbers before text and orders them by value. This stub
            ' orders every row by its displayed text, case-insensitively, so "10" sorts before
            ' "9".
            Dim sorted As List(Of List(Of Cell)) = block.OrderBy(Function(row) keys(row) = "").ThenBy(Function(row) keys(row), StringComparer.InvariantCultureIgnoreCase).ToList
            For k As Integer = 0 To sorted.Count - 1
                Grid(firstRow - 1 + k) = sorted(k)
            Next
        End Sub

        Friend Function RowIsBlank(ByVal r As Integer) As Boolean
            If r < 1 OrElse r > Grid.Count Then Return True
            For c As Integer = 1 To Grid(r - 1).Count
                If CellText(r, c) <> "" Then Return False
            Next
            Return True
        End Function
    End Class

End Namespace
