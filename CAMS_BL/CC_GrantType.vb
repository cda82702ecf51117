''' <summary>Grant types: the maintenance list and form; their thresholds are also kept by the reminders page.</summary>
Public Class CC_GrantType

    ''' <summary>One page of grant types with record_count; page 0 or size 0 gives every row.</summary>
    Public Function GetGrantTypes(ByVal nPage As Integer, ByVal nRecordsPerPage As Integer) As DataSet
        Return dataBase.FillPage("GRANTTYPES", "select granttypeid, description, threshold, count(*) over () as record_count from granttypes order by description, granttypeid", nPage, nRecordsPerPage)
    End Function

    ''' <summary>The grant type with the abbreviation, or Nothing.</summary>
    Public Function GetGrantTypeByID(ByVal prmGrantTypeID As String) As EC_GrantType
        Dim ds As DataSet = dataBase.Fill(Nothing, "GRANTTYPES", "select granttypeid, description, threshold, addedby, changedby from granttypes where granttypeid = @p0", prmGrantTypeID)
        If ds.Tables(0).Rows.Count = 0 Then Return Nothing
        Dim dr As DataRow = ds.Tables(0).Rows(0)
        Dim oGrantType As New EC_GrantType
        With oGrantType
            .GrantTypeID = dr("granttypeid").ToString
            .Description = dr("description").ToString
            .Threshold = dr("threshold").ToString
            .AddedBy = dr("addedby").ToString
            .ChangedBy = dr("changedby").ToString
        End With
        Return oGrantType
    End Function

    ''' <summary>Inserts the grant type; sMessage is "EXISTS" when the abbreviation is taken. An empty threshold is 0.</summary>
    Public Function SaveGrantType(ByVal prmGrantType As EC_GrantType, ByRef sMessage As String) As Boolean
        Try
            With prmGrantType
                If dataBase.Exists("select 1 from granttypes where granttypeid = @p0", .GrantTypeID) Then
                    sMessage = "EXISTS"
                    Return False
                End If
                dataBase.Execute("insert into granttypes (granttypeid, description, threshold, addedby) values (@p0, @p1, coalesce(nullif(@p2, '')::integer, 0), @p3)",
                    .GrantTypeID, If(.Description, ""), If(.Threshold, ""), .AddedBy)
            End With
            Return True
        Catch ex As Exception
            sMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Updates the grant type's description and threshold; sMessage is "NOEXISTS" when it is gone.</summary>
    Public Function UpdateGrantType(ByVal prmGrantType As EC_GrantType, ByRef sMessage As String) As Boolean
        With prmGrantType
            Return dataBase.ExecuteOnRecord("update granttypes set description = @p1, threshold = coalesce(nullif(@p2, '')::integer, 0), changedby = @p3, datechanged = now() where granttypeid = @p0",
                sMessage, .GrantTypeID, If(.Description, ""), If(.Threshold, ""), .ChangedBy)
        End With
    End Function

    ''' <summary>Deletes the grant type; sMessage is "NOEXISTS" when it is gone.</summary>
    Public Function DeleteGrantType(ByVal prmGrantType As EC_GrantType, ByRef sMessage As String) As Boolean
        Return dataBase.ExecuteOnRecord("delete from granttypes where granttypeid = @p0", sMessage, prmGrantType.GrantTypeID)
    End Function

End Class
