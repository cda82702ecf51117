''' <summary>A contractor's estimate for a case (Name is the contractor's company name, filled on read).</summary>
Public Class EC_CoEstimates
    Public Property ContractorID As Integer
    Public Property Name As String
    Public Property DateReq As String
    Public Property DateRec As String
    Public Property NewEstimate As String
End Class
