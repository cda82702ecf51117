''' <summary>
''' The date ranges (dd/MM/yyyy text) of the quarters a quarterly summary reports; a quarter whose
''' dates are not set is not reported.
''' </summary>
Public Class EC_Quarters

#Region "Properties"
    Public Property Q1DateIni As String
    Public Property Q1DateEnd As String
    Public Property Q2DateIni As String
    Public Property Q2DateEnd As String
    Public Property Q3DateIni As String
    Public Property Q3DateEnd As String
    Public Property Q4DateIni As String
    Public Property Q4DateEnd As String
#End Region

End Class
