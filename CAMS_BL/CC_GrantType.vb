''' <summary>Grant types.</summary>
Public Class CC_GrantType

    ''' <summary>Stores the description and threshold; "NOEXISTS" when the grant type is gone.</summary>
    Public Function UpdateGrantType(ByVal prmGrantType As EC_GrantType, ByRef prmMessage As String) As Boolean
        If dataBase.Execute("update granttypes set description = @p1, threshold = @p2, changedby = @p3, datechanged = now() where granttypeid = @p0", prmGrantType.GrantTypeID, prmGrantType.Description, prmGrantType.Threshold, prmGrantType.ChangedBy) = 0 Then
            prmMessage = "NOEXISTS"
            Return False
        End If
        Return True
    End Function

End Class
