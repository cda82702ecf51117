''' <summary>Professionals: the maintenance list and form, and the professional the client page shows.</summary>
Public Class CC_Professional

    ''' <summary>
    ''' The columns GetProfessionalByID copies into EC_Professional; the text stops at the table
    ''' name so the method can append its where clause, and a new field needs adding both here and
    ''' to that copy.
    ''' </summary>
    Private Const PROFESSIONAL_COLUMNS As String = "select professionalid, surname, name, address, postcode, email, telephone, mobile, profession, addedby, changedby from professionals"

    ''' <summary>The lists the professionals form fills its choices from (PROFESSIONS).</summary>
    Public Function GetDataForControls() As DataSet
        ' Each profession's idsequence is the value EC_Professional.Profession holds and
        ' GetProfessionals filters on.
        Return dataBase.Fill(Nothing, "PROFESSIONS", "select idsequence, description from professions order by description")
    End Function

    ''' <summary>
    ''' One page of professionals with record_count (the rows over all pages); page 0 or size 0 gives
    ''' every row. A profession other than "" lists only that profession.
    ''' </summary>
    Public Function GetProfessionals(ByVal nPage As Integer, ByVal nRecordsPerPage As Integer, ByVal prmProfession As String) As DataSet
        ' @p0 is bound once and used twice: "" makes the first test true, so every row passes.
        ' FillPage then appends limit @p1 offset @p2, so page 3 of 20 gives limit 20 offset 40.
        ' count(*) over () is computed before the limit, so it counts all pages. The left join
        ' keeps professionals without a profession, and professionalid breaks ties between equal
        ' names so pages do not overlap.
        Return dataBase.FillPage("PROFESSIONALS", "select p.professionalid, p.surname, p.name, p.fullname, p.profession, f.description as professiondesc, p.telephone, p.mobile, p.email, count(*) over () as record_count" &
            " from professionals p left join professions f on f.idsequence = p.profession" &
            " where @p0 = '' or upper(p.profession) = upper(@p0) order by p.surname, p.name, p.professionalid",
            nPage, nRecordsPerPage, If(prmProfession, ""))
    End Function

    ''' <summary>The professional with the id, or Nothing.</summary>
    Public Function GetProfessionalByID(ByVal prmProfessionalID As Integer) As EC_Professional
        ' With no row for the id, the method returns Nothing, and callers must check for it.
        Dim ds As DataSet = dataBase.Fill(Nothing, "PROFESSIONALS", PROFESSIONAL_COLUMNS & " where professionalid = @p0", prmProfessionalID)
        If ds.Tables(0).Rows.Count = 0 Then Return Nothing
        Dim dr As DataRow = ds.Tables(0).Rows(0)
        Dim oProfessional As New EC_Professional
        With oProfessional
            .ProfessionalID = dr("professionalid")
            ' ToString turns NULL columns into "", so the form gets empty text rather than DBNull.
            .Surname = dr("surname").ToString
            .Name = dr("name").ToString
            .Address = dr("address").ToString
            .Postcode = dr("postcode").ToString
            .Email = dr("email").ToString
            .Telephone = dr("telephone").ToString
            .Mobile = dr("mobile").ToString
            .Profession = dr("profession").ToString
            .AddedBy = dr("addedby").ToString
            .ChangedBy = dr("changedby").ToString
        End With
        Return oProfessional
    End Function

    ''' <summary>
    ''' Inserts a new professional without a ProfessionalID and with no duplicate check. It returns
    ''' True on success, or False with the exception text in sErrorID.
    ''' </summary>
    Public Function SaveProfessional(ByVal prmProfessional As EC_Professional, ByRef sErrorID As String) As Boolean
        Try
            With prmProfessional
                ' Nothing strings are sent as ""; a "" profession is stored as NULL by nullif, so
                ' an unselected profession stores no id.
                dataBase.Execute("insert into professionals (surname, name, address, postcode, email, telephone, mobile, profession, addedby) values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, nullif(@p7, ''), @p8)",
                    If(.Surname, ""), If(.Name, ""), If(.Address, ""), If(.Postcode, ""), If(.Email, ""), If(.Telephone, ""), If(.Mobile, ""), If(.Profession, ""), .AddedBy)
            End With
            Return True
        Catch ex As Exception
            sErrorID = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Updates the professional; sErrorID is "NOEXISTS" when it is gone.</summary>
    Public Function UpdateProfessional(ByVal prmProfessional As EC_Professional, ByRef sErrorID As String) As Boolean
        With prmProfessional
            ' @p0 is the id and @p1 to @p9 follow the value list in order. The server's now()
            ' stamps datechanged.
            Return dataBase.ExecuteOnRecord("update professionals set surname = @p1, name = @p2, address = @p3, postcode = @p4, email = @p5, telephone = @p6, mobile = @p7, profession = nullif(@p8, ''), changedby = @p9, datechanged = now() where professionalid = @p0",
                sErrorID, .ProfessionalID, If(.Surname, ""), If(.Name, ""), If(.Address, ""), If(.Postcode, ""), If(.Email, ""), If(.Telephone, ""), If(.Mobile, ""), If(.Profession, ""), .ChangedBy)
        End With
    End Function

    ''' <summary>Deletes the professional; sErrorID is "NOEXISTS" when it is gone.</summary>
    Public Function DeleteProfessional(ByVal prmProfessional As EC_Professional, ByRef sErrorID As String) As Boolean
        ' Only the ProfessionalID of the object is used.
        Return dataBase.ExecuteOnRecord("delete from professionals where professionalid = @p0", sErrorID, prmProfessional.ProfessionalID)
    End Function

End Class
