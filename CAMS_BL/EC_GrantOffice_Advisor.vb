''' <summary>An advisor (user) of a grant office, with the access group (HA or TA) he advises as.</summary>
Public Class EC_GrantOffice_Advisor
    Public Property UserID As Integer
    Public Property AccessGroup As String
End Class
