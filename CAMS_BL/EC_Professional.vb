''' <summary>A professional (architect, occupational therapist, ...).</summary>
Public Class EC_Professional
    Public Property Address As String
    Public Property Postcode As String
    Public Property Email As String
    Public Property Telephone As String
End Class
