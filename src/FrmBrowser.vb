Imports System.ComponentModel
Imports System.Data.OleDb
Imports CefSharp
Imports CefSharp.WinForms
Imports System.IO
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Form that hosts an embedded Chromium browser showing WhatsApp Web and drives it by injecting
''' JavaScript. Timers poll the login state, inject the WAPI script once the page reports a login,
''' and then poll for new messages. Sends are fire-and-forget scripts whose arguments pass through
''' JsString, and some results come back later through the registered "boundAsync" object. Closing
''' only hides the form, so one session keeps running for the whole application.
''' </summary>
Public Class FrmBrowser
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created in the Load handler, not in the constructor, so it stays Nothing until Load has run
    ''' successfully.
    ''' </summary>
    Public WithEvents CefBrowser As ChromiumWebBrowser
    ''' <summary>
    ''' Replaced by InitializeCef whenever a non-empty profile path is given.
    ''' </summary>
    Public CefBrowserSettings As New CefSharp.WinForms.CefSettings
    Public loginResult As String
    ''' <summary>
    ''' Set by TimerIsWhatsAppLoggedIn when login-only page elements are present; gates the one-time
    ''' WAPI injection in TimerInitiateWAPI.
    ''' </summary>
    Public IsWhatsAppLoggedIn As Boolean
    ''' <summary>
    ''' Set from WAPI.isLoggedIn by TimerIsWhatsAppLoggedIn and shown on frmMain by
    ''' TimerLoginStatus.
    ''' </summary>
    Public IsWAPILoggedIn As Boolean
    ''' <summary>
    ''' Shared by the auto-reply and every rule branch in Receiver; in demo mode it wraps to 0 on
    ''' each eighth counted reply.
    ''' </summary>
    Public ReceivingCounter As Integer
    ''' <summary>
    ''' The profile folder is Browser.GetProfiles joined directly with the profile name, or with the
    ''' product name when no profile is set, so any path separator has to come from GetProfiles.
    ''' CefSharp must be initialized before the first ChromiumWebBrowser is created, which is why
    ''' InitializeCef runs first.
    ''' </summary>
    Private Sub FrmBrowser_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            If Browser.Profile <> "" Then
                InitializeCef(Browser.GetProfiles & Browser.Profile)
            Else
                InitializeCef(Browser.GetProfiles & Application.ProductName)
            End If
            ' The control is created with an empty address and then pointed at WhatsApp Web, after
            ' it has been docked into the form.
            CefBrowser = New ChromiumWebBrowser("")
            Controls.Add(CefBrowser)
            CefBrowser.Dock = DockStyle.Fill
            CefBrowser.Load("http://web.whatsapp.com")
        Catch ex As Exception
            ' Failures whose message mentions CefSharp are treated as a missing native runtime and
            ' lead to a download offer; any other error is only shown. Either way the form stays
            ' without a working browser.
            If ex.Message.Contains("CefSharp") = True Then
                If MsgBox("Application need Visual C++ Redistributable for Visual Studio 2015 to work proprely, do you want download it?", vbYesNo) = vbYes Then
                    Process.Start("https://www.microsoft.com/en-in/download/details.aspx?id=48145")
                End If
            Else
                MsgBox(ex.Message)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Does nothing for an empty profile. CefSharp allows Cef.Initialize only once per process, so
    ''' this must not be reached twice.
    ''' </summary>
    Sub InitializeCef(Optional Profile As String = "")
        If Profile <> "" Then
            Try
                CefBrowserSettings = New CefSharp.WinForms.CefSettings With {
                    .RemoteDebuggingPort = 0, ' no DevTools port that another local process could take over
                    .UserDataPath = Profile,
                    .CachePath = Profile
                }
                ' User data, cache and the user-data-dir switch all point at the same folder, so
                ' cookies and storage persist there between runs and the WhatsApp Web login
                ' survives a restart.
                CefBrowserSettings.CefCommandLineArgs.Add("user-data-dir", Profile)
                ' Cef.Initialize reports failure by returning False; it is turned into an
                ' exception naming the profile so that the Load handler can show it.
                If Not Cef.Initialize(CefBrowserSettings) Then Throw New Exception("The browser could not start with the profile " & Profile)
            Catch ex As Exception
                ' Rethrown unchanged so the Load handler decides how to report it.
                Throw
            End Try
        End If
    End Sub
    Private Sub FrmBrowser_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        ' The browser control is disposed before the form that contains it.
        CefBrowser.Dispose()
        Dispose()

    End Sub

    ''' <summary>
    ''' Every close is cancelled and turned into Hide, so the browser, its login and the timers keep
    ''' running, and showing the form again reuses the same session.
    ''' </summary>
    Private Sub FrmBrowser_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        e.Cancel = True

        Hide()
    End Sub

    ''' <summary>
    ''' Mirrors IsWAPILoggedIn onto frmMain, so the label can lag the real state by up to one tick
    ''' of each timer.
    ''' </summary>
    Private Sub TimerLoginStatus_Tick(sender As Object, e As EventArgs) Handles TimerLoginStatus.Tick
        If IsWAPILoggedIn = True Then
            frmMain.LabelLoginStatus.BackColor = Color.FromArgb(32, 64, 81)
            frmMain.LabelLoginStatus.Text = "Ready"
        Else
            frmMain.LabelLoginStatus.BackColor = Color.Red
            frmMain.LabelLoginStatus.Text = "Not Ready"
        End If

    End Sub

    ''' <summary>
    ''' Waits for the page-level login, then disables itself so the script is injected once. The
    ''' loop of 300 × 10 ms gives about three seconds for the page to settle, while DoEvents keeps
    ''' the UI responsive. TimerReceive is started only after WAPI exists, so Receiver's calls have
    ''' something to call.
    ''' </summary>
    Private Sub TimerInitiateWAPI_Tick(sender As Object, e As EventArgs) Handles TimerInitiateWAPI.Tick
        If IsWhatsAppLoggedIn Then
            TimerInitiateWAPI.Enabled = False
            For i As Integer = 1 To 300
                Application.DoEvents()
                Thread.Sleep(10)
            Next


            CefBrowser.ExecuteScriptAsync(WhatsappBulkSenderModule.WAPIScript)
            ' Scripts reach this object by calling CefSharp.BindObjectAsync('boundAsync','bound')
            ' inside their callbacks. Binding happens when a callback runs, not when the script is
            ' injected.
            CefBrowser.JavascriptObjectRepository.Register("boundAsync", New CefSharpJavascriptObj, isAsync:=True, options:=Nothing)
            TimerReceive.Enabled = True

        End If
    End Sub

    Public Function GetAllContact() As DataTable
        Try
            Dim innerTask = CefBrowser.EvaluateScriptAsync("var result; WAPI.getAllContacts(result)")
            innerTask.Wait()
            Dim OutputTable = New DataTable
            OutputTable.TableName = "Contacts"
            OutputTable.Columns.Add("ID")
            OutputTable.Columns.Add("Name")
            OutputTable.Columns.Add("Number")

            For Each itm In innerTask.Result.Result

                ' Keeps the form painting during long contact lists, but it also lets timer ticks
                ' run in the middle of the loop.
                Application.DoEvents()
                If itm.id.server.ToString = "c.us" Then
                    If itm.isMe = False Then
                        If itm.isUser = "true" Then
                            Dim NewRow As DataRow = OutputTable.NewRow
                            NewRow("ID") = itm.id._serialized
                            NewRow("Name") = itm.formattedName
                            NewRow("Number") = itm.id.user

                            OutputTable.Rows.Add(NewRow)
                        End If
                    End If
                End If
            Next
            Return OutputTable
        Catch ex As Exception

            Return New DataTable
        End Try
    End Function
    ''' <summary>
    ''' Uses the same script as GetAllContact but keeps only group ("g.us") entries, with none of
    ''' the isMe or isUser checks. The table is still named "Contacts", and Number holds the user
    ''' part of the group id.
    ''' </summary>
    Public Function GetAllGroups() As DataTable
        Try
            Dim innerTask = CefBrowser.EvaluateScriptAsync("var result; WAPI.getAllContacts(result)")
            innerTask.Wait()
            Dim OutputTable = New DataTable
            OutputTable.TableName = "Contacts"
            OutputTable.Columns.Add("ID")
            OutputTable.Columns.Add("Name")
            OutputTable.Columns.Add("Number")

            For Each itm In innerTask.Result.Result

                Application.DoEvents()
                If itm.id.server.ToString = "g.us" Then
                    Dim NewRow As DataRow = OutputTable.NewRow
                    NewRow("ID") = itm.id._serialized
                    NewRow("Name") = itm.formattedName
                    NewRow("Number") = itm.id.user

                    OutputTable.Rows.Add(NewRow)
                End If
            Next
            Return OutputTable
        Catch ex As Exception

            Return New DataTable
        End Try
    End Function
    ''' <summary>
    ''' JsonConvert.ToString produces a double-quoted literal with quotes, backslashes and newlines
    ''' escaped, so the text cannot end the string inside the generated script. For example, He said
    ''' "hi" becomes "He said \"hi\"".
    ''' </summary>
    Private Shared Function JsString(value As String) As String
        Return JsonConvert.ToString(value)
    End Function
    ''' <summary>
    ''' Fire-and-forget: nothing is returned here, and the result arrives later in the bound
    ''' object's checkNumberStatus. Errors are swallowed.
    ''' </summary>
    Sub CheckWhatsAppAccount(WhatsAppAccount As String)
        Try
            CefBrowser.ExecuteScriptAsync("WAPI.checkNumberStatus(" & JsString(WhatsAppAccount) & ",(async function(result) {await CefSharp.BindObjectAsync('boundAsync','bound');boundAsync.checkNumberStatus(result);}))")
        Catch ex As Exception

        End Try
    End Sub
    Sub SendMessage(WhatsAppAccount As String, Message As String)
        Try
            Dim ReqNum() As String = Split(WhatsAppAccount, ";")
            ' Windows CRLF pairs become single LF newlines before the text is embedded.
            Message = Message.Replace(vbCrLf, vbLf)
            CefBrowser.ExecuteScriptAsync("WAPI.sendMessage(" & JsString(ReqNum(1)) & "," & JsString(Message) & ",(async function(result) {await CefSharp.BindObjectAsync('boundAsync','bound');boundAsync.sendMessage(" & JsString(ReqNum(0)) & " + ';' + result);}))")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The participant list is delivered later to the bound object's getGroupParticipantIDs, not
    ''' returned.
    ''' </summary>
    Sub getGroupParticipantIDs(id As String)
        Try
            CefBrowser.ExecuteScriptAsync("WAPI.getGroupParticipantIDs(" & JsString(id) & ", (async function(result) { await CefSharp.BindObjectAsync('boundAsync','bound'); boundAsync.getGroupParticipantIDs(result);}))")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Fire-and-forget with no callback; the id is passed through as given.
    ''' </summary>
    Sub SendSeen(id As String)
        Try
            CefBrowser.ExecuteScriptAsync("WAPI.sendSeen(" & JsString(id) & ")")
        Catch ex As Exception

        End Try
    End Sub
    Sub SendMessageToID(WhatsAppAccount As String, Message As String)
        Try
            Message = Message.Replace(vbCrLf, vbLf)
            CefBrowser.ExecuteScriptAsync("WAPI.sendMessageToID(" & JsString(WhatsAppAccount) & "," & JsString(Message) & ")")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Every file goes through WAPI.sendImage as Base64, with the display name taken from the text
    ''' after the last backslash. For example, "C:\docs\a.pdf" gives "a.pdf", while a path using
    ''' forward slashes is passed whole. A missing file or a conversion error is swallowed.
    ''' </summary>
    Sub SendFile(FileName As String, WhatsAppAccount As String, Caption As String)
        Try
            Dim ConvertClass As New ClsBase64
            Dim ResultString As String = ConvertClass.ConvertFileToBase64(FileName)
            Dim Path() As String = Split(FileName, "\")
            Caption = Caption.Replace(vbCrLf, vbLf)
            CefBrowser.ExecuteScriptAsync("WAPI.sendImage(" & JsString(ResultString) & "," & JsString(WhatsAppAccount) & "," & JsString(Path(UBound(Path))) & "," & JsString(Caption) & ")")
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Uses the NoMime Base64 variant and has no caption or file name.
    ''' </summary>
    Sub SendStickers(FileName As String, WhatsAppAccount As String)
        Try
            Dim ConvertClass As New ClsBase64
            Dim ResultString As String = ConvertClass.ConvertFileToBase64NoMime(FileName)
            CefBrowser.ExecuteScriptAsync("WAPI.sendImageAsSticker(" & JsString(ResultString) & "," & JsString(WhatsAppAccount) & ")")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' On each TimerReceive tick, fetches chats with new messages and handles each chat's last
    ''' received message at most once, using the messageskeys log on disk. Only incoming one-to-one
    ''' messages are handled: they are logged, listed in two list views, then answered by the
    ''' auto-reply and by any matching rules. Because DoEvents runs inside the loop, a new tick can
    ''' re-enter; the key is written right after the check with no pumping between, which keeps
    ''' re-entry from handling a message twice.
    ''' </summary>
    Private Sub Receiver(sender As Object, e As EventArgs) Handles TimerReceive.Tick
        Dim FromNumber As String = ""
        Dim MessageString As String = ""

        Try
            Dim ChatsTask = CefBrowser.EvaluateScriptAsync("WAPI.getAllChatsWithNewMsg()")
            ChatsTask.Wait()
            For Each itm In ChatsTask.Result.Result

                Application.DoEvents()
                ' Chats without a received key have nothing to process.
                If IsNothing(itm.lastReceivedKey) Then Continue For
                If IsReceivedKeyExist(itm.lastReceivedKey._serialized) = False Then
                    ' The key is recorded before the message is fetched, so a message whose fetch
                    ' or handling throws is never retried.
                    AddMessageKey(itm.lastReceivedKey._serialized)
                    Try
                        Dim MessageTask = CefBrowser.EvaluateScriptAsync("WAPI.getMessageById(" & JsString(itm.lastReceivedKey._serialized) & ")")
                        MessageTask.Wait()
                        ' Group and other non-"c.us" chats are skipped, as are messages the user
                        ' sent.
                        If MessageTask.Result.Result.chat.contact.id.server = "c.us" Then
                            If MessageTask.Result.Result.self = "in" Then
                                allReceivedMessage = allReceivedMessage & JsonConvert.SerializeObject(MessageTask.Result.Result) & vbCrLf & vbCrLf

                                Dim NewListMainItem As New ListViewItem
                                Dim NewListviewFormReceivedItem As New ListViewItem
                                ' The sender's full id is kept on the item so later actions on
                                ' that row can address the sender.
                                NewListMainItem.Tag = MessageTask.Result.Result.sender.id._serialized.ToString
                                ' The time stamp is when this tick processed the message, not when
                                ' it was sent.
                                NewListMainItem.Text = Now()
                                NewListMainItem.SubItems.Add(MessageTask.Result.Result.sender.id.user.ToString)
                                ' Media messages can have no body. The main list then has one
                                ' fewer column, and in FrmReceived (body, user, "In") the user and
                                ' "In" move one column to the left.
                                If Not IsNothing(MessageTask.Result.Result.body) Then
                                    NewListMainItem.SubItems.Add(MessageTask.Result.Result.body.ToString)
                                    NewListviewFormReceivedItem.SubItems.Add(MessageTask.Result.Result.body.ToString)

                                End If

                                NewListviewFormReceivedItem.Tag = MessageTask.Result.Result.sender.id._serialized.ToString
                                NewListviewFormReceivedItem.Text = Now()
                                NewListviewFormReceivedItem.SubItems.Add(MessageTask.Result.Result.sender.id.user.ToString)
                                NewListviewFormReceivedItem.SubItems.Add("In")

                                frmMain.ListReceivedMessages.Items.Add(NewListMainItem)
                                FrmReceived.ListView1.Items.Add(NewListviewFormReceivedItem)


                                If Not IsNothing(MessageTask.Result.Result.body) Then
                                    MessageString = MessageTask.Result.Result.body.ToString
                                Else
                                    MessageString = ""
                                End If
                                FromNumber = MessageTask.Result.Result.sender.id._serialized.ToString

                                Dim AutoReply As ClsAutoReplyMessage
                                ' Read again for every message, so edits to the auto-reply take
                                ' effect without a restart; when the file does not exist no
                                ' auto-reply is loaded here.
                                If File.Exists(ClsSpecialDirectories.Getdata() & "autoreply.json") Then
                                    AutoReply = JsonConvert.DeserializeObject(Of ClsAutoReplyMessage)(File.ReadAllText(ClsSpecialDirectories.Getdata() & "autoreply.json"))
                                End If

                                If IsNothing(AutoReply) = False Then
                                    ' One auto-reply per sender: the first message from an account
                                    ' not yet in the autoreplyusers log gets the reply and its
                                    ' attachments, and later messages only go through the rules.
                                    If IsAutoReplied(FromNumber) = False Then
                                        If FromNumber.ToLower.Contains("@c.us") Then
                                            ' The account is logged before sending, so a failed
                                            ' send still counts as replied.
                                            AddAutoReplyAccount(FromNumber)
                                            SendMessageToID(FromNumber, AutoReply.Message)
                                            ' Each counted reply in demo mode advances the shared
                                            ' counter; with 7 already counted, this reply makes 8,
                                            ' which resets it to 0 and shows the demo message.
                                            If DemoMode = True Then
                                                ReceivingCounter = ReceivingCounter + 1
                                                If ReceivingCounter = 8 Then
                                                    ReceivingCounter = 0
                                                    WhatsappBulkSenderModule.ShowDemoMessage()
                                                End If
                                            End If
                                            Application.DoEvents()
                                            If Not IsNothing(AutoReply.Attachment) Then
                                                ' Attachments are sent in list order; only the exact
                                                ' MediaType "Sticker" takes the sticker path, and
                                                ' every other value is sent as a file with its
                                                ' caption.
                                                For Each ReplyItem In AutoReply.Attachment
                                                    Application.DoEvents()
                                                    If ReplyItem.MediaType <> "Sticker" Then
                                                        SendFile(ReplyItem.File, FromNumber, ReplyItem.Caption)
                                                    Else
                                                        SendStickers(ReplyItem.File, FromNumber)
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                End If
                                Dim Rules As List(Of ClsRuleModel)
                                ' Read unconditionally. If the file is missing, ReadAllText throws
                                ' and the inner Catch ends handling for this message, after any
                                ' auto-reply was already sent.
                                Rules = JsonConvert.DeserializeObject(Of List(Of ClsRuleModel))(File.ReadAllText(ClsSpecialDirectories.Getdata() & "rules.json"))

                                If IsNothing(Rules) = False Then
                                    ' Every enabled rule is tested, so several matching rules each
                                    ' send their own reply, and the auto-reply and the rules can
                                    ' both answer one message. An operand not listed below matches
                                    ' nothing.
                                    For Each MyItem In Rules
                                        If FromNumber.ToLower.Contains("@c.us") Then
                                            If MyItem.RuleStatus = True Then
                                                Select Case MyItem.Operand
                                                    ' Exact, case-sensitive match against the trimmed
                                                    ' message; the keyword itself is not trimmed.
                                                    Case "="
                                                        If MyItem.RuleKeyword = MessageString.Trim Then

                                                            If DemoMode = True Then
                                                                ReceivingCounter = ReceivingCounter + 1
                                                                If ReceivingCounter = 8 Then
                                                                    ReceivingCounter = 0
                                                                    WhatsappBulkSenderModule.ShowDemoMessage()
                                                                End If
                                                            End If
                                                            SendMessageToID(FromNumber, MyItem.RuleMessage)
                                                            Application.DoEvents()

                                                            If Not IsNothing(MyItem.Attachment) Then
                                                                For Each ReplyItem In MyItem.Attachment
                                                                    Application.DoEvents()
                                                                    If ReplyItem.MediaType <> "Sticker" Then
                                                                        SendFile(ReplyItem.File, FromNumber, ReplyItem.Caption)
                                                                    Else
                                                                        SendStickers(ReplyItem.File, FromNumber)
                                                                    End If
                                                                Next
                                                            End If
                                                        End If
                                                    ' Same as "=" but case-insensitive. For example,
                                                    ' keyword "price" matches "  PRICE " but not
                                                    ' "price?".
                                                    Case "Like"
                                                        If MyItem.RuleKeyword.ToLower = MessageString.Trim.ToLower Then

                                                            If DemoMode = True Then
                                                                ReceivingCounter = ReceivingCounter + 1
                                                                If ReceivingCounter = 8 Then
                                                                    ReceivingCounter = 0
                                                                    WhatsappBulkSenderModule.ShowDemoMessage()
                                                                End If
                                                            End If
                                                            SendMessageToID(FromNumber, MyItem.RuleMessage)
                                                            Application.DoEvents()
                                                            If Not IsNothing(MyItem.Attachment) Then

                                                                For Each ReplyItem In MyItem.Attachment
                                                                    Application.DoEvents()
                                                                    If ReplyItem.MediaType <> "Sticker" Then
                                                                        SendFile(ReplyItem.File, FromNumber, ReplyItem.Caption)
                                                                    Else
                                                                        SendStickers(ReplyItem.File, FromNumber)
                                                                    End If
                                                                Next
                                                            End If
                                                        End If
                                                    ' Case-insensitive, with the keyword trimmed but the
                                                    ' message not, so "  price?" does not start with
                                                    ' "price". An empty keyword matches every message.
                                                    Case "Start with"
                                                        If MessageString.ToLower.StartsWith(MyItem.RuleKeyword.ToLower.Trim) Then

                                                            If DemoMode = True Then
                                                                ReceivingCounter = ReceivingCounter + 1
                                                                If ReceivingCounter = 8 Then
                                                                    ReceivingCounter = 0
                                                                    WhatsappBulkSenderModule.ShowDemoMessage()
                                                                End If
                                                            End If
                                                            SendMessageToID(FromNumber, MyItem.RuleMessage)
                                                            Application.DoEvents()
                                                            If Not IsNothing(MyItem.Attachment) Then

                                                                For Each ReplyItem In MyItem.Attachment
                                                                    Application.DoEvents()
                                                                    If ReplyItem.MediaType <> "Sticker" Then
                                                                        SendFile(ReplyItem.File, FromNumber, ReplyItem.Caption)
                                                                    Else
                                                                        SendStickers(ReplyItem.File, FromNumber)
                                                                    End If
                                                                Next
                                                            End If
                                                        End If
                                                    ' Case-insensitive, with only the keyword trimmed.
                                                    ' Trailing spaces in the message prevent a match,
                                                    ' and an empty keyword matches everything.
                                                    Case "End with"
                                                        If MessageString.ToLower.EndsWith(MyItem.RuleKeyword.ToLower.Trim) Then

                                                            If DemoMode = True Then
                                                                ReceivingCounter = ReceivingCounter + 1
                                                                If ReceivingCounter = 8 Then
                                                                    ReceivingCounter = 0
                                                                    WhatsappBulkSenderModule.ShowDemoMessage()
                                                                End If
                                                            End If
                                                            SendMessageToID(FromNumber, MyItem.RuleMessage)
                                                            Application.DoEvents()
                                                            If Not IsNothing(MyItem.Attachment) Then

                                                                For Each ReplyItem In MyItem.Attachment
                                                                    Application.DoEvents()
                                                                    If ReplyItem.MediaType <> "Sticker" Then
                                                                        SendFile(ReplyItem.File, FromNumber, ReplyItem.Caption)
                                                                    Else
                                                                        SendStickers(ReplyItem.File, FromNumber)
                                                                    End If
                                                                Next
                                                            End If
                                                        End If
                                                    ' Case-insensitive substring test with the keyword
                                                    ' untrimmed; "  Price? " contains "price". An empty
                                                    ' keyword matches every message.
                                                    Case "Contains"
                                                        If MessageString.ToLower.Contains(MyItem.RuleKeyword.ToLower) Then

                                                            If DemoMode = True Then
                                                                ReceivingCounter = ReceivingCounter + 1
                                                                If ReceivingCounter = 8 Then
                                                                    ReceivingCounter = 0
                                                                    WhatsappBulkSenderModule.ShowDemoMessage()
                                                                End If
                                                            End If
                                                            SendMessageToID(FromNumber, MyItem.RuleMessage)
                                                            Application.DoEvents()
                                                            If Not IsNothing(MyItem.Attachment) Then

                                                                For Each ReplyItem In MyItem.Attachment
                                                                    Application.DoEvents()
                                                                    If ReplyItem.MediaType <> "Sticker" Then
                                                                        SendFile(ReplyItem.File, FromNumber, ReplyItem.Caption)
                                                                    Else
                                                                        SendStickers(ReplyItem.File, FromNumber)
                                                                    End If
                                                                Next
                                                            End If
                                                        End If
                                                End Select

                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If



                    Catch ex As Exception

                    End Try
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Appends one line per account; StreamWriter in append mode creates the file on first use.
    ''' </summary>
    Sub AddAutoReplyAccount(Account As String)
        Dim Writer As New IO.StreamWriter(ClsSpecialDirectories.Getdata() & "autoreplyusers.key", True)
        Writer.WriteLine(Account)
        Writer.Close()
        Writer.Dispose()
    End Sub
    ''' <summary>
    ''' Compares whole lines exactly, so only an identical account id counts. The whole file is read
    ''' on every call.
    ''' </summary>
    Function IsAutoReplied(Account As String) As Boolean
        If File.Exists(ClsSpecialDirectories.Getdata() & "autoreplyusers.key") Then
            Return File.ReadAllLines(ClsSpecialDirectories.Getdata() & "autoreplyusers.key").Contains(Account)
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' A plain substring search over the whole log, so a key that appears inside a longer logged
    ''' key also counts as seen.
    ''' </summary>
    Function IsReceivedKeyExist(key As String) As Boolean
        If File.Exists(ClsSpecialDirectories.Getdata() & "messageskeys.key") Then
            Return File.ReadAllText(ClsSpecialDirectories.Getdata() & "messageskeys.key").Contains(key)
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Each key is followed by CRLF and appended, creating the file if needed.
    ''' </summary>
    Sub AddMessageKey(key As String)
        Dim Writer As New IO.StreamWriter(ClsSpecialDirectories.Getdata() & "messageskeys.key", True)
        Writer.Write(key & vbCrLf)
        Writer.Close()
        Writer.Dispose()
    End Sub
    ''' <summary>
    ''' Separate from the form's own IsWAPILoggedIn; the timer code in this class writes the form
    ''' field, not these shared ones.
    ''' </summary>
    Structure WAPI
        Shared IsWAPILoggedIn As Boolean
        Shared IsWAPIConnected As Boolean
    End Structure

    ''' <summary>
    ''' Async, so the UI is not blocked while the scripts run; a slow evaluation can overlap with
    ''' the next tick. The page counts as logged in when at least one element with the LoginTag
    ''' class exists, and any error counts as logged out.
    ''' </summary>
    Private Async Sub TimerIsWhatsAppLoggedIn_TickAsync(sender As Object, e As EventArgs) Handles TimerIsWhatsAppLoggedIn.Tick
        Dim LoginTagResponse As CefSharp.JavascriptResponse

        Try
            LoginTagResponse = Await CefBrowser.EvaluateScriptAsync("document.getElementsByClassName('" & LoginTag & "').length")
            If Val(LoginTagResponse.Result) > 0 Then
                IsWhatsAppLoggedIn = True
            Else

                IsWhatsAppLoggedIn = False
            End If
        Catch ex As Exception
            IsWhatsAppLoggedIn = False
        End Try
        Dim IsLoggedInResponse As CefSharp.JavascriptResponse
        Try
            IsLoggedInResponse = Await CefBrowser.EvaluateScriptAsync("var a; WAPI.isLoggedIn(a)")
            ' Before WAPI is injected the call fails in the page and Result is Nothing, which
            ' converts to False when assigned to the Boolean.
            IsWAPILoggedIn = IsLoggedInResponse.Result
        Catch ex As Exception

        End Try

    End Sub

    Public Async Function SendMessageAsync(Message As String, Destination As String) As Task(Of String)
        Try
            Dim Response = Await CefBrowser.EvaluateScriptAsync("var a; WAPI.sendMessage(" & JsString(Destination & "@c.us") & "," & JsString(Message) & ",a);")
            Return Response.Result.ToString
        Catch ex As Exception
            MsgBox(ex.Message)
            Return ""
        End Try
    End Function


End Class
