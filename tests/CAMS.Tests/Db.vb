Imports Npgsql

''' <summary>Direct access to the test database, to store what a test needs and check what the site stored.</summary>
Public Class Db
    ''' <summary>
    ''' Uses CAMS_TEST_CONN when it is set, otherwise a local default test database.
    ''' </summary>
    Public Shared ReadOnly ConnectionString As String = If(Environment.GetEnvironmentVariable("CAMS_TEST_CONN"), "Host=127.0.0.1;Database=cams_test_8090;Username=cams;Password=cams")

    ''' <summary>
    ''' Each call opens and disposes its own connection with no explicit transaction, so every
    ''' statement commits on its own and no state is shared between calls.
    ''' </summary>
    Public Shared Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using conn As New NpgsqlConnection(ConnectionString)
            conn.Open()
            Return Command(conn, sql, values).ExecuteScalar()
        End Using
    End Function

    Public Shared Function Exec(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        Using conn As New NpgsqlConnection(ConnectionString)
            conn.Open()
            Return Command(conn, sql, values).ExecuteNonQuery()
        End Using
    End Function

    Private Shared Function Command(ByVal conn As NpgsqlConnection, ByVal sql As String, ByVal values() As Object) As NpgsqlCommand
        Dim cmd As New NpgsqlCommand(sql, conn)
        ' Values bind by position as p0, p1 and so on, so the SQL must refer to them as @p0, @p1;
        ' a Nothing becomes DBNull so a test can pass SQL null.
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
        Next
        Return cmd
    End Function

    ''' <summary>Adds a user whose password is stored as the site's Util.Encrypt stores it; returns its id.</summary>
    Public Shared Function AddUser(ByVal login As String, ByVal password As String, ByVal group As String, Optional ByVal outside As String = "Y") As Integer
        ' Deleting any existing row with the login first lets a rerun create the user again and
        ' return a fresh id.
        Exec("delete from users where login = @p0", login)
        ' @p0 serves as login, name and surname, and its first five characters uppercased as the
        ' abbreviation; the password is stored as the UTF-8 bytes of the encrypted text.
        Return CInt(Scalar("insert into users(login, password, name, surname, abbreviation, accessgroup, email, emailnotif, connectoutside, addedby) values(@p0, @p1, @p0, 'Tester', upper(substr(@p0, 1, 5)), @p2, '', 'N', @p3, 'test') returning userid",
                           login, System.Text.Encoding.UTF8.GetBytes(CAMS.Util.Encrypt(password)), group, outside))
    End Function

End Class
