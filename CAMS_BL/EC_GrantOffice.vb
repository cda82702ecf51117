''' <summary>A grant office (key GrantOfficeID = its abbreviation) with its HA and TA advisors (Nothing when none).</summary>
Public Class EC_GrantOffice
    Public Property GrantOfficeID As String
    Public Property Name As String
    Public Property Address As String
    Public Property Postcode As String
    Public Property Advisors As EC_GrantOffice_Advisor()
    Public Property AddedBy As String
    Public Property ChangedBy As String
End Class
