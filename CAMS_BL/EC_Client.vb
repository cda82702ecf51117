''' <summary>A client (key: the applicant's NI number).</summary>
Public Class EC_Client
    Public Property ApplIDN As String
    Public Property Name As String
    Public Property Surname As String
    Public Property Address As String
    Public Property Postcode As String
End Class
