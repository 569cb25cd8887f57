Imports CefSharp
Imports CefSharp.WinForms
Imports Newtonsoft
Imports Newtonsoft.Json

Public Class CefSharpJavascriptObj


    Sub New()
    End Sub



    Sub checkNumberStatus(e As Object)

        ' Each serialized result is put in front of the existing text with a "|" separator, so the
        ' newest status comes first.
        CefSharpModule.NumberCheckedList = JsonConvert.SerializeObject(e) & "|" & CefSharpModule.NumberCheckedList


    End Sub


    Sub sendMessage(e As Object)

        ' Results are appended after a "|" separator, so confirmations stay in arrival order,
        ' oldest first.
        CefSharpModule.SentMessageslist = CefSharpModule.SentMessageslist & "|" & JsonConvert.SerializeObject(e)

    End Sub
    Sub getGroupParticipantIDs(e As Object)

        ' Overwrites rather than accumulates, so only the most recently reported group list is
        ' kept.
        CefSharpModule.GroupsParticipant = JsonConvert.SerializeObject(e)

    End Sub

End Class
