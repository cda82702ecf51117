Partial Public Class CC_Case

    ''' <summary>
    ''' Number of cases with the status. prmUserId 0 counts every case; otherwise the cases whose
    ''' HA (HA users) or TA (TA users) is that user.
    ''' </summary>
    Public Function GetNumberCases(ByVal prmAccessGroup As String, ByVal prmStatus As String, ByVal prmUserId As Integer) As Integer
        Dim strSql As String = "select count(*) from cases where status = @p0"
        If prmUserId <> 0 Then
            If prmAccessGroup = "TA" Then
                strSql &= " and ta = @p1"
            Else
                strSql &= " and ha = @p1"
            End If
        End If
        Return Convert.ToInt32(dataBase.Scalar(strSql, prmStatus, prmUserId))
    End Function

    ''' <summary>Today's run of the case status-change process (run time, cases changed), or no row.</summary>
    Public Function GetBatchInf() As DataSet
        Return dataBase.Fill(Nothing, "BATCH", "select runtime, casesChanged from batchlog where runtime >= current_date order by runtime desc limit 1")
    End Function

    ''' <summary>The lists the case pages, searches, spreadsheets and reports fill their choices from.</summary>
    Public Function GetDataForControls() As DataSet
        Dim ds As New DataSet
        dataBase.Fill(ds, "STATUS", "select idsequence, status from casestatus order by sortorder")
        dataBase.Fill(ds, "REASONS", "select idsequence, description from reasons order by idsequence")
        dataBase.Fill(ds, "HA", "select userid, fullname from users where accessgroup = 'HA' order by fullname")
        dataBase.Fill(ds, "TA", "select userid, fullname from users where accessgroup = 'TA' order by fullname")
        dataBase.Fill(ds, "GRANTTYPES", "select granttypeid, description, threshold from granttypes order by granttypeid")
        dataBase.Fill(ds, "ARCHITECTS", "select professionalid, fullname from professionals where profession = 'ARCH' order by fullname")
        dataBase.Fill(ds, "CONTRACTORS", "select contractorid, companyname from contractors order by companyname")
        dataBase.Fill(ds, "GO", "select grantofficeid, name from grantoffices order by name")
        dataBase.Fill(ds, "STAGES", "select idsequence, description from stages order by sortorder")
        dataBase.Fill(ds, "QUARTERS", "select idsequence, description from quarters order by idsequence")
        Return ds
    End Function

End Class
