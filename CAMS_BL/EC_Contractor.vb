''' <summary>A contractor; Location and WarrantyID hold LOCATIONS / WARRANTY IDSEQUENCEs, VATReg is Y/N, ValueWork the amount as text.</summary>
Public Class EC_Contractor
    Public Property ContractorId As Integer
    Public Property CompanyName As String
    Public Property ContactName As String
    Public Property Address As String
    Public Property Postcode As String
    Public Property Telephone As String
    Public Property Mobile As String
    Public Property Fax As String
    Public Property Email As String
    Public Property Location As String
    Public Property WarrantyID As String
    Public Property VATReg As String
    Public Property VATNumber As String
    Public Property ValueWork As String
    Public Property AddedBy As String
    Public Property ChangedBy As String
End Class
