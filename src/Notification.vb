Imports System.Configuration
Imports System.Net.Configuration
Imports System.Net.Mail

''' <summary>The case events that send a mail.</summary>
Public Enum NotificationType
    SL21Issued
    CaseUnlocked
End Enum

''' <summary>How a recipient gets the mail.</summary>
Public Enum SendType
    SEND_To
    SEND_Cc
End Enum

Public Class Recipient
    Public Property Email As String
    Public Property SendAs As SendType
End Class

''' <summary>
''' A case notification: one mail with the subject and body formats of Constants filled from the case
''' and its client, sent through web.config's mail settings.
''' </summary>
Public Class Notification
    Private _strCaseId As String
    Private _strApplNIN As String

    Public Property Recipients As Recipient()
    Public Property Notification_Type As NotificationType

    Public Sub New(ByVal prmCaseId As String, ByVal prmApplNIN As String)
        _strCaseId = prmCaseId
        _strApplNIN = prmApplNIN
    End Sub

    Public Sub ProcessNotification()
        Dim strSubject As String = Constants.CONST_NOTIF_FORMAT_SL21ISSUED_SUBJECT
        Dim strBody As String = Constants.CONST_NOTIF_FORMAT_SL21ISSUED_BODY
        If Notification_Type = NotificationType.CaseUnlocked Then
            strSubject = Constants.CONST_NOTIF_FORMAT_CASEUNLOCKED_SUBJECT
            strBody = Constants.CONST_NOTIF_FORMAT_CASEUNLOCKED_BODY
        End If
        Dim oClient As CAMS_BL.EC_Client = New CAMS_BL.CC_Client().GetClientByID(_strApplNIN)
        If oClient Is Nothing Then oClient = New CAMS_BL.EC_Client With {.Surname = "", .Name = ""}

        Using oMsg As New MailMessage
            oMsg.Subject = strSubject.Replace("<CASEID>", _strCaseId).Replace("<APPLNIN>", _strApplNIN)
            oMsg.Body = strBody.Replace("<SURNAME>", oClient.Surname.Trim).Replace("<NAME>", oClient.Name.Trim)
            oMsg.IsBodyHtml = True
            For Each oRecipient As Recipient In Recipients
                If String.IsNullOrEmpty(oRecipient.Email) Then Continue For
                If oRecipient.SendAs = SendType.SEND_To Then oMsg.To.Add(oRecipient.Email) Else oMsg.CC.Add(oRecipient.Email)
            Next
            ' The mail settings are applied here, since Mono's SmtpClient does not read them from web.config.
            Dim oSettings As SmtpSection = CType(ConfigurationManager.GetSection("system.net/mailSettings/smtp"), SmtpSection)
            Dim oSmtp As New SmtpClient
            oMsg.From = New MailAddress(oSettings.From)
            oSmtp.DeliveryMethod = oSettings.DeliveryMethod
            If oSettings.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory Then
                oSmtp.PickupDirectoryLocation = oSettings.SpecifiedPickupDirectory.PickupDirectoryLocation
            Else
                oSmtp.Host = oSettings.Network.Host
                oSmtp.Port = oSettings.Network.Port
            End If
            oSmtp.Send(oMsg)
        End Using
    End Sub

End Class
