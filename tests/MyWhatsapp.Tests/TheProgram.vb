<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs the program as it runs for a user: its main form on a thread of its own with a message loop, and a
' data folder of the test run's own. The program's default instances (My.Forms) belong to that thread, so
' the tests reach them through OnUi.
Module TheProgram
    Private MainForm As Form

    ReadOnly Property Forms As Global.MyWhatsapp.My.MyProject.MyForms
        Get
            Return Global.MyWhatsapp.My.MyProject.Forms
        End Get
    End Property

    Sub Start()
        If MainForm IsNot Nothing Then Return
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "MyWhatsapp.Tests." & Guid.NewGuid.ToString("N")))
        Dim Shown As New ManualResetEventSlim
        Dim UiThread As New Thread(Sub()
                                       MainForm = Forms.frmMain
                                       MainForm.Show()
                                       Shown.Set()
                                       Application.Run()
                                   End Sub)
        UiThread.SetApartmentState(ApartmentState.STA)
        UiThread.IsBackground = True
        UiThread.Start()
        Shown.Wait()
    End Sub

    ' Starts the program and waits until WAPI is injected into the page.
    Sub StartLoggedIn()
        Start()
        Assert.True(WaitFor(Function() Forms.FrmBrowser.IsWAPILoggedIn), "WAPI was not injected")
    End Sub

    Function OnUi(Of T)(work As Func(Of T)) As T
        Return CType(MainForm.Invoke(work), T)
    End Function

    ' Runs work with the program's browser window, on its thread.
    Sub OnBrowser(work As Action(Of Global.MyWhatsapp.FrmBrowser))
        OnUi(Function()
                 work(Forms.FrmBrowser)
                 Return True
             End Function)
    End Sub

    Function WaitFor(condition As Func(Of Boolean)) As Boolean
        Dim Deadline = Now.AddSeconds(30)
        Do
            If OnUi(condition) Then Return True
            Thread.Sleep(100)
        Loop While Now < Deadline
        Return False
    End Function

    ' Evaluates a script in the page of the program's browser window.
    Function Page(script As String) As Object
        Return OnUi(Function() Forms.FrmBrowser.CefBrowser.EvaluateScriptAsync(script).Result.Result)
    End Function

    ' The outgoing messages of a chat in the page: the text, or the type and file name of a file.
    Function Sent(id As String) As String()
        Dim Found = Page("(Store.chats[" & JsonConvert.ToString(id) & "] || {msgs: []}).msgs.filter(m => m.fromMe)" &
                         ".map(m => m.type === 'chat' ? m.body : m.type + ':' + (m.filename || ''))")
        Return CType(Found, Object()).Cast(Of String).ToArray()
    End Function

    Function DataFile(name As String) As String
        Return Global.MyWhatsapp.ClsSpecialDirectories.Getdata() & name
    End Function
End Module
