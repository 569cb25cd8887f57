' FrmBrowser's public calls, through its default instance, against the state of the stand-in page.
Public Class BrowserCallsTests
    Private Const Alice As String = "15551111111@c.us"
    ''' <summary>
    ''' An id for which the page answers the account check with status 404 and on which sends fail,
    ''' as the tests below assert.
    ''' </summary>
    Private Const NotOnWhatsApp As String = "15559999999@c.us"
    Private Const Family As String = "120363000000001@g.us"

    Public Sub New()
        ' xUnit builds a new instance for each test, so every test waits for login, while Start
        ' returns at once after the first run has created the main form.
        TheProgram.StartLoggedIn()
    End Sub

    ''' <summary>
    ''' Sorted, so the comparison with the page's ids ignores the order of the rows.
    ''' </summary>
    Private Shared Function Ids(table As DataTable) As String()
        Return table.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ID"))).OrderBy(Function(id) id).ToArray()
    End Function

    ''' <summary>
    ''' The filter is JavaScript source pasted into the expression, evaluated over Store.contacts in
    ''' the page; the ids come back sorted to match Ids.
    ''' </summary>
    Private Shared Function PageContacts(filter As String) As String()
        Return CType(Page("Store.contacts.filter(c => " & filter & ").map(c => c.id)"), Object()).Cast(Of String).OrderBy(Function(id) id).ToArray()
    End Function

    <Fact>
    Sub GetAllContactListsUsersButNotTheAccount()
        ' Called through OnUi because the default instance belongs to the program's UI thread.
        Dim Table As DataTable = OnUi(Function() Forms.FrmBrowser.GetAllContact())
        ' Expected ids are the users, ending in @c.us, leaving out the account's own id in
        ' Store.me.
        Assert.Equal(PageContacts("c.id.endsWith('@c.us') && c.id !== Store.me"), Ids(Table))
        Dim Row = Table.Select("ID = '" & Alice & "'")(0)
        Assert.Equal({Page("Store.contact('" & Alice & "').name"), "15551111111"}, {Row("Name"), Row("Number")})
    End Sub

    <Fact>
    Sub GetAllGroupsListsGroups()
        Dim Table As DataTable = OnUi(Function() Forms.FrmBrowser.GetAllGroups())
        Assert.Equal(PageContacts("c.id.endsWith('@g.us')"), Ids(Table))
        ' The table is named "Contacts" even though it holds groups.
        Assert.Equal("Contacts", Table.TableName)
    End Sub

    <Fact>
    Sub CheckWhatsAppAccountPutsNewestStatusFirst()
        OnBrowser(Sub(b) b.CheckWhatsAppAccount(Alice))
        OnBrowser(Sub(b) b.CheckWhatsAppAccount(NotOnWhatsApp))
        ' NumberCheckedList holds JSON results joined by "|" with the newest first, so after
        ' checking Alice and then NotOnWhatsApp, element 0 is the 404.
        Dim Results = Global.MyWhatsapp.CefSharpModule.NumberCheckedList.Split("|"c)
        Assert.Equal(NotOnWhatsApp, JObject.Parse(Results(0))("id").ToString)
        Assert.Equal(404, CInt(JObject.Parse(Results(0))("status")))
        Assert.Equal(Alice, JObject.Parse(Results(1))("id").ToString)
        Assert.Equal(200, CInt(JObject.Parse(Results(1))("status")))
    End Sub

    <Fact>
    Sub SendMessageSendsAndAppendsItsResult()
        Dim Before = Sent(Alice).Length
        ' The text before ";" comes back in the result ("7;true"), and the CRLF in the message
        ' reaches the chat as a single LF.
        OnBrowser(Sub(b) b.SendMessage("7;" & Alice, "First line" & vbCrLf & "second line"))
        ' Unlike NumberCheckedList, results are appended at the end, each as a JSON string after
        ' "|".
        Assert.EndsWith("|" & JsonConvert.SerializeObject("7;true"), Global.MyWhatsapp.CefSharpModule.SentMessageslist)
        Assert.Equal("First line" & vbLf & "second line", Sent(Alice).Last)
        Assert.Equal(Before + 1, Sent(Alice).Length)

        OnBrowser(Sub(b) b.SendMessage("8;" & NotOnWhatsApp, "Hello"))
        Assert.EndsWith("|" & JsonConvert.SerializeObject("7;true") & "|" & JsonConvert.SerializeObject("8;false"), Global.MyWhatsapp.CefSharpModule.SentMessageslist)
        ' A failed send adds "8;false" and leaves that chat with no outgoing message.
        Assert.Empty(Sent(NotOnWhatsApp))
    End Sub

    <Fact>
    Sub GetGroupParticipantIDsKeepsTheLastGroup()
        OnBrowser(Sub(b) b.getGroupParticipantIDs("120363000000002@g.us"))
        OnBrowser(Sub(b) b.getGroupParticipantIDs(Family))
        ' Each call overwrites GroupsParticipant, so only the JSON of the last group asked for
        ' remains.
        Assert.Equal(Page("JSON.stringify(Store.contact('" & Family & "').participants)"), Global.MyWhatsapp.CefSharpModule.GroupsParticipant)
    End Sub

    <Fact>
    Sub SendSeenLeavesNoUnreadMessages()
        ' A group message from Alice, left unread in the page.
        Page("Store.receive('" & Family & "', 'Seen?', '" & Alice & "')")
        Assert.True(CDbl(Page("Store.chats['" & Family & "'].unread")) > 0)
        OnBrowser(Sub(b) b.SendSeen(Family))
        ' The page gives back its count as a Double, hence 0.0.
        Assert.Equal(0.0, Page("Store.chats['" & Family & "'].unread"))
    End Sub

    <Fact>
    Sub SendMessageToIDSendsTheText()
        OnBrowser(Sub(b) b.SendMessageToID(Alice, "To the id" & vbCrLf & "with two lines"))
        Assert.Equal("To the id" & vbLf & "with two lines", Sent(Alice).Last)
    End Sub

    <Fact>
    Sub SendFileSendsDataUrlWithNameAndCaption()
        File.WriteAllBytes("report.pdf", {37, 80, 68, 70, 45})
        ' The file is relative to the working directory, and its mime type comes from its
        ' extension through MimeMapping in ClsBase64.
        OnBrowser(Sub(b) b.SendFile("report.pdf", Alice, "The report"))
        Dim Message = JObject.Parse(Page("JSON.stringify(Store.chats['" & Alice & "'].msgs.slice(-1)[0])"))
        ' A pdf goes out as a document that keeps its file name and caption, with a data URL as
        ' its body.
        Assert.Equal({"document", "application/pdf", "report.pdf", "The report", "data:application/pdf;base64,JVBERi0="},
                     {"type", "mimetype", "filename", "caption", "body"}.Select(Function(k) Message(k).ToString))
    End Sub

    <Fact>
    Sub SendStickersSendsTheImageAsSticker()
        File.WriteAllBytes("smile.webp", {82, 73, 70, 70})
        OnBrowser(Sub(b) b.SendStickers("smile.webp", Alice))
        ' A sticker carries no file name, so Sent shows only "sticker:".
        Assert.Equal("sticker:", Sent(Alice).Last)
        ' Its body is bare base64, without the data-URL prefix that SendFile uses.
        Assert.Equal("UklGRg==", Page("Store.chats['" & Alice & "'].msgs.slice(-1)[0].body"))
    End Sub

    <Fact>
    Sub SendMessageAsyncReturnsTheAcknowledgement()
        ' The text comes first and the number is bare; the page records the send under the number
        ' plus "@c.us", and the result is "True".
        Assert.Equal("True", OnUi(Function() Forms.FrmBrowser.SendMessageAsync("Async hello", "15552222222").Result))
        Assert.Equal("Async hello", Sent("15552222222@c.us").Last)
    End Sub
End Class
