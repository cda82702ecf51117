''' <summary>A professional (architect, occupational therapist, ...); Profession holds a PROFESSIONS IDSEQUENCE.</summary>
Public Class EC_Professional
    ''' <summary>
    ''' Save ignores it; Update and Delete find the row by it.
    ''' </summary>
    Public Property ProfessionalID As Integer
    Public Property Surname As String
    Public Property Name As String
    Public Property Address As String
    Public Property Postcode As String
    Public Property Email As String
    Public Property Telephone As String
    Public Property Mobile As String
    ''' <summary>
    ''' Empty means no profession, stored as NULL.
    ''' </summary>
    Public Property Profession As String
    Public Property AddedBy As String
    Public Property ChangedBy As String
End Class
