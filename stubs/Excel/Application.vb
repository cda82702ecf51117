' Stand-in for Microsoft Excel (Microsoft.Office.Interop.Excel): Excel is a host program that cannot run
' here. Application and Workbooks open workbooks in memory, read with the ExcelDataReader package.
Namespace Microsoft.Office.Interop.Excel

    Public Class Application
        Private ReadOnly _workbooks As New Workbooks

        Public Property Visible As Boolean

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return _workbooks
            End Get
        End Property

        Public Sub Quit()
            _workbooks.Clear()
        End Sub
    End Class

    Public Class Workbooks
        Private ReadOnly _books As New List(Of Workbook)

        Default Public ReadOnly Property Item(ByVal Index As Object) As Workbook
            Get
                Return _books(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>Opens an .xls or .xlsx workbook (told apart by content), or an HTML table saved as .xls.</summary>
        Public Function Open(ByVal Filename As String) As Workbook
            Dim book As New Workbook(Filename, Me)
            _books.Add(book)
            Return book
        End Function

        Friend Sub Remove(ByVal book As Workbook)
            _books.Remove(book)
        End Sub

        Friend Sub Clear()
            _books.Clear()
        End Sub
    End Class

End Namespace
