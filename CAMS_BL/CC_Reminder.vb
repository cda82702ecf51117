''' <summary>The thresholds the case targets and reminders are computed from.</summary>
Public Class CC_Reminder

    ''' <summary>Grant types with their threshold in months (GRANTTYPEID, THRESHOLD, DESCRIPTION).</summary>
    Public Function GetGrantTypes() As DataSet
        Return dataBase.Fill(Nothing, "GRANTTYPES", "select granttypeid, threshold, description from granttypes order by granttypeid")
    End Function

    ''' <summary>Reminder settings, thresholds in weeks (REMINDERID, DESCRIPTION, THRESHOLD, TTTRBRT).</summary>
    Public Function GetReminders() As DataSet
        Return dataBase.Fill(Nothing, "REMINDERS", "select reminderid, description, threshold, tttrbrt from reminders order by reminderid")
    End Function

    ''' <summary>Stores the reminder's threshold and TTTRBRT; "NOEXISTS" when there is no such reminder.</summary>
    Public Function Update(ByVal prmReminder As EC_Reminder, ByRef prmMessage As String) As Boolean
        Return dataBase.ExecuteOnRecord("update reminders set threshold = @p1, tttrbrt = @p2, datechanged = now() where reminderid = @p0", prmMessage, prmReminder.ReminderID, prmReminder.Threshold, prmReminder.TTTRBRT)
    End Function

End Class
