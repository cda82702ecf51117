Imports System.Globalization
Imports Npgsql

Partial Public Class CC_Case

#Region "Case columns"

    ' The cases table's columns the page writes, named as the EC_Case properties; by kind of value.
    Private Shared ReadOnly DATE_COLUMNS() As String = {"ogrefsche", "ogccontact", "ogcvisited", "ogamdsche", "archspreq", "archsprec", "archwdreq", "archwdrec",
        "cdlandreq", "cdlandrec", "cdmortreq", "cdmortrec", "cdproofreq", "cdproofrec", "appdate", "appaproval", "apprevsch", "appsl20req", "appsl20rec",
        "appsl21", "sl21confassig", "sl21onsite", "wccos", "wccomp", "wcdaterec"}
    Private Shared ReadOnly MONEY_COLUMNS() As String = {"appclientportion", "appfoldint", "wcovercost", "wcgrant", "wcsovercost", "wcsgrant"}
    Private Shared ReadOnly ID_COLUMNS() As String = {"ha", "ta", "professionalid", "contractorid"}
    Private Shared ReadOnly KEY_COLUMNS() As String = {"applidn", "reasonid", "granttypeid", "grantofficeid", "ogsgranttypeid", "appmoney"}
    Private Shared ReadOnly TEXT_COLUMNS() As String = {"status", "reminder", "ogrefnum", "ogsimult", "ogsrefnum", "archbcontrol", "cdlandcons", "cdmortcons", "cdproof",
        "appmoneydesc", "appsl20a", "appsl20b", "appsl20c", "wcbcontrol", "wccommcard", "wccompcard", "wchr7", "wcniceic", "wcfinalinv", "wcsnag",
        "wcotherdoc", "wcdescdoc", "comments"}

    Private Shared Function CaseColumns() As String()
        Dim oCols As New List(Of String)
        oCols.AddRange(DATE_COLUMNS) : oCols.AddRange(MONEY_COLUMNS) : oCols.AddRange(ID_COLUMNS)
        oCols.AddRange(KEY_COLUMNS) : oCols.AddRange(TEXT_COLUMNS)
        Return oCols.ToArray
    End Function

    ''' <summary>A dd/MM/yyyy string as a date, or Nothing (NULL) when empty.</summary>
    Friend Shared Function ToDate(ByVal prmValue As String) As Object
        If prmValue Is Nothing OrElse prmValue.Trim = "" Then Return Nothing
        Return Date.ParseExact(prmValue.Trim, New String() {"dd/MM/yyyy", "d/M/yyyy"}, CultureInfo.InvariantCulture, DateTimeStyles.None)
    End Function

    ''' <summary>The value of the entity's property for a column, as the column stores it.</summary>
    Private Shared Function ToDb(ByVal prmCase As EC_Case, ByVal prmColumn As String) As Object
        Dim strValue As String = Convert.ToString(CallByName(prmCase, prmColumn, CallType.Get)).Trim
        If Array.IndexOf(TEXT_COLUMNS, prmColumn) >= 0 Then Return strValue
        If strValue = "" Then Return Nothing
        If Array.IndexOf(DATE_COLUMNS, prmColumn) >= 0 Then Return ToDate(strValue)
        If Array.IndexOf(MONEY_COLUMNS, prmColumn) >= 0 Then Return Decimal.Parse(strValue, CultureInfo.InvariantCulture)
        If Array.IndexOf(ID_COLUMNS, prmColumn) >= 0 Then Return CInt(strValue)
        Return strValue
    End Function

    ''' <summary>A stored value as the page shows it: dates dd/MM/yyyy, money with a dot, NULL as "".</summary>
    Private Shared Function ToText(ByVal prmValue As Object) As String
        If prmValue Is DBNull.Value Then Return ""
        If TypeOf prmValue Is Date Then Return CDate(prmValue).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
        Return Convert.ToString(prmValue, CultureInfo.InvariantCulture).Trim
    End Function

    ''' <summary>Sets the stage the case has reached, from the last milestone date it holds (the page only shows it).</summary>
    Friend Shared Sub SetStage(ByVal oConn As NpgsqlConnection, ByVal prmCaseId As String)
        dataBase.CreateCommand(oConn, "update cases set stage = case when wccomp is not null then 'COMP' when wccos is not null then 'COS' " &
            "when sl21onsite is not null then 'OS' when appsl21 is not null then 'SL21' when appaproval is not null then 'APQ' " &
            "when appdate is not null then 'APP' when ogccontact is not null or ogcvisited is not null then 'OG' else 'PRELIM' end where caseid = @p0", prmCaseId).ExecuteNonQuery()
    End Sub

#End Region

#Region "Case"

    ''' <summary>The case with its estimates (company names joined), every field trimmed; Nothing when not found.</summary>
    Public Function GetCaseByID(ByVal prmCaseId As String) As EC_Case
        Dim ds As DataSet = dataBase.Fill(Nothing, "CASE", "select * from cases where upper(caseid) = upper(@p0)", prmCaseId.Trim)
        If ds.Tables(0).Rows.Count = 0 Then Return Nothing
        Dim dr As DataRow = ds.Tables(0).Rows(0)
        Dim oCase As New EC_Case
        For Each strCol As String In CaseColumns()
            CallByName(oCase, strCol, CallType.Let, ToText(dr(strCol)))
        Next
        oCase.CaseID = ToText(dr("caseid"))
        oCase.Stage = ToText(dr("stage"))
        oCase.AddedBy = ToText(dr("addedby"))
        oCase.ChangedBy = ToText(dr("changedby"))

        dataBase.Fill(ds, "COESTIMATES", "select e.contractorid, c.companyname, e.datereq, e.daterec, e.newestimate from coestimates e join contractors c on c.contractorid = e.contractorid where e.caseid = @p0 order by c.companyname", oCase.CaseID)
        Dim oEstimates As New List(Of EC_CoEstimates)
        For Each drEst As DataRow In ds.Tables("COESTIMATES").Rows
            oEstimates.Add(New EC_CoEstimates With {.ContractorID = drEst("contractorid"), .Name = ToText(drEst("companyname")),
                    .DateReq = ToText(drEst("datereq")), .DateRec = ToText(drEst("daterec")), .NewEstimate = ToText(drEst("newestimate"))})
        Next
        If oEstimates.Count > 0 Then oCase.CoEstimates = oEstimates.ToArray
        Return oCase
    End Function

    ''' <summary>Adds the case and its estimates; the new case id goes into prmCase.CaseID.</summary>
    Public Function SaveCase(ByVal prmCase As EC_Case, ByVal prmMode As String, ByRef prmMessage As String) As Boolean
        Dim oValues As List(Of Object) = CaseValues(prmCase)
        oValues.Add(prmCase.AddedBy)
        Dim strSql As String = "insert into cases (" & String.Join(", ", CaseColumns()) & ", addedby) values (" & dataBase.Params(oValues.Count) & ") returning caseid"
        Return WriteCase(prmCase, strSql, oValues, prmMessage)
    End Function

    ''' <summary>Writes the case and replaces its estimates; "NOEXISTS" when there is no such case.</summary>
    Public Function UpdateCase(ByVal prmCase As EC_Case, ByVal prmMode As String, ByRef prmMessage As String) As Boolean
        Dim oValues As List(Of Object) = CaseValues(prmCase)
        oValues.Add(prmCase.ChangedBy)
        Dim strSql As String = "update cases set (" & String.Join(", ", CaseColumns()) & ", changedby) = (" & dataBase.Params(oValues.Count) & "), datechanged = now() " &
            "where upper(caseid) = upper(@p" & oValues.Count & ") returning caseid"
        oValues.Add(prmCase.CaseID)
        Return WriteCase(prmCase, strSql, oValues, prmMessage)
    End Function

    ' The case's values in the order of CaseColumns, as the columns store them.
    Private Shared Function CaseValues(ByVal prmCase As EC_Case) As List(Of Object)
        Dim oValues As New List(Of Object)
        For Each strCol As String In CaseColumns()
            oValues.Add(ToDb(prmCase, strCol))
        Next
        Return oValues
    End Function

    ' Runs the insert or update of the case (returning its id; none: "NOEXISTS"), then sets its stage and
    ' replaces its estimates, in one transaction.
    Private Function WriteCase(ByVal prmCase As EC_Case, ByVal strSql As String, ByVal oValues As List(Of Object), ByRef prmMessage As String) As Boolean
        Try
            Using oConn As NpgsqlConnection = dataBase.GetConnection()
                Using oTrans As NpgsqlTransaction = oConn.BeginTransaction()
                    Dim oCaseId As Object = dataBase.CreateCommand(oConn, strSql, oValues.ToArray).ExecuteScalar()
                    If oCaseId Is Nothing Then
                        prmMessage = "NOEXISTS"
                        Return False
                    End If
                    prmCase.CaseID = oCaseId.ToString
                    SetStage(oConn, prmCase.CaseID)
                    SaveCoEstimates(oConn, prmCase)
                    oTrans.Commit()
                End Using
            End Using
            Return True
        Catch ex As Exception
            prmMessage = ex.Message
            Return False
        End Try
    End Function

    Private Sub SaveCoEstimates(ByVal oConn As NpgsqlConnection, ByVal prmCase As EC_Case)
        dataBase.CreateCommand(oConn, "delete from coestimates where caseid = @p0", prmCase.CaseID).ExecuteNonQuery()
        If prmCase.CoEstimates Is Nothing Then Exit Sub
        For Each oEst As EC_CoEstimates In prmCase.CoEstimates
            dataBase.CreateCommand(oConn, "insert into coestimates (caseid, contractorid, datereq, daterec, newestimate) values (@p0, @p1, @p2, @p3, @p4)",
                prmCase.CaseID, oEst.ContractorID, ToDate(oEst.DateReq), ToDate(oEst.DateRec), If(oEst.NewEstimate = "Y", "Y", "N")).ExecuteNonQuery()
        Next
    End Sub

    ''' <summary>Deletes the case and its estimates; "NOEXISTS" when there is no such case.</summary>
    Public Function DeleteCase(ByVal prmCase As EC_Case, ByRef prmMessage As String) As Boolean
        Return dataBase.ExecuteOnRecord("delete from cases where upper(caseid) = upper(@p0)", prmMessage, prmCase.CaseID.Trim)
    End Function

#End Region

#Region "Targets and reminders"

    ' The targets come from the database functions the reminders, the status-change process and the
    ' reports use too; "" when there is no start date.
    Private Function TargetText(ByVal strSql As String, ByVal ParamArray prmValues() As Object) As String
        Return ToText(dataBase.Scalar(strSql, prmValues))
    End Function

    Public Function GetVisitTarget(ByVal prmClientContact As String, ByVal prmRefSchedule As String) As String
        Return TargetText("select visit_target(@p0::date, @p1::date)", ToDate(prmClientContact), ToDate(prmRefSchedule))
    End Function

    Public Function GetApplicationTarget(ByVal prmClientVisited As String, ByVal prmAmendedSch As String, ByVal prmGrantType As String, ByVal prmSGrantType As String) As String
        Return TargetText("select application_target(@p0::date, @p1::date, @p2, @p3)", ToDate(prmClientVisited), ToDate(prmAmendedSch), prmGrantType, prmSGrantType)
    End Function

    Public Function GetSL21Target(ByVal prmApproval As String, ByVal prmRevisedSch As String) As String
        Return TargetText("select sl21_target(@p0::date, @p1::date)", ToDate(prmApproval), ToDate(prmRevisedSch))
    End Function

    Public Function GetCompTarget(ByVal prmApproval As String, ByVal prmGrantType As String, ByVal prmSGrantType As String) As String
        Return TargetText("select comp_target(@p0::date, @p1, @p2)", ToDate(prmApproval), prmGrantType, prmSGrantType)
    End Function

    ''' <summary>
    ''' The case's reminders raised today: each milestone not yet done whose target is past or within its
    ''' TTTRBRT weeks (REMINDERID, DESCRIPTION, TARGET).
    ''' </summary>
    Public Function GetRemindersByCase(ByVal prmCaseId As String) As DataSet
        Return dataBase.Fill(Nothing, "REMINDERS", "select reminderid, description, to_char(target, 'DD/MM/YYYY') as target from case_targets where upper(caseid) = upper(@p0) and raised order by reminderid", prmCaseId.Trim)
    End Function

#End Region

End Class
