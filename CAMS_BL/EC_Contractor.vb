''' <summary>A contractor (minimal version for the reports: the members they read).</summary>
Public Class EC_Contractor

#Region "Properties"
    Public Property ContractorId As Integer
    Public Property CompanyName As String
#End Region

End Class
