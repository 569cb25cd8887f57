<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LabelLoginStatus = New System.Windows.Forms.Label()
        Me.ButtonReceived = New System.Windows.Forms.Button()
        Me.ListReceivedMessages = New System.Windows.Forms.ListView()
        Me.ColumnTime = New System.Windows.Forms.ColumnHeader()
        Me.ColumnNumber = New System.Windows.Forms.ColumnHeader()
        Me.ColumnMessage = New System.Windows.Forms.ColumnHeader()
        Me.SuspendLayout()
        '
        'LabelLoginStatus
        '
        Me.LabelLoginStatus.BackColor = System.Drawing.Color.Red
        Me.LabelLoginStatus.ForeColor = System.Drawing.Color.White
        Me.LabelLoginStatus.Location = New System.Drawing.Point(12, 12)
        Me.LabelLoginStatus.Name = "LabelLoginStatus"
        Me.LabelLoginStatus.Size = New System.Drawing.Size(120, 23)
        Me.LabelLoginStatus.Text = "Not Ready"
        Me.LabelLoginStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ButtonReceived
        '
        Me.ButtonReceived.Location = New System.Drawing.Point(144, 12)
        Me.ButtonReceived.Name = "ButtonReceived"
        Me.ButtonReceived.Size = New System.Drawing.Size(140, 23)
        Me.ButtonReceived.Text = "Received messages"
        '
        'ListReceivedMessages
        '
        Me.ListReceivedMessages.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ListReceivedMessages.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnTime, Me.ColumnNumber, Me.ColumnMessage})
        Me.ListReceivedMessages.FullRowSelect = True
        Me.ListReceivedMessages.Location = New System.Drawing.Point(12, 47)
        Me.ListReceivedMessages.Name = "ListReceivedMessages"
        Me.ListReceivedMessages.Size = New System.Drawing.Size(560, 302)
        Me.ListReceivedMessages.View = System.Windows.Forms.View.Details
        Me.ColumnTime.Text = "Time"
        Me.ColumnTime.Width = 140
        Me.ColumnNumber.Text = "Number"
        Me.ColumnNumber.Width = 120
        Me.ColumnMessage.Text = "Message"
        Me.ColumnMessage.Width = 280
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(584, 361)
        Me.Controls.Add(Me.LabelLoginStatus)
        Me.Controls.Add(Me.ButtonReceived)
        Me.Controls.Add(Me.ListReceivedMessages)
        Me.Name = "frmMain"
        Me.Text = "MyWhatsapp"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents LabelLoginStatus As Label
    Friend WithEvents ButtonReceived As Button
    Friend WithEvents ListReceivedMessages As ListView
    Friend WithEvents ColumnTime As ColumnHeader
    Friend WithEvents ColumnNumber As ColumnHeader
    Friend WithEvents ColumnMessage As ColumnHeader
End Class
