Imports System.IO

Module Browser
    ' The browser profile to use; "" is the program's own.
    Public Profile As String = ""

    Function GetProfiles() As String
        Return ClsSpecialDirectories.Getdata() & "Profiles" & Path.DirectorySeparatorChar
    End Function
End Module
