''' <summary>A CAMS user, kept in the session as XML (without its password).</summary>
Public Class EC_User
    Public Property UserID As Integer
    Public Property Login As String
    <System.Xml.Serialization.XmlIgnore> Public Property Password As String
    Public Property Name As String
    Public Property Surname As String
    Public Property Abbreviation As String
    Public Property AccessGroup As String
    Public Property Email As String
    Public Property EmailNotif As String
    Public Property ConnectOutside As String
    Public Property AddedBy As String
    Public Property ChangedBy As String
End Class
