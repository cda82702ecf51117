Imports System.Globalization

Partial Public Class CC_Client

    ' The clients columns, named as the EC_Client properties they hold.
    Private Const CLIENT_COLUMNS As String = "applidn, title, surname, name, gender, ethnicity, religion, maritalstatus, address, postcode, partidn, mobile, telephone, email, appldob, partdob, pension, pensioncredit, occuppension, incomesupport, otherincome, savings, savingamount, professionalid, ageproperty, propertytype, tenure, mortgage, loftinsulation, otheroccupants, namedeed, whereheld, provetitle, mortconsent, landconsent, tenancyagree, deedorganized, contactname1, contactname2, contactname3, comments"
    ''' <summary>
    ''' One format serves both directions: GetClientByID writes dates into the client's text
    ''' properties with it, and Values and the visit range of GetClients parse text back with it. A
    ''' date read by GetClientByID can therefore be saved again unchanged.
    ''' </summary>
    Private Const DATE_FORMAT As String = "dd/MM/yyyy"

    ''' <summary>The client lists: ETHNICITY, RELIGION, PROPERTYTYPE, TENURE, TITLE, MARITALSTATUS (IDSEQUENCE, DESCRIPTION) and OT (PROFESSIONALID, FULLNAME).</summary>
    Public Function GetDataForControls() As DataSet
        Dim ds As New DataSet
        dataBase.Fill(ds, "ETHNICITY", "select idsequence, description from ethnicities order by idsequence")
        dataBase.Fill(ds, "RELIGION", "select idsequence, description from religions order by idsequence")
        dataBase.Fill(ds, "PROPERTYTYPE", "select idsequence, description from propertytypes order by idsequence")
        dataBase.Fill(ds, "TENURE", "select idsequence, description from tenures order by idsequence")
        dataBase.Fill(ds, "TITLE", "select idsequence, description from titles order by description")
        dataBase.Fill(ds, "MARITALSTATUS", "select idsequence, description from maritalstatuses order by idsequence")
        dataBase.Fill(ds, "OT", "select professionalid, fullname from professionals where profession = 'OT' order by fullname")
        Return ds
    End Function

    ''' <summary>Reserves a new client id for a client with no NI number yet.</summary>
    Public Function GetGeneratedClientID() As String
        ' Inserts a row with only its defaults and returns the id the table generates for it, as
        ' text.
        Return Convert.ToString(dataBase.Scalar("insert into generatedclientids default values returning clientid"))
    End Function

    ''' <summary>Releases a reserved client id (never a client).</summary>
    Public Function DeleteGeneratedClientID(ByVal prmClientId As String) As Boolean
        ' True only when a row was removed. An id that was never reserved, such as a real NI
        ' number, gives False. SaveClient ignores this result, so saving such a client still
        ' succeeds.
        Return dataBase.Execute("delete from generatedclientids where clientid = @p0", prmClientId) > 0
    End Function

    ''' <summary>The client, or Nothing.</summary>
    Public Function GetClientByID(ByVal prmClientId As String) As EC_Client
        Dim ds As DataSet = dataBase.Fill(Nothing, "CLIENTS", "select " & CLIENT_COLUMNS & " from clients where upper(applidn) = upper(@p0)", prmClientId)
        ' No match returns Nothing, not an empty client.
        If ds.Tables(0).Rows.Count = 0 Then Return Nothing
        Dim oClient As New EC_Client
        For Each col As DataColumn In ds.Tables(0).Columns
            Dim value As Object = ds.Tables(0).Rows(0)(col)
            Dim strValue As String
            ' Nulls become "" and dates become dd/MM/yyyy. Other values use the invariant culture,
            ' so a saving amount reads as 1234.5 and Decimal.Parse in Values reads it back the
            ' same way.
            If IsDBNull(value) Then
                strValue = String.Empty
            ElseIf TypeOf value Is Date Then
                strValue = CDate(value).ToString(DATE_FORMAT)
            Else
                strValue = Convert.ToString(value, CultureInfo.InvariantCulture)
            End If
            ' Each selected column is written to the public EC_Client property of the same name,
            ' whatever its case. Every name in CLIENT_COLUMNS therefore needs such a property, and
            ' that property must accept a string.
            GetType(EC_Client).GetProperty(col.ColumnName, Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).SetValue(oClient, strValue)
        Next
        Return oClient
    End Function

    ''' <summary>Adds the client. strError: ID_EXISTS (NI number taken), INFO_EXISTS (same surname and address), or the error.</summary>
    Public Function SaveClient(ByVal prmClient As EC_Client, ByRef strError As String) As Boolean
        Try
            ' The id is checked first, so ID_EXISTS is reported when both duplicates apply.
            If ClientExists(prmClient.ApplIDN) Then
                strError = "ID_EXISTS"
                Return False
            End If
            ' The surname must match exactly, but the address ignores case. "1 High St" and "1
            ' HIGH ST" count as the same address, while "Smith" and "SMITH" are different
            ' surnames.
            If dataBase.Exists("select 1 from clients where surname = @p0 and upper(address) = upper(@p1)", prmClient.Surname, prmClient.Address) Then
                strError = "INFO_EXISTS"
                Return False
            End If
            ' The list copy lets addedby follow the 41 column values. The order must stay that of
            ' the insert's column list.
            Dim prm As New List(Of Object)(Values(prmClient))
            prm.Add(prmClient.AddedBy)
            ' With 42 values, 42 placeholders are generated, one for each inserted column.
            dataBase.Execute("insert into clients (" & CLIENT_COLUMNS & ", addedby) values (" & dataBase.Params(prm.Count) & ")", prm.ToArray)
            ' A reserved id the client now holds is no longer reserved.
            DeleteGeneratedClientID(prmClient.ApplIDN)
            strError = String.Empty
            Return True
        Catch ex As Exception
            strError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Updates the client prmOldId, whose NI number may change. strError: OLDID_NOEXISTS, NEWID_EXISTS, or the error.</summary>
    Public Function UpdateClient(ByVal prmOldId As String, ByVal prmClient As EC_Client, ByRef strError As String) As Boolean
        Try
            If Not ClientExists(prmOldId) Then
                strError = "OLDID_NOEXISTS"
                Return False
            End If
            ' The ids are compared in upper case, so changing only the letter case of the id skips
            ' the check. "ab123456c" to "AB123456C" is not a new id.
            If prmClient.ApplIDN.ToUpper <> prmOldId.ToUpper AndAlso ClientExists(prmClient.ApplIDN) Then
                strError = "NEWID_EXISTS"
                Return False
            End If
            Dim prm As New List(Of Object)(Values(prmClient))
            prm.Add(prmClient.ChangedBy)
            prm.Add(prmOldId)
            ' There are 43 values: 41 columns, changedby and then the old id. Params gets 42, so
            ' the set list covers the first 42 values and the old id is referenced separately as
            ' @p42.
            dataBase.Execute("update clients set (" & CLIENT_COLUMNS & ", changedby) = (" & dataBase.Params(prm.Count - 1) & "), datechanged = now() where upper(applidn) = upper(@p" & (prm.Count - 1) & ")", prm.ToArray)
            strError = String.Empty
            Return True
        Catch ex As Exception
            strError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Deletes the client. strError: NOEXISTS, or the error (e.g. the client has cases).</summary>
    Public Function DeleteClient(ByVal prmClient As EC_Client, ByRef strError As String) As Boolean
        Return dataBase.ExecuteOnRecord("delete from clients where upper(applidn) = upper(@p0)", strError, prmClient.ApplIDN)
    End Function

    ''' <summary>
    ''' One page (1-based; 0, 0 = all rows) of the clients matching every criterion given, with SURNAME, NAME,
    ''' APPLIDN, ADDRESS, POSTCODE, GENDER, RELIGION, AGE, the five income flags, MOREAMOUNT and LESSAMOUNT
    ''' (the savings amount by its M/L flag) and record_count. OYThan O/Y: older/younger than Age (none: that age);
    ''' IniDVisited/FinDVisited (dd/MM/yyyy): a case visited in the range; Saving M/L: more/less than SavAmount;
    ''' the W flags: Y = with that income, N = any. record_count is numeric (Decimal), as the page's page count needs.
    ''' </summary>
    Public Function GetClients(ByVal prmPage As Integer, ByVal prmRecordsPerPage As Integer, ByVal prmSurname As String, ByVal prmName As String,
                               ByVal prmApplNin As String, ByVal prmAddress As String, ByVal prmPostcode As String, ByVal prmGender As String,
                               ByVal prmReligion As String, ByVal prmOYThan As String, ByVal prmAge As String, ByVal prmIniDVisited As String,
                               ByVal prmFinDVisited As String, ByVal prmSaving As String, ByVal prmSavAmount As String, ByVal prmWPension As String,
                               ByVal prmWOCCPen As String, ByVal prmWIncSup As String, ByVal prmWPenCred As String, ByVal prmWOthInc As String) As DataSet
        Dim prm As New List(Of Object)
        ' Starts empty because the query supplies " where true" and the conditions are appended
        ' after it.
        Dim strWhere As String = String.Empty
        dataBase.AddCondition(strWhere, prm, "c.surname ilike '%' || @p{0} || '%'", prmSurname)
        dataBase.AddCondition(strWhere, prm, "c.name ilike '%' || @p{0} || '%'", prmName)
        dataBase.AddCondition(strWhere, prm, "c.applidn ilike '%' || @p{0} || '%'", prmApplNin)
        dataBase.AddCondition(strWhere, prm, "c.address ilike '%' || @p{0} || '%'", prmAddress)
        dataBase.AddCondition(strWhere, prm, "c.postcode ilike '%' || @p{0} || '%'", prmPostcode)
        dataBase.AddCondition(strWhere, prm, "c.gender = @p{0}", prmGender)
        dataBase.AddCondition(strWhere, prm, "c.religion = @p{0}", prmReligion)
        If prmAge <> "" Then
            ' "O" makes the age strictly greater and "Y" strictly less. Any other value matches
            ' the exact age. With Age "70" and "O", a 70-year-old is excluded. A non-numeric age
            ' makes Convert.ToInt32 throw.
            Dim strOp As String = If(prmOYThan = "O", ">", If(prmOYThan = "Y", "<", "="))
            dataBase.AddCondition(strWhere, prm, "date_part('year', age(c.appldob)) " & strOp & " @p{0}", Convert.ToInt32(prmAge))
        End If
        If prmIniDVisited <> "" OrElse prmFinDVisited <> "" Then
            ' The client matches when at least one of its cases has a visit date within the
            ' bounds. Either bound may be missing.
            Dim strVisited As String = "exists (select 1 from cases k where k.applidn = c.applidn and k.ogcvisited is not null"
            If prmIniDVisited <> "" Then
                ' The placeholder takes prm.Count before the value is added, so its number equals
                ' the value's position in prm.
                strVisited &= " and k.ogcvisited >= @p" & prm.Count
                prm.Add(Date.ParseExact(prmIniDVisited, DATE_FORMAT, CultureInfo.InvariantCulture))
            End If
            If prmFinDVisited <> "" Then
                strVisited &= " and k.ogcvisited <= @p" & prm.Count
                prm.Add(Date.ParseExact(prmFinDVisited, DATE_FORMAT, CultureInfo.InvariantCulture))
            End If
            strWhere &= " and " & strVisited & ")"
        End If
        ' Any value other than M or L ignores SavAmount entirely. With "M" and "5000" the filter
        ' is savings = 'M' and savingamount >= 5000, so the bound itself is included.
        If prmSaving = "M" OrElse prmSaving = "L" Then
            dataBase.AddCondition(strWhere, prm, "c.savings = @p{0}", prmSaving)
            If prmSavAmount <> "" Then dataBase.AddCondition(strWhere, prm, "c.savingamount " & If(prmSaving = "M", ">=", "<=") & " @p{0}", Decimal.Parse(prmSavAmount, CultureInfo.InvariantCulture))
        End If
        ' Only "Y" narrows the results. These conditions are fixed text and need no parameter.
        If prmWPension = "Y" Then strWhere &= " and c.pension = 'Y'"
        If prmWOCCPen = "Y" Then strWhere &= " and c.occuppension = 'Y'"
        If prmWIncSup = "Y" Then strWhere &= " and c.incomesupport = 'Y'"
        If prmWPenCred = "Y" Then strWhere &= " and c.pensioncredit = 'Y'"
        If prmWOthInc = "Y" Then strWhere &= " and c.otherincome = 'Y'"

        ' The saving amount appears in moreamount or lessamount according to its flag, and the
        ' other column is null. The three-part order keeps the pages stable when people share a
        ' surname and name.
        Dim strSql As String = "select c.surname, c.name, c.applidn, c.address, c.postcode, c.gender, r.description as religion," &
            " date_part('year', age(c.appldob))::integer as age, c.pension, c.pensioncredit, c.occuppension, c.otherincome, c.incomesupport," &
            " case when c.savings = 'M' then c.savingamount end as moreamount, case when c.savings = 'L' then c.savingamount end as lessamount," &
            " count(*) over ()::numeric as record_count from clients c left join religions r on r.idsequence = c.religion" &
            " where true" & strWhere & " order by c.surname, c.name, c.applidn"
        Return dataBase.FillPage("CLIENTS", strSql, prmPage, prmRecordsPerPage, prm.ToArray)
    End Function

    Private Function ClientExists(ByVal prmClientId As String) As Boolean
        ' The id compares without regard to case, as in the other client lookups.
        Return dataBase.Exists("select 1 from clients where upper(applidn) = upper(@p0)", prmClientId)
    End Function

    ''' <summary>The client's values in the order of CLIENT_COLUMNS, typed for their columns ("" = null for dates and numbers).</summary>
    Private Function Values(ByVal prmClient As EC_Client) As Object()
        ' The list is separated by ", ", so each name is trimmed before it is used as a property
        ' name or a case label.
        Dim cols() As String = CLIENT_COLUMNS.Split(","c)
        Dim result(cols.Length - 1) As Object
        For i As Integer = 0 To cols.Length - 1
            Dim col As String = cols(i).Trim
            ' A property that is Nothing becomes "" through Convert.ToString.
            Dim strValue As String = Convert.ToString(GetType(EC_Client).GetProperty(col, Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).GetValue(prmClient))
            Select Case col
                Case "appldob", "partdob"
                    ' A blank date or number leaves its slot as Nothing. A malformed one throws,
                    ' and SaveClient and UpdateClient turn that into strError.
                    If strValue.Trim <> "" Then result(i) = Date.ParseExact(strValue.Trim, DATE_FORMAT, CultureInfo.InvariantCulture)
                Case "savingamount"
                    If strValue.Trim <> "" Then result(i) = Decimal.Parse(strValue.Trim, CultureInfo.InvariantCulture)
                Case "professionalid", "ageproperty"
                    If strValue.Trim <> "" Then result(i) = Convert.ToInt32(strValue.Trim)
                Case Else
                    ' Text columns keep "" rather than null.
                    result(i) = strValue
            End Select
        Next
        Return result
    End Function

End Class
