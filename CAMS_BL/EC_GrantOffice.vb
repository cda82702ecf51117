''' <summary>A grant office (key: its abbreviation).</summary>
Public Class EC_GrantOffice
    Public Property GrantOfficeID As String
    Public Property Name As String
    Public Property Address As String
    Public Property Postcode As String
End Class
