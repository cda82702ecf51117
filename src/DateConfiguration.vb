Imports System.Globalization
Imports System.Web

Public Class DateConfiguration

    ''' <summary>
    ''' Builds the client's short date pattern from the first browser language. When the pattern
    ''' splits on "/" into three parts, single M or d become MM or dd, so "M/d/yyyy" turns into
    ''' "MM/dd/yyyy" and day 5 of month 3 renders as 03/05/…. It returns the formatted date and the
    ''' pattern. Any failure falls back to MM/dd/yyyy.
    ''' </summary>
    Public Shared Function DateInClientFormat(ByVal dFecha As Date, ByRef req As HttpRequest) As String()
        Dim localeFormat As CultureInfo
        Dim shortPattern(1) As String
        Try
            localeFormat = New CultureInfo(req.UserLanguages(0))
            Dim str As String = localeFormat.DateTimeFormat.ShortDatePattern
            Dim format() As String = str.Split("/")
            If format.Length = 3 Then
                Dim i As Integer
                For i = 0 To format.GetUpperBound(0)
                    If format(i).Length = 1 Then
                        If format(i).Equals("M") Then
                            format(i) = "MM"
                        ElseIf format(i).Equals("d") Then
                            format(i) = "dd"
                        End If
                    End If
                Next
                str = format(0) & "/" & format(1) & "/" & format(2)
            End If
            shortPattern(0) = dFecha.Date.ToString(str)
            shortPattern(1) = str
            Return shortPattern

        Catch ex As Exception
            shortPattern(0) = dFecha.Date.ToString("MM/dd/yyyy")
            shortPattern(1) = "MM/dd/yyyy"
            Return shortPattern
        End Try

    End Function

    ''' <summary>
    ''' Parses with the client's culture first. If that fails, it retries with the invariant
    ''' culture, and a second failure propagates to the caller.
    ''' </summary>
    Public Shared Function DateInClientFormat(ByVal strfecha As String, ByRef req As HttpRequest) As Date
        Dim localeFormat As CultureInfo
        Dim fecha As Date
        Try
            localeFormat = New CultureInfo(req.UserLanguages(0))
            fecha = Convert.ToDateTime(strfecha, localeFormat.DateTimeFormat)
            Return fecha
        Catch ex As Exception
            localeFormat = CultureInfo.InvariantCulture
            fecha = Convert.ToDateTime(strfecha, localeFormat.DateTimeFormat)
            Return fecha
        End Try

    End Function
    Public Shared Function DateInDatabaseFormat(ByVal dFecha As Date) As String
        Return dFecha.ToString("yyyy-MM-dd")
    End Function
End Class
