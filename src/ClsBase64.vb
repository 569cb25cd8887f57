Imports System.IO
Imports System.Web

Public Class ClsBase64
    ' The file as a data URL with its mime type.
    Function ConvertFileToBase64(FileName As String) As String
        Return "data:" & MimeMapping.GetMimeMapping(FileName) & ";base64," & ConvertFileToBase64NoMime(FileName)
    End Function

    Function ConvertFileToBase64NoMime(FileName As String) As String
        Return Convert.ToBase64String(File.ReadAllBytes(FileName))
    End Function
End Class
