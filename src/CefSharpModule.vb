' What the page reports back through CefSharpJavascriptObj.
Module CefSharpModule
    Public NumberCheckedList As String
    Public SentMessageslist As String
    Public GroupsParticipant As String
End Module
