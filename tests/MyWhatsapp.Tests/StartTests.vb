''' <summary>
''' Checks start-up: the browser settings it is given, a login status label that follows whether the
''' page has an account, and that closing the browser window only hides it until the label is
''' clicked.
''' </summary>
Public Class StartTests
    <Fact>
    Sub BrowserLoadsWhatsAppAndStatusFollowsLogin()
        TheProgram.StartLoggedIn()
        ' The stub keeps the settings passed to Initialize, so this reads the port the program
        ' set.
        Assert.Equal(0, Global.CefSharp.Cef.Settings.RemoteDebuggingPort)
        Assert.True(WaitFor(Function() Forms.frmMain.LabelLoginStatus.Text = "Ready"))
        ' Clearing Store.me makes the page look logged out, and window.account keeps the account
        ' so it can be restored.
        Page("window.account = Store.me; Store.me = null")
        Assert.True(WaitFor(Function() Forms.frmMain.LabelLoginStatus.Text = "Not Ready"))
        Page("Store.me = window.account")
        Assert.True(WaitFor(Function() Forms.frmMain.LabelLoginStatus.Text = "Ready"))
    End Sub

    <Fact>
    Sub ClosingBrowserHidesItAndStatusLabelShowsIt()
        TheProgram.Start()
        OnBrowser(Sub(b) b.Close())
        Assert.False(OnUi(Function() Forms.FrmBrowser.Visible Or Forms.FrmBrowser.IsDisposed))
        OnUi(Function() GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                 Invoke(Forms.frmMain.LabelLoginStatus, {EventArgs.Empty}))
        Assert.True(OnUi(Function() Forms.FrmBrowser.Visible))
    End Sub
End Class
