''' <summary>A reminder setting: its threshold and TTTRBRT, both in weeks.</summary>
Public Class EC_Reminder
    Public Property ReminderID As Integer
    Public Property Threshold As Integer
    Public Property TTTRBRT As Integer
End Class
