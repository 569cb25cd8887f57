''' <summary>
''' Window that frmMain's ButtonReceived shows; the tests find incoming messages in its ListView1.
''' </summary>
Public Class FrmReceived
End Class
