''' <summary>A grant type (key GrantTypeID = its abbreviation); Threshold is the months, as text.</summary>
Public Class EC_GrantType
    Public Property GrantTypeID As String
    Public Property Description As String
    Public Property Threshold As String
    Public Property AddedBy As String
    Public Property ChangedBy As String
End Class
