''' <summary>
''' A mail to send through GGUI.SendToEMail: the SMTP server and its account, the sender, the
''' recipients (separated by ";" or ","), the subject, the text and the attached files
''' (separated by ";").
''' </summary>
Public Class MSMailParam
    Public MSMail_Server As String = String.Empty
    Public MSMail_Port As Integer = 25
    Public MSMail_SSL As Boolean
    Public MSMail_User As String = String.Empty
    Public MSMail_Password As String = String.Empty
    Public MSMail_From As String = String.Empty
    Public MSMail_ToList As String = String.Empty
    Public MSMail_Subject As String = String.Empty
    Public MSMail_Message As String = String.Empty
    Public MSMail_AttachmentName As String = String.Empty
    Public MSMail_DeliveryNotification As Boolean
End Class
