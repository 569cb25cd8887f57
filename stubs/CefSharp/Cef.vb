' Stand-in for CefSharp's Cef, CefSettings, JavascriptResponse and JavascriptObjectRepository: no Chromium, it keeps
' the settings and the objects to bind that it is given.
Namespace CefSharp
    Public NotInheritable Class Cef
        Public Shared Property Settings As WinForms.CefSettings

        Public Shared Function Initialize(settings As WinForms.CefSettings) As Boolean
            Cef.Settings = settings
            Return True
        End Function
    End Class

    Public Class JavascriptResponse
        Public Property Result As Object
    End Class

    Public Class JavascriptObjectRepository
        Friend ReadOnly Objects As New Dictionary(Of String, Object)

        Public Sub Register(name As String, objectToBind As Object, isAsync As Boolean, options As Object)
            Objects(name) = objectToBind
        End Sub
    End Class
End Namespace

Namespace CefSharp.WinForms
    Public Class CefSettings
        Public Property RemoteDebuggingPort As Integer
        Public Property UserDataPath As String
        Public Property CachePath As String
        Public ReadOnly Property CefCommandLineArgs As New Dictionary(Of String, String)
    End Class
End Namespace
