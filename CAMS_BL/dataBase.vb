Imports System.Configuration
Imports Npgsql

''' <summary>
''' The one data-access helper of the business layer: opens the connection named CAMS in
''' web.config and runs SQL whose values are bound as the parameters @p0, @p1, ...
''' </summary>
Public Class dataBase

    Public Shared Function GetConnection() As NpgsqlConnection
        Dim oConn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAMS").ConnectionString)
        oConn.Open()
        Return oConn
    End Function

    Public Shared Function CreateCommand(ByVal oConn As NpgsqlConnection, ByVal strSql As String, ByVal ParamArray prmValues() As Object) As NpgsqlCommand
        Dim oCmd As New NpgsqlCommand(strSql, oConn)
        For i As Integer = 0 To prmValues.Length - 1
            If prmValues(i) Is Nothing Then
                oCmd.Parameters.AddWithValue("p" & i, DBNull.Value)
            Else
                oCmd.Parameters.AddWithValue("p" & i, prmValues(i))
            End If
        Next
        Return oCmd
    End Function

    ''' <summary>Fills (or adds to) a DataSet table named prmTable with the rows of the query.</summary>
    Public Shared Function Fill(ByVal ds As DataSet, ByVal prmTable As String, ByVal strSql As String, ByVal ParamArray prmValues() As Object) As DataSet
        If ds Is Nothing Then ds = New DataSet
        Using oConn As NpgsqlConnection = GetConnection()
            Dim da As New NpgsqlDataAdapter(CreateCommand(oConn, strSql, prmValues))
            da.Fill(ds, prmTable)
        End Using
        Return ds
    End Function

    ''' <summary>
    ''' Fills a table with one page (1-based, nRecordsPerPage rows) of the query's rows; page 0 or size 0
    ''' gives every row. The query's own values are @p0 ...; the page's limit and offset follow them.
    ''' </summary>
    Public Shared Function FillPage(ByVal prmTable As String, ByVal strSql As String, ByVal nPage As Integer, ByVal nRecordsPerPage As Integer, ByVal ParamArray prmValues() As Object) As DataSet
        Dim values As New List(Of Object)(prmValues)
        If nPage > 0 AndAlso nRecordsPerPage > 0 Then
            values.Add(nRecordsPerPage)
            values.Add((nPage - 1) * nRecordsPerPage)
        Else
            values.Add(Nothing)
            values.Add(0)
        End If
        Return Fill(Nothing, prmTable, strSql & " limit @p" & prmValues.Length & " offset @p" & (prmValues.Length + 1), values.ToArray)
    End Function

    Public Shared Function Execute(ByVal strSql As String, ByVal ParamArray prmValues() As Object) As Integer
        Using oConn As NpgsqlConnection = GetConnection()
            Return CreateCommand(oConn, strSql, prmValues).ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Runs a statement on one record: False with prmMessage "NOEXISTS" when it touched no row, or with
    ''' the error text when it failed.
    ''' </summary>
    Public Shared Function ExecuteOnRecord(ByVal strSql As String, ByRef prmMessage As String, ByVal ParamArray prmValues() As Object) As Boolean
        Try
            If Execute(strSql, prmValues) > 0 Then Return True
            prmMessage = "NOEXISTS"
        Catch ex As Exception
            prmMessage = ex.Message
        End Try
        Return False
    End Function

    ''' <summary>True when the query returns a row.</summary>
    Public Shared Function Exists(ByVal strSql As String, ByVal ParamArray prmValues() As Object) As Boolean
        Return Scalar(strSql, prmValues) IsNot Nothing
    End Function

    ''' <summary>The parameter names of nCount values from @p(nFirst) on, separated by commas: "@p0, @p1, ...".</summary>
    Public Shared Function Params(ByVal nCount As Integer, Optional ByVal nFirst As Integer = 0) As String
        Dim strNames(nCount - 1) As String
        For i As Integer = 0 To nCount - 1
            strNames(i) = "@p" & (nFirst + i)
        Next
        Return String.Join(", ", strNames)
    End Function

    ''' <summary>
    ''' Adds " and <condition>" to a search's where clause when the value is given, the value bound as the
    ''' next parameter, whose number replaces {0} in the condition.
    ''' </summary>
    Public Shared Sub AddCondition(ByRef strWhere As String, ByVal prmValues As List(Of Object), ByVal strCondition As String, ByVal prmValue As Object)
        If prmValue Is Nothing OrElse prmValue.ToString = "" Then Exit Sub
        strWhere &= " and " & String.Format(strCondition, prmValues.Count)
        prmValues.Add(prmValue)
    End Sub

    Public Shared Function Scalar(ByVal strSql As String, ByVal ParamArray prmValues() As Object) As Object
        Using oConn As NpgsqlConnection = GetConnection()
            Return CreateCommand(oConn, strSql, prmValues).ExecuteScalar()
        End Using
    End Function

End Class
