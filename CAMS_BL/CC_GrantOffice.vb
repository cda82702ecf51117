Partial Public Class CC_GrantOffice

    ''' <summary>The grant offices the user advises (first table: GRANTOFFICEID, NAME).</summary>
    Public Function GetGrantOfficeByAdvisor(ByVal prmUserId As Integer) As DataSet
        ' The join keeps only offices that have the user among their advisors.
        Return dataBase.Fill(Nothing, "GO", "select g.grantofficeid, g.name from grantoffices g join grantoffice_advisors a on a.grantofficeid = g.grantofficeid where a.userid = @p0 order by g.name", prmUserId)
    End Function

    ''' <summary>One page of grant offices with record_count; page 0 or size 0 gives every row.</summary>
    Public Function GetGrantOffices(ByVal nPage As Integer, ByVal nRecordsPerPage As Integer) As DataSet
        ' The id breaks ties between equal names, which keeps each page's rows fixed.
        Return dataBase.FillPage("GO", "select grantofficeid, name, address, postcode, count(*) over () as record_count from grantoffices order by name, grantofficeid", nPage, nRecordsPerPage)
    End Function

    ''' <summary>The grant office with the abbreviation and its advisors, or Nothing.</summary>
    Public Function GetGrantOfficeByID(ByVal prmGrantOfficeID As String) As EC_GrantOffice
        Dim ds As DataSet = dataBase.Fill(Nothing, "GO", "select grantofficeid, name, address, postcode, addedby, changedby from grantoffices where grantofficeid = @p0", prmGrantOfficeID)
        If ds.Tables(0).Rows.Count = 0 Then Return Nothing
        ' Advisors are read only once the office is found, into the same DataSet under ADVISORS.
        dataBase.Fill(ds, "ADVISORS", "select userid, accessgroup from grantoffice_advisors where grantofficeid = @p0 order by accessgroup, userid", prmGrantOfficeID)
        Dim dr As DataRow = ds.Tables(0).Rows(0)
        Dim oGrantOffice As New EC_GrantOffice
        With oGrantOffice
            .GrantOfficeID = dr("grantofficeid").ToString
            .Name = dr("name").ToString
            .Address = dr("address").ToString
            .Postcode = dr("postcode").ToString
            .AddedBy = dr("addedby").ToString
            .ChangedBy = dr("changedby").ToString
            ' With no advisor rows, Advisors is left as the new object has it.
            If ds.Tables("ADVISORS").Rows.Count > 0 Then
                Dim oAdvisors(ds.Tables("ADVISORS").Rows.Count - 1) As EC_GrantOffice_Advisor
                For i As Integer = 0 To oAdvisors.Length - 1
                    oAdvisors(i) = New EC_GrantOffice_Advisor
                    ' The user id is assigned as read, and the access group as text.
                    oAdvisors(i).UserID = ds.Tables("ADVISORS").Rows(i)("userid")
                    oAdvisors(i).AccessGroup = ds.Tables("ADVISORS").Rows(i)("accessgroup").ToString
                Next
                .Advisors = oAdvisors
            End If
        End With
        Return oGrantOffice
    End Function

    ''' <summary>Inserts the grant office with its advisors; sError is "EXISTS" when the abbreviation is taken.</summary>
    Public Function SaveGrantOffice(ByVal prmGrantOffice As EC_GrantOffice, ByRef sError As String) As Boolean
        ' This check comes before the insert, so a taken abbreviation is reported as EXISTS rather
        ' than as a database error.
        If dataBase.Exists("select 1 from grantoffices where grantofficeid = @p0", prmGrantOffice.GrantOfficeID) Then
            sError = "EXISTS"
            Return False
        End If
        ' The insert and the update share parameter positions: @p0 id, @p1 name, @p2 address, @p3
        ' postcode and @p4 the login. WriteGrantOffice supplies them in that order.
        Return WriteGrantOffice("insert into grantoffices (grantofficeid, name, address, postcode, addedby) values (@p0, @p1, @p2, @p3, @p4)", prmGrantOffice, prmGrantOffice.AddedBy, sError)
    End Function

    ''' <summary>Updates the grant office and replaces its advisors; sError is "NOEXISTS" when it is gone.</summary>
    Public Function UpdateGrantOffice(ByVal prmGrantOffice As EC_GrantOffice, ByRef sError As String) As Boolean
        ' Zero rows updated means the office is gone, and WriteGrantOffice reports that as
        ' NOEXISTS.
        Return WriteGrantOffice("update grantoffices set name = @p1, address = @p2, postcode = @p3, changedby = @p4, datechanged = now() where grantofficeid = @p0", prmGrantOffice, prmGrantOffice.ChangedBy, sError)
    End Function

    ''' <summary>Deletes the grant office (and its advisors); sError is "NOEXISTS" when it is gone.</summary>
    Public Function DeleteGrantOffice(ByVal prmGrantOffice As EC_GrantOffice, ByRef sError As String) As Boolean
        Return dataBase.ExecuteOnRecord("delete from grantoffices where grantofficeid = @p0", sError, prmGrantOffice.GrantOfficeID)
    End Function

    ''' <summary>Runs the insert or update of the office, then stores its advisors, in one transaction.</summary>
    Private Function WriteGrantOffice(ByVal strSql As String, ByVal prmGrantOffice As EC_GrantOffice, ByVal prmLogin As String, ByRef sError As String) As Boolean
        Using oConn As Npgsql.NpgsqlConnection = dataBase.GetConnection()
            Dim oTran As Npgsql.NpgsqlTransaction = oConn.BeginTransaction()
            Try
                With prmGrantOffice
                    ' A statement that touches no row is rolled back as NOEXISTS before any
                    ' advisor is changed.
                    If dataBase.CreateCommand(oConn, strSql, .GrantOfficeID, If(.Name, ""), If(.Address, ""), If(.Postcode, ""), prmLogin).ExecuteNonQuery() = 0 Then
                        oTran.Rollback()
                        sError = "NOEXISTS"
                        Return False
                    End If
                    ' Advisors are replaced as a whole by deleting them and inserting the given
                    ' list. Advisors that are Nothing therefore leave the office with none.
                    dataBase.CreateCommand(oConn, "delete from grantoffice_advisors where grantofficeid = @p0", .GrantOfficeID).ExecuteNonQuery()
                    If .Advisors IsNot Nothing Then
                        For Each oAdvisor As EC_GrantOffice_Advisor In .Advisors
                            dataBase.CreateCommand(oConn, "insert into grantoffice_advisors (grantofficeid, userid, accessgroup) values (@p0, @p1, @p2)", .GrantOfficeID, oAdvisor.UserID, oAdvisor.AccessGroup).ExecuteNonQuery()
                        Next
                    End If
                End With
                oTran.Commit()
                Return True
            Catch ex As Exception
                ' Any failure rolls everything back, so the office and its advisors are written
                ' together or not at all.
                oTran.Rollback()
                sError = ex.Message
                Return False
            End Try
        End Using
    End Function

End Class
