''' <summary>The security store: pages and case sections by name, and the access groups allowed each.</summary>
Public Class CC_Security

    Public Function GetControlID(ByVal prmControlName As String) As String
        Return Convert.ToString(dataBase.Scalar("select controlid from controls where controlname = @p0", prmControlName))
    End Function

    Public Function GetHasAccessToControl(ByVal prmControlId As String, ByVal prmAccessGroup As String) As Boolean
        If prmControlId = "" Then Return False
        Return dataBase.Exists("select 1 from controlaccess where controlid = @p0 and accessgroup = @p1", Convert.ToInt32(prmControlId), prmAccessGroup)
    End Function

End Class
