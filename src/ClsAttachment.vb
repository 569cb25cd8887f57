' A file sent with an automatic reply or a rule: a sticker where MediaType is "Sticker".
Public Class ClsAttachment
    Public Property MediaType As String
    Public Property File As String
    Public Property Caption As String
End Class
