Imports System.Globalization
Imports System.Xml
Imports Npgsql

Partial Public Class CC_Case

    ' The case columns an import row sets, in the order of their parameters (@p0 ... @p27).
    Private Shared ReadOnly ImportColumns() As String = {"caseid", "applidn", "status", "reasonid", "granttypeid", "grantofficeid", "ha",
        "ogrefsche", "ogccontact", "ogcvisited", "ogamdsche", "ogrefnum", "ogsimult", "ogsgranttypeid", "ogsrefnum", "appdate", "appaproval",
        "apprevsch", "contractorid", "sl21onsite", "wccos", "wccomp", "wcovercost", "wcgrant", "wcsovercost", "wcsgrant", "canceldate", "comments"}

    ' The reasons a row is not stored, by errorid: something unknown it names (1-6), or a value the database refuses (7, 8).
    Private Shared ReadOnly ImportErrors() As String = {"", "CASE NOT PROCESSED: Unknown HA", "CASE NOT PROCESSED: Unknown Grant Office",
        "CASE NOT PROCESSED: Unknown Grant Type", "CASE NOT PROCESSED: Unknown Contractor", "CASE NOT PROCESSED: Unknown Status",
        "CASE NOT PROCESSED: Unknown Reason", "CASE NOT PROCESSED: Value Too Long", "CASE NOT PROCESSED: Invalid Value"}

    ''' <summary>
    ''' Stores the rows (ROOT/TABLA, dates MM/dd/yyyy) of an imported workbook: a case whose CASEID is new is added,
    ''' one that exists is updated, its client looked up or added by APPLIDN. A row naming an unknown HA, grant
    ''' office, grant type, contractor, status or reason, or holding a value the database refuses, is not stored
    ''' and is logged. prmLogId returns the import log id, or the message when nothing could be stored.
    ''' </summary>
    Public Function ImportCases(ByVal prmXml As String, ByVal prmAccessGroup As String, ByVal prmUserId As Integer, ByVal prmLogin As String, ByVal prmFileName As String, ByVal prmRows As Integer, ByVal prmInvalid As Integer, ByRef prmLogId As String) As Boolean
        Using oConn As NpgsqlConnection = dataBase.GetConnection()
            Dim oTran As NpgsqlTransaction = oConn.BeginTransaction()
            Try
                Dim oDoc As New XmlDocument
                oDoc.LoadXml(prmXml)
                Dim nLogId As Integer = CInt(dataBase.CreateCommand(oConn, "insert into importlog(filename, total, userid, login) values(@p0, @p1, @p2, @p3) returning logimportid", prmFileName, prmRows, prmUserId, prmLogin).ExecuteScalar())
                Dim nAdded, nUpdated As Integer
                Dim nFailed As Integer = prmInvalid
                For Each oRow As XmlElement In oDoc.SelectNodes("/ROOT/TABLA")
                    If Not ImportRow(oConn, nLogId, oRow, prmLogin, nAdded, nUpdated) Then nFailed += 1
                Next
                dataBase.CreateCommand(oConn, "update importlog set added = @p1, updated = @p2, failed = @p3 where logimportid = @p0", nLogId, nAdded, nUpdated, nFailed).ExecuteNonQuery()
                oTran.Commit()
                prmLogId = nLogId.ToString
                Return True
            Catch ex As Exception
                oTran.Rollback()
                prmLogId = "The file could not be imported: " & ex.Message
                Return False
            End Try
        End Using
    End Function

    ' The first column of the query's row for a value given in the row, or Nothing.
    Private Shared Function ImportLookUp(ByVal oConn As NpgsqlConnection, ByVal strSql As String, ByVal strValue As String) As Object
        If strValue = "" Then Return Nothing
        Dim oValue As Object = dataBase.CreateCommand(oConn, strSql, strValue).ExecuteScalar()
        Return If(IsDBNull(oValue), Nothing, oValue)
    End Function

    ' Notes a value of the row that names nothing known under the error.
    Private Shared Sub CheckKnown(ByVal oValue As Object, ByVal strGiven As String, ByVal nErrorId As Integer, ByVal oErrors As List(Of Integer))
        If oValue Is Nothing AndAlso strGiven <> "" AndAlso Not oErrors.Contains(nErrorId) Then oErrors.Add(nErrorId)
    End Sub

    ' Logs the row as not stored for each error, under its case id (or its NI number when it has none).
    Private Shared Sub LogImportErrors(ByVal oConn As NpgsqlConnection, ByVal nLogId As Integer, ByVal oRowValues As Dictionary(Of String, String), ByVal oErrors As List(Of Integer))
        Dim strCaseId As String = oRowValues("CASEID").ToUpper
        For Each nErrorId As Integer In oErrors
            dataBase.CreateCommand(oConn, "insert into importlogerrors(logimportid, errorid, description, caseid) values(@p0, @p1, @p2, @p3)",
                                   nLogId, nErrorId, ImportErrors(nErrorId), If(strCaseId = "", oRowValues("APPLIDN"), strCaseId)).ExecuteNonQuery()
        Next
    End Sub

    ' Stores one row; False (with its errors logged) when it names something unknown or the database refuses it.
    Private Function ImportRow(ByVal oConn As NpgsqlConnection, ByVal nLogId As Integer, ByVal oRow As XmlElement, ByVal prmLogin As String, ByRef nAdded As Integer, ByRef nUpdated As Integer) As Boolean
        Dim oRowValues As New Dictionary(Of String, String)
        For Each oAttr As XmlAttribute In oRow.Attributes
            oRowValues(oAttr.Name) = oAttr.Value.Trim
        Next
        Dim oErrors As New List(Of Integer)
        Dim oHA As Object = ImportLookUp(oConn, "select userid from users where accessgroup = 'HA' and upper(abbreviation) = upper(@p0)", oRowValues("HA"))
        CheckKnown(oHA, oRowValues("HA"), 1, oErrors)
        Dim oGO As Object = ImportLookUp(oConn, "select grantofficeid from grantoffices where upper(grantofficeid) = upper(@p0)", oRowValues("GO"))
        CheckKnown(oGO, oRowValues("GO"), 2, oErrors)
        Dim strGrantTypeSql As String = "select granttypeid from granttypes where upper(granttypeid) = upper(@p0)"
        Dim oGrantType As Object = ImportLookUp(oConn, strGrantTypeSql, oRowValues("GTYPE"))
        CheckKnown(oGrantType, oRowValues("GTYPE"), 3, oErrors)
        Dim oSGrantType As Object = ImportLookUp(oConn, strGrantTypeSql, oRowValues("SGTYPE"))
        CheckKnown(oSGrantType, oRowValues("SGTYPE"), 3, oErrors)
        Dim oContractor As Object = ImportLookUp(oConn, "select min(contractorid) from contractors where upper(companyname) = upper(@p0)", oRowValues("CONTRACTORNAME"))
        CheckKnown(oContractor, oRowValues("CONTRACTORNAME"), 4, oErrors)
        Dim oStatus As Object = ImportLookUp(oConn, "select idsequence from casestatus where idsequence = upper(@p0)", oRowValues("STATUS"))
        CheckKnown(oStatus, oRowValues("STATUS"), 5, oErrors)
        Dim oReason As Object = ImportLookUp(oConn, "select idsequence from reasons where upper(idsequence) = upper(@p0)", oRowValues("REASONCODE"))
        CheckKnown(oReason, oRowValues("REASONCODE"), 6, oErrors)
        If oErrors.Count > 0 Then
            LogImportErrors(oConn, nLogId, oRowValues, oErrors)
            Return False
        End If

        dataBase.CreateCommand(oConn, "savepoint importrow").ExecuteNonQuery()
        Try
            Dim strApplIdn As String = oRowValues("APPLIDN").ToUpper
            If strApplIdn <> "" AndAlso ImportLookUp(oConn, "select 1 from clients where upper(applidn) = @p0", strApplIdn) Is Nothing Then
                dataBase.CreateCommand(oConn, "insert into clients(applidn, title, surname, name, address, appldob, telephone, addedby) values(@p0, (select min(idsequence) from titles where upper(description) = upper(@p1) or idsequence = upper(@p1)), @p2, @p3, @p4, @p5, @p6, @p7)",
                                       strApplIdn, oRowValues("TITLEDESC"), oRowValues("SURNAME"), oRowValues("NAME"), oRowValues("ADDRESS"), ImportDate(oRowValues("DOB")), oRowValues("TEL"), prmLogin).ExecuteNonQuery()
            End If

            ' The case page's rule: a completion-paid date closes the case unless it is cancelled; removing it reopens it.
            Dim strCaseId As String = oRowValues("CASEID").ToUpper
            Dim oOldComp As Object = dataBase.CreateCommand(oConn, "select coalesce(wccomp::text, '') from cases where upper(caseid) = @p0", strCaseId).ExecuteScalar()
            Dim strStatus As String = oStatus.ToString
            If oRowValues("COMP") <> "" AndAlso strStatus <> "CA" Then
                strStatus = "CL"
            ElseIf oRowValues("COMP") = "" AndAlso oOldComp IsNot Nothing AndAlso oOldComp.ToString <> "" AndAlso strStatus <> "CA" Then
                strStatus = "N"
            End If

            Dim oValues() As Object = {strCaseId, If(strApplIdn = "", Nothing, strApplIdn), strStatus, oReason, oGrantType, oGO, oHA,
                ImportDate(oRowValues("SCHEDULE")), ImportDate(oRowValues("CLIENT")), ImportDate(oRowValues("VISIT")), ImportDate(oRowValues("AMENDED")), oRowValues("REFNUM"),
                If(oSGrantType Is Nothing, "N", "Y"), oSGrantType, oRowValues("SREFNUM"), ImportDate(oRowValues("APPLICATION")), ImportDate(oRowValues("APPROVED")), ImportDate(oRowValues("REVISED")),
                oContractor, ImportDate(oRowValues("ONSITE")), ImportDate(oRowValues("COMS")), ImportDate(oRowValues("COMP")), ImportAmount(oRowValues("OVCOST")),
                ImportAmount(oRowValues("CGRANT")), ImportAmount(oRowValues("SOVCOST")), ImportAmount(oRowValues("SCGRANT")), ImportDate(oRowValues("CANCDATE")), oRowValues("COMMENT"), prmLogin}
            ' A new case without an id takes the next one; an update sets every column but the id (@p0).
            Dim strSql As String
            If oOldComp Is Nothing Then
                strSql = "insert into cases(" & String.Join(", ", ImportColumns) & ", addedby) values(" & If(strCaseId = "", "default", "@p0") & ", " &
                    dataBase.Params(ImportColumns.Length, 1) & ") returning caseid"
            Else
                strSql = "update cases set (" & String.Join(", ", ImportColumns.Skip(1)) & ", changedby) = (" & dataBase.Params(ImportColumns.Length, 1) & "), " &
                    "datechanged = now() where upper(caseid) = @p0 returning caseid"
            End If
            SetStage(oConn, dataBase.CreateCommand(oConn, strSql, oValues).ExecuteScalar().ToString)
            If oOldComp Is Nothing Then nAdded += 1 Else nUpdated += 1
            Return True
        Catch ex As PostgresException
            dataBase.CreateCommand(oConn, "rollback to savepoint importrow").ExecuteNonQuery()
            LogImportErrors(oConn, nLogId, oRowValues, New List(Of Integer) From {If(ex.SqlState = "22001", 7, 8)})
            Return False
        End Try
    End Function

    Private Shared Function ImportDate(ByVal prmValue As String) As Object
        If prmValue = "" Then Return Nothing
        Return DateTime.ParseExact(prmValue, "MM/dd/yyyy", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ImportAmount(ByVal prmValue As String) As Object
        If prmValue = "" Then Return Nothing
        Return Decimal.Parse(prmValue, NumberStyles.Any, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The import log's header: FileName, TOTAL, ADDED, UPDATED, FAILED.</summary>
    Public Function GetSummaryImport(ByVal prmLogId As Integer) As DataSet
        Return dataBase.Fill(Nothing, "IMPORTLOG", "select filename, total, added, updated, failed from importlog where logimportid = @p0", prmLogId)
    End Function

    ''' <summary>The reasons rows of the import were not stored (errorid, description).</summary>
    Public Function GetErrorImport(ByVal prmLogId As Integer) As DataSet
        Return dataBase.Fill(Nothing, "IMPORTERRORS", "select errorid, description from importlogerrors where logimportid = @p0 group by errorid, description order by errorid", prmLogId)
    End Function

    ''' <summary>The case ids (column 0) of the rows not stored for one reason.</summary>
    Public Function GetDetailErrorsImport(ByVal prmLogId As Integer, ByVal prmErrorId As Integer) As DataSet
        Return dataBase.Fill(Nothing, "IMPORTERRORCASES", "select caseid from importlogerrors where logimportid = @p0 and errorid = @p1 order by importerrorid", prmLogId, prmErrorId)
    End Function

End Class
