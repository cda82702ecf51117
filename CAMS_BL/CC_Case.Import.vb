Imports System.Globalization
Imports System.Xml
Imports Npgsql

Partial Public Class CC_Case

    ' The case columns an import row sets, in the order of their parameters (@p0 ... @p27).
    Private Shared ReadOnly ImportColumns() As String = {"caseid", "applidn", "status", "reasonid", "granttypeid", "grantofficeid", "ha",
        "ogrefsche", "ogccontact", "ogcvisited", "ogamdsche", "ogrefnum", "ogsimult", "ogsgranttypeid", "ogsrefnum", "appdate", "appaproval",
        "apprevsch", "contractorid", "sl21onsite", "wccos", "wccomp", "wcovercost", "wcgrant", "wcsovercost", "wcsgrant", "canceldate", "comments"}

    ' The reasons a row is not stored, by errorid.
    Private Shared ReadOnly ImportErrors() As String = {"", "CASE NOT PROCESSED: Unknown HA", "CASE NOT PROCESSED: Unknown Grant Office",
        "CASE NOT PROCESSED: Unknown Grant Type", "CASE NOT PROCESSED: Unknown Contractor"}

    ''' <summary>
    ''' Stores the rows (ROOT/TABLA, dates MM/dd/yyyy) of an imported workbook: a case whose CASEID is new is added,
    ''' one that exists is updated, its client looked up or added by APPLIDN. A row naming an unknown HA, grant
    ''' office, grant type or contractor is not stored and is logged. prmLogId returns the import log id, or the
    ''' message when nothing could be stored.
    ''' </summary>
    Public Function ImportCases(ByVal prmXml As String, ByVal prmAccessGroup As String, ByVal prmUserId As Integer, ByVal prmLogin As String, ByVal prmFileName As String, ByVal prmRows As Integer, ByVal prmInvalid As Integer, ByRef prmLogId As String) As Boolean
        Using oConn As NpgsqlConnection = dataBase.GetConnection()
            Dim oTran As NpgsqlTransaction = oConn.BeginTransaction()
            Try
                Dim doc As New XmlDocument
                doc.LoadXml(prmXml)
                Dim nLogId As Integer = CInt(dataBase.CreateCommand(oConn, "insert into importlog(filename, total, userid, login) values(@p0, @p1, @p2, @p3) returning logimportid", prmFileName, prmRows, prmUserId, prmLogin).ExecuteScalar())
                Dim nAdded, nUpdated As Integer
                Dim nFailed As Integer = prmInvalid
                For Each row As XmlElement In doc.SelectNodes("/ROOT/TABLA")
                    If Not ImportRow(oConn, nLogId, row, prmLogin, nAdded, nUpdated) Then nFailed += 1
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

    ' Stores one row; False (with its errors logged) when it names something unknown.
    Private Function ImportRow(ByVal oConn As NpgsqlConnection, ByVal nLogId As Integer, ByVal row As XmlElement, ByVal prmLogin As String, ByRef nAdded As Integer, ByRef nUpdated As Integer) As Boolean
        Dim look = Function(query As String, value As String) As Object
                       If value = "" Then Return Nothing
                       Return dataBase.CreateCommand(oConn, query, value).ExecuteScalar()
                   End Function
        Dim att = Function(name As String) row.GetAttribute(name).Trim
        Dim errors As New List(Of Integer)
        Dim ha As Object = look("select userid from users where accessgroup = 'HA' and upper(abbreviation) = upper(@p0)", att("HA"))
        If ha Is Nothing And att("HA") <> "" Then errors.Add(1)
        Dim go As Object = look("select grantofficeid from grantoffices where upper(grantofficeid) = upper(@p0)", att("GO"))
        If go Is Nothing And att("GO") <> "" Then errors.Add(2)
        Dim gtSql As String = "select granttypeid from granttypes where upper(granttypeid) = upper(@p0)"
        Dim gt As Object = look(gtSql, att("GTYPE"))
        Dim sgt As Object = look(gtSql, att("SGTYPE"))
        If (gt Is Nothing And att("GTYPE") <> "") Or (sgt Is Nothing And att("SGTYPE") <> "") Then errors.Add(3)
        Dim contractor As Object = look("select min(contractorid) from contractors where upper(companyname) = upper(@p0)", att("CONTRACTORNAME"))
        If (contractor Is Nothing OrElse IsDBNull(contractor)) And att("CONTRACTORNAME") <> "" Then errors.Add(4)

        Dim caseId As String = att("CASEID").ToUpper
        If errors.Count > 0 Then
            For Each nErrorId As Integer In errors
                dataBase.CreateCommand(oConn, "insert into importlogerrors(logimportid, errorid, description, caseid) values(@p0, @p1, @p2, @p3)",
                                       nLogId, nErrorId, ImportErrors(nErrorId), If(caseId = "", att("APPLIDN"), caseId)).ExecuteNonQuery()
            Next
            Return False
        End If

        Dim applIdn As String = att("APPLIDN").ToUpper
        If applIdn <> "" AndAlso look("select 1 from clients where applidn = @p0", applIdn) Is Nothing Then
            dataBase.CreateCommand(oConn, "insert into clients(applidn, title, surname, name, address, appldob, telephone, addedby) values(@p0, (select min(idsequence) from titles where upper(description) = upper(@p1) or idsequence = upper(@p1)), @p2, @p3, @p4, @p5, @p6, @p7)",
                                   applIdn, att("TITLEDESC"), att("SURNAME"), att("NAME"), att("ADDRESS"), ImportDate(att("DOB")), att("TEL"), prmLogin).ExecuteNonQuery()
        End If

        ' The case page's rule: a completion-paid date closes the case unless it is cancelled; removing it reopens it.
        Dim oldComp As Object = look("select wccomp from cases where upper(caseid) = @p0", caseId)
        Dim status As String = att("STATUS").ToUpper
        If att("COMP") <> "" AndAlso status <> "CA" Then
            status = "CL"
        ElseIf att("COMP") = "" AndAlso oldComp IsNot Nothing AndAlso Not IsDBNull(oldComp) AndAlso status <> "CA" Then
            status = "N"
        End If

        Dim values() As Object = {caseId, If(applIdn = "", Nothing, applIdn), status, If(att("REASONCODE") = "", Nothing, att("REASONCODE")), gt, go, ha,
            ImportDate(att("SCHEDULE")), ImportDate(att("CLIENT")), ImportDate(att("VISIT")), ImportDate(att("AMENDED")), att("REFNUM"),
            If(sgt Is Nothing, "N", "Y"), sgt, att("SREFNUM"), ImportDate(att("APPLICATION")), ImportDate(att("APPROVED")), ImportDate(att("REVISED")),
            contractor, ImportDate(att("ONSITE")), ImportDate(att("COMS")), ImportDate(att("COMP")), ImportAmount(att("OVCOST")),
            ImportAmount(att("CGRANT")), ImportAmount(att("SOVCOST")), ImportAmount(att("SCGRANT")), ImportDate(att("CANCDATE")), att("COMMENT"), prmLogin}
        Dim sql As String
        If oldComp Is Nothing Then
            Dim params As New List(Of String)
            For i As Integer = 0 To ImportColumns.Length
                params.Add("@p" & i)
            Next
            If caseId = "" Then params(0) = "default"
            sql = "insert into cases(" & String.Join(", ", ImportColumns) & ", addedby) values(" & String.Join(", ", params) & ") returning caseid"
            nAdded += 1
        Else
            Dim sets As New List(Of String)
            For i As Integer = 1 To ImportColumns.Length - 1
                sets.Add(ImportColumns(i) & " = @p" & i)
            Next
            sql = "update cases set " & String.Join(", ", sets) & ", changedby = @p" & ImportColumns.Length & ", datechanged = now() where upper(caseid) = @p0 returning caseid"
            nUpdated += 1
        End If
        caseId = dataBase.CreateCommand(oConn, sql, values).ExecuteScalar().ToString
        SetStage(oConn, caseId)
        Return True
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
