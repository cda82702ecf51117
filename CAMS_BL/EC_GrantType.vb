''' <summary>A grant type (key = abbreviation) with its threshold in months.</summary>
Public Class EC_GrantType
    Public Property GrantTypeID As String
    Public Property Description As String
    Public Property Threshold As Integer
    Public Property AddedBy As String
    Public Property ChangedBy As String
End Class
