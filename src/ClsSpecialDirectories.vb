Imports System.IO

Public Class ClsSpecialDirectories
    ' The program's data folder, under the user's application data, with a trailing separator.
    Shared Function Getdata() As String
        Dim Folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), My.Application.Info.ProductName)
        Directory.CreateDirectory(Folder)
        Return Folder & Path.DirectorySeparatorChar
    End Function
End Class
