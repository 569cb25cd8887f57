Public Class frmMain
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FrmBrowser.Show()
    End Sub

    ' FrmBrowser hides when its window is closed; the status label shows it again.
    Private Sub LabelLoginStatus_Click(sender As Object, e As EventArgs) Handles LabelLoginStatus.Click
        FrmBrowser.Show()
    End Sub

    Private Sub ButtonReceived_Click(sender As Object, e As EventArgs) Handles ButtonReceived.Click
        FrmReceived.Show()
    End Sub
End Class
