' Stand-in for Microsoft Excel (Microsoft.Office.Interop.Excel): a range of cells of a worksheet (one or
' more rectangular areas) with the members the import page calls, and the sort enumerations it passes.
Namespace Microsoft.Office.Interop.Excel

    Public Class Range
        Private ReadOnly _sheet As Worksheet
        ' Each area is {first row, first column, last row, last column}, 1-based.
        Private ReadOnly _areas As List(Of Integer())
        Private ReadOnly _rowsOnly As Boolean

        Friend Sub New(ByVal sheet As Worksheet, ByVal areas As List(Of Integer()), Optional ByVal rowsOnly As Boolean = False)
            _sheet = sheet
            _areas = areas
            _rowsOnly = rowsOnly
        End Sub

        ''' <summary>The cell relative to the range's first cell; setting it sets that cell's value.</summary>
        Default Public Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Object
            Get
                Dim r As Integer = _areas(0)(0) + CInt(RowIndex) - 1
                Dim c As Integer = _areas(0)(1) + If(ColumnIndex Is Nothing, 1, CInt(ColumnIndex)) - 1
                Return New Range(_sheet, New List(Of Integer()) From {New Integer() {r, c, r, c}})
            End Get
            Set(ByVal value As Object)
                Dim c As Integer = _areas(0)(1) + If(ColumnIndex Is Nothing, 1, CInt(ColumnIndex)) - 1
                _sheet.GetCell(_areas(0)(0) + CInt(RowIndex) - 1, c, True).Value = value
            End Set
        End Property

        ''' <summary>The text shown in the cells when all show the same, otherwise DBNull (as Excel gives).</summary>
        Public ReadOnly Property Text As Object
            Get
                Dim texts As New HashSet(Of String)
                Dim usedCols As Integer = 0
                For Each row As List(Of Cell) In _sheet.Grid
                    usedCols = Math.Max(usedCols, row.Count)
                Next
                For Each a As Integer() In _areas
                    For r As Integer = a(0) To Math.Min(a(2), _sheet.Grid.Count)
                        For c As Integer = a(1) To Math.Min(a(3), usedCols)
                            texts.Add(_sheet.CellText(r, c))
                        Next
                    Next
                    If a(2) > _sheet.Grid.Count OrElse a(3) > usedCols Then texts.Add("")
                Next
                If texts.Count <> 1 Then Return DBNull.Value
                Dim only As String = texts.First
                Return If(only = "", String.Empty, only)
            End Get
        End Property

        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(_sheet, _areas.Select(Function(a) New Integer() {a(0), 1, a(2), Integer.MaxValue}).ToList)
            End Get
        End Property

        ''' <summary>Deletes whole rows (of an EntireRow range); the rows below move up.</summary>
        Public Function Delete() As Object
            For Each a As Integer() In _areas.OrderByDescending(Function(x) x(0))
                If a(1) <> 1 OrElse a(3) <> Integer.MaxValue Then Throw New NotSupportedException("Only whole rows can be deleted.")
                For r As Integer = Math.Min(a(2), _sheet.Grid.Count) To a(0) Step -1
                    _sheet.Grid.RemoveAt(r - 1)
                Next
            Next
            Return True
        End Function

        Public WriteOnly Property NumberFormat As Object
            Set(ByVal value As Object)
                For Each a As Integer() In _areas
                    For r As Integer = a(0) To Math.Min(a(2), _sheet.Grid.Count)
                        For c As Integer = a(1) To Math.Min(a(3), _sheet.Grid(r - 1).Count)
                            _sheet.Grid(r - 1)(c - 1).Format = CStr(value)
                        Next
                    Next
                Next
            End Set
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Dim n As Long = 0
                For Each a As Integer() In _areas
                    n += CLng(a(2) - a(0) + 1) * If(_rowsOnly, 1, CLng(a(3)) - a(1) + 1)
                Next
                Return CInt(n)
            End Get
        End Property

        ''' <summary>
        ''' Sorts the rows of the range (of its current region when it is one cell) by the column of Key1,
        ''' ascending, keeping the first row in place when Header is xlYes.
        ''' </summary>
        Public Function Sort(ByVal Key1 As Object, Optional ByVal Order1 As Object = Nothing, Optional ByVal Key2 As Object = Nothing, Optional ByVal Type As Object = Nothing,
                             Optional ByVal Order2 As Object = Nothing, Optional ByVal Key3 As Object = Nothing, Optional ByVal Order3 As Object = Nothing,
                             Optional ByVal Header As Object = Nothing, Optional ByVal OrderCustom As Object = Nothing, Optional ByVal MatchCase As Object = Nothing,
                             Optional ByVal Orientation As Object = Nothing, Optional ByVal SortMethod As Object = Nothing, Optional ByVal DataOption1 As Object = Nothing,
                             Optional ByVal DataOption2 As Object = Nothing, Optional ByVal DataOption3 As Object = Nothing) As Object
            Dim a() As Integer = _areas(0)
            Dim first As Integer = a(0)
            Dim last As Integer = a(2)
            If a(0) = a(2) AndAlso a(1) = a(3) Then
                While Not _sheet.RowIsBlank(first - 1) : first -= 1 : End While
                While Not _sheet.RowIsBlank(last + 1) : last += 1 : End While
            End If
            If Header IsNot Nothing AndAlso CInt(Header) = XlYesNoGuess.xlYes Then first += 1
            _sheet.SortRows(first, last, CType(Key1, Range)._areas(0)(1))
            Return True
        End Function
    End Class

    Public Enum XlSortOrder
        xlAscending = 1
    End Enum

    Public Enum XlYesNoGuess
        xlYes = 1
    End Enum

    Public Enum XlSortOrientation
        xlSortColumns = 1
    End Enum

    Public Enum XlSortMethod
        xlPinYin = 1
    End Enum

    Public Enum XlSortDataOption
        xlSortNormal = 0
    End Enum

End Namespace
