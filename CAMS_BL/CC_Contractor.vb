''' <summary>Contractors: the maintenance list and form, and the contractor lists of the case page and reports.</summary>
Public Class CC_Contractor

    ''' <summary>
    ''' Holds the whole select up to the table name, so callers only append a where clause.
    ''' </summary>
    Private Const CONTRACTOR_COLUMNS As String = "select contractorid, companyname, contactname, address, postcode, telephone, mobile, fax, email, location, warrantyid, vatreg, vatnumber, valuework, addedby, changedby from contractors"

    ''' <summary>The lists the contractors form fills its choices from (LOCATIONS, WARRANTY).</summary>
    Public Function GetDataForControls() As DataSet
        Dim ds As New DataSet
        dataBase.Fill(ds, "LOCATIONS", "select idsequence, description from locations order by idsequence")
        dataBase.Fill(ds, "WARRANTY", "select idsequence, description from warranties order by idsequence")
        Return ds
    End Function

    ''' <summary>One page of contractors with record_count; page 0 or size 0 gives every row.</summary>
    Public Function GetContractors(ByVal nPage As Integer, ByVal nRecordsPerPage As Integer) As DataSet
        ' The order falls back to contractorid, so contractors with the same company name keep a
        ' fixed order from page to page.
        Return dataBase.FillPage("CONTRACTORS", "select c.contractorid, c.companyname, c.contactname, c.telephone, c.postcode, l.description as locationdesc, c.vatreg, c.valuework, count(*) over () as record_count" &
            " from contractors c left join locations l on l.idsequence = c.location order by c.companyname, c.contractorid", nPage, nRecordsPerPage)
    End Function

    ''' <summary>The contractor with the id, or Nothing.</summary>
    Public Function GetContractorByID(ByVal prmContractorID As Integer) As EC_Contractor
        Dim ds As DataSet = dataBase.Fill(Nothing, "CONTRACTORS", CONTRACTOR_COLUMNS & " where contractorid = @p0", prmContractorID)
        If ds.Tables(0).Rows.Count = 0 Then Return Nothing
        Dim dr As DataRow = ds.Tables(0).Rows(0)
        Dim oContractor As New EC_Contractor
        With oContractor
            ' The id is assigned as read. Every other column goes through ToString, so a null
            ' arrives as "".
            .ContractorId = dr("contractorid")
            .CompanyName = dr("companyname").ToString
            .ContactName = dr("contactname").ToString
            .Address = dr("address").ToString
            .Postcode = dr("postcode").ToString
            .Telephone = dr("telephone").ToString
            .Mobile = dr("mobile").ToString
            .Fax = dr("fax").ToString
            .Email = dr("email").ToString
            .Location = dr("location").ToString
            .WarrantyID = dr("warrantyid").ToString
            .VATReg = dr("vatreg").ToString
            .VATNumber = dr("vatnumber").ToString
            .ValueWork = dr("valuework").ToString
            .AddedBy = dr("addedby").ToString
            .ChangedBy = dr("changedby").ToString
        End With
        Return oContractor
    End Function

    ''' <summary>
    ''' Inserts a new contractor, and the database assigns its id. Returns False with the error text
    ''' in sErrorID on failure; on success sErrorID is left unchanged.
    ''' </summary>
    Public Function SaveContractor(ByVal prmContractor As EC_Contractor, ByRef sErrorID As String) As Boolean
        Try
            With prmContractor
                ' A null text property is sent as "", and VATReg defaults to "N". nullif turns ""
                ' into null for location, warranty and value of work. A ValueWork of "" is stored
                ' as null, while "2500" is cast to 2500.
                dataBase.Execute("insert into contractors (companyname, contactname, address, postcode, telephone, mobile, fax, email, location, warrantyid, vatreg, vatnumber, valuework, addedby)" &
                    " values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, nullif(@p8, ''), nullif(@p9, ''), @p10, @p11, nullif(@p12, '')::numeric, @p13)",
                    If(.CompanyName, ""), If(.ContactName, ""), If(.Address, ""), If(.Postcode, ""), If(.Telephone, ""), If(.Mobile, ""), If(.Fax, ""), If(.Email, ""),
                    If(.Location, ""), If(.WarrantyID, ""), If(.VATReg, "N"), If(.VATNumber, ""), If(.ValueWork, ""), .AddedBy)
            End With
            Return True
        Catch ex As Exception
            sErrorID = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Updates the contractor; sErrorID is "NOEXISTS" when it is gone.</summary>
    Public Function UpdateContractor(ByVal prmContractor As EC_Contractor, ByRef sErrorID As String) As Boolean
        With prmContractor
            ' The id is the first argument and binds to @p0 in the where clause. The field values
            ' bind to @p1 through @p14 in the order they appear.
            Return dataBase.ExecuteOnRecord("update contractors set companyname = @p1, contactname = @p2, address = @p3, postcode = @p4, telephone = @p5, mobile = @p6, fax = @p7, email = @p8," &
                " location = nullif(@p9, ''), warrantyid = nullif(@p10, ''), vatreg = @p11, vatnumber = @p12, valuework = nullif(@p13, '')::numeric, changedby = @p14, datechanged = now() where contractorid = @p0",
                sErrorID, .ContractorId, If(.CompanyName, ""), If(.ContactName, ""), If(.Address, ""), If(.Postcode, ""), If(.Telephone, ""), If(.Mobile, ""), If(.Fax, ""), If(.Email, ""),
                If(.Location, ""), If(.WarrantyID, ""), If(.VATReg, "N"), If(.VATNumber, ""), If(.ValueWork, ""), .ChangedBy)
        End With
    End Function

    ''' <summary>Deletes the contractor; sErrorID is "NOEXISTS" when it is gone.</summary>
    Public Function DeleteContractor(ByVal prmContractor As EC_Contractor, ByRef sErrorID As String) As Boolean
        ' Only the contractor's id is used.
        Return dataBase.ExecuteOnRecord("delete from contractors where contractorid = @p0", sErrorID, prmContractor.ContractorId)
    End Function

End Class
