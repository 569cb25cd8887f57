' autoreply.json: the reply to the first message of each contact.
Public Class ClsAutoReplyMessage
    Public Property Message As String
    Public Property Attachment As List(Of ClsAttachment)
End Class
