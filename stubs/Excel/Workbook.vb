' Stand-in for Microsoft Excel (Microsoft.Office.Interop.Excel): a workbook read whole into memory with
' ExcelDataReader (cell values and their number formats). Save writes the first sheet's displayed text as a
' comma-separated file, which Open reads again.
Imports System.IO
Imports System.Text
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
                ' A binary .xls (compound document) has 65536 rows, later formats 1048576.
                Dim maxRows As Integer = If(head(0) = &HD0 AndAlso head(1) = &HCF, 65536, 1048576)
                Dim reader As IExcelDataReader
                Try
                    reader = ExcelReaderFactory.CreateReader(stream)
                Catch ex As Exceptions.HeaderException
                    stream.Position = 0
                    reader = ExcelReaderFactory.CreateCsvReader(stream)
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

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return _sheets
            End Get
        End Property

        Public Sub Save()
            Dim sb As New StringBuilder
            Dim sheet As Worksheet = _sheets(1)
            For r As Integer = 1 To sheet.Grid.Count
                Dim fields As New List(Of String)
                For c As Integer = 1 To sheet.Grid(r - 1).Count
                    fields.Add("""" & sheet.CellText(r, c).Replace("""", """""") & """")
                Next
                sb.Append(String.Join(",", fields)).Append(vbCrLf)
            Next
            File.WriteAllText(_path, sb.ToString, Encoding.UTF8)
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
