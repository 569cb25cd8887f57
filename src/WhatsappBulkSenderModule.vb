Imports System.IO

Module WhatsappBulkSenderModule
    ' There is no licence here: the program always runs as the demo.
    Public Const DemoMode As Boolean = True
    ' The class of WhatsApp Web's logged-in layout.
    Public Const LoginTag As String = "chat-list"
    Public allReceivedMessage As String

    ' The WAPI script that FrmBrowser injects into WhatsApp Web: wapi.js beside the program.
    Public ReadOnly Property WAPIScript As String
        Get
            Return File.ReadAllText(Path.Combine(My.Application.Info.DirectoryPath, "wapi.js"))
        End Get
    End Property

    Sub ShowDemoMessage()
        MsgBox("This is the demo version of " & My.Application.Info.ProductName & ".", MsgBoxStyle.Information)
    End Sub
End Module
