' FrmBrowser.Receiver, on TimerReceive, with messages that arrive in the stand-in page. The automatic replies
' of all these tests stay under 8, since the demo notice waits for a click.
Public Class ReceivingTests
    Private Const Bob As String = "15552222222@c.us"
    Private Const Carol As String = "15553333333@c.us"

    Public Sub New()
        TheProgram.StartLoggedIn()
        ' The attachments in the json files below name this file by a path relative to the working
        ' directory.
        File.WriteAllBytes("photo.png", {137, 80, 78, 71})
    End Sub

    ' Delivers a message to the page and waits until the program has taken its key.
    Private Shared Function Receive(from As String, text As String, Optional sender As String = Nothing) As String
        ' JsonConvert.ToString quotes and escapes each value, so a missing sender becomes null in
        ' the script; Store.receive returns the message's key.
        Dim Key As String = Page("Store.receive(" & JsonConvert.ToString(from) & "," & JsonConvert.ToString(text) & "," & JsonConvert.ToString(sender) & ")")
        ' The program writes the keys of the messages it has taken to messageskeys.key in its data
        ' folder, so this wait ends after it has seen the message.
        Assert.True(WaitFor(Function() File.Exists(DataFile("messageskeys.key")) AndAlso File.ReadAllText(DataFile("messageskeys.key")).Contains(Key)))
        Return Key
    End Function

    Private Shared Function Listed(list As ListView, text As String) As String()()
        ' Keeps the rows that have a subitem equal to text, and drops each row's first column
        ' before returning it.
        Return OnUi(Function() list.Items.Cast(Of ListViewItem).Where(Function(i) i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Any(Function(s) s.Text = text)).
                        Select(Function(i) i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Skip(1).Select(Function(s) s.Text).ToArray()).ToArray())
    End Function

    <Fact>
    Sub IncomingContactMessageIsListedOnceGroupMessageIsNot()
        Dim Text = "Listed once " & Guid.NewGuid.ToString
        Receive(Carol, Text)
        ' Gives the later timer passes time to list the message a second time, so the single-row
        ' check below means something.
        Thread.Sleep(2500)
        ' frmMain shows the number and then the text, while FrmReceived shows the text, the number
        ' and the direction "In".
        Assert.Equal({New String() {"15553333333", Text}}, Listed(OnUi(Function() Forms.frmMain.ListReceivedMessages), Text))
        Assert.Equal({New String() {Text, "15553333333", "In"}}, Listed(OnUi(Function() Forms.FrmReceived.ListView1), Text))
        Assert.Contains(Text, Global.MyWhatsapp.WhatsappBulkSenderModule.allReceivedMessage)

        Receive("120363000000001@g.us", "Group " & Text, "15551111111@c.us")
        ' A group message, even one with a contact as its sender, is not listed in frmMain.
        Assert.Empty(Listed(OnUi(Function() Forms.frmMain.ListReceivedMessages), "Group " & Text))
    End Sub

    <Fact>
    Sub AutoReplyGoesOncePerContactWithItsAttachments()
        File.WriteAllText(DataFile("autoreply.json"), JObject.Parse("{Message: 'Thanks, we will answer soon', Attachment: [" &
                          "{MediaType: 'Image', File: 'photo.png', Caption: 'Menu'}, {MediaType: 'Sticker', File: 'photo.png'}]}").ToString)
        Try
            Dim Before = Sent(Bob).Length
            Receive(Bob, "Hi")
            ' Three outgoing messages are expected: the text, the image and the sticker.
            Assert.True(WaitFor(Function() Sent(Bob).Length >= Before + 3))
            Receive(Bob, "Hi again")
            ' The second message gets no reply, since the reply goes only to a contact's first
            ' message; the image shows its file name and the sticker shows none.
            Assert.Equal({"Thanks, we will answer soon", "image:photo.png", "sticker:"}, Sent(Bob).Skip(Before))
        Finally
            File.Delete(DataFile("autoreply.json"))
        End Try
    End Sub

    <Fact>
    Sub RulesReplyWhenEnabledAndTheirOperandMatches()
        ' The cases below expect "=" to match " price " but not "Price", expect the other operands
        ' to ignore case, and expect a rule with RuleStatus false never to reply.
        File.WriteAllText(DataFile("rules.json"), JArray.Parse("[" &
            "{RuleStatus: true, Operand: '=', RuleKeyword: 'price', RuleMessage: 'Price list', Attachment: [{MediaType: 'Image', File: 'photo.png', Caption: 'Prices'}]}," &
            "{RuleStatus: true, Operand: 'Like', RuleKeyword: 'Opening Hours', RuleMessage: 'Open 9 to 5'}," &
            "{RuleStatus: true, Operand: 'Start with', RuleKeyword: 'order', RuleMessage: 'Order taken'}," &
            "{RuleStatus: true, Operand: 'End with', RuleKeyword: 'thanks', RuleMessage: 'Welcome', Attachment: [{MediaType: 'Sticker', File: 'photo.png'}]}," &
            "{RuleStatus: true, Operand: 'Contains', RuleKeyword: 'delivery', RuleMessage: 'In two days'}," &
            "{RuleStatus: false, Operand: 'Contains', RuleKeyword: 'refund', RuleMessage: 'Refunds closed'}]").ToString)
        Try
            Dim Start = Sent(Carol).Length
            Dim All As New List(Of String)
            For Each Item In {("refund please", New String() {}), ("Price", New String() {}), (" price ", {"Price list", "image:photo.png"}),
                              ("opening HOURS", {"Open 9 to 5"}), ("ORDER 42", {"Order taken"}), ("many THANKS", {"Welcome", "sticker:"}),
                              ("nothing to match", New String() {})}
                Dim Before = Sent(Carol).Length
                Receive(Carol, Item.Item1)
                ' When no reply is expected this wait returns at once, so a late reply would only
                ' show up in a later check.
                Assert.True(WaitFor(Function() Sent(Carol).Length >= Before + Item.Item2.Length))
                Assert.Equal(Item.Item2, Sent(Carol).Skip(Before))
                All.AddRange(Item.Item2)
            Next
            ' Checks the whole run, which also catches a late reply to a case that expected none.
            Assert.Equal(All, Sent(Carol).Skip(Start))

            ' A message without text matches no rule, though another contact's text came in the same pass.
            Dim BobBefore = Sent(Bob).Length
            ' Both messages arrive in a single script and so in a single receiving pass, and
            ' Carol's message has null text.
            Page("Store.receive(" & JsonConvert.ToString(Bob) & ", 'Is DELIVERY free?'); Store.receive(" & JsonConvert.ToString(Carol) & ", null)")
            Assert.True(WaitFor(Function() Sent(Bob).Length > BobBefore))
            ' Gives a reply to Carol's null message time to appear before the check below.
            Thread.Sleep(2500)
            Assert.Equal({"In two days"}, Sent(Bob).Skip(BobBefore))
            Assert.Equal(All, Sent(Carol).Skip(Start))
        Finally
            ' Deleted so that messages in later tests get no rule replies.
            File.Delete(DataFile("rules.json"))
        End Try
    End Sub
End Class
