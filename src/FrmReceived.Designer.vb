<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmReceived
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
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnTime = New System.Windows.Forms.ColumnHeader()
        Me.ColumnMessage = New System.Windows.Forms.ColumnHeader()
        Me.ColumnNumber = New System.Windows.Forms.ColumnHeader()
        Me.ColumnDirection = New System.Windows.Forms.ColumnHeader()
        Me.SuspendLayout()
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnTime, Me.ColumnMessage, Me.ColumnNumber, Me.ColumnDirection})
        Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView1.FullRowSelect = True
        Me.ListView1.Name = "ListView1"
        Me.ListView1.View = System.Windows.Forms.View.Details
        Me.ColumnTime.Text = "Time"
        Me.ColumnTime.Width = 140
        Me.ColumnMessage.Text = "Message"
        Me.ColumnMessage.Width = 280
        Me.ColumnNumber.Text = "Number"
        Me.ColumnNumber.Width = 120
        Me.ColumnDirection.Text = "Direction"
        Me.ColumnDirection.Width = 70
        '
        'FrmReceived
        '
        Me.ClientSize = New System.Drawing.Size(640, 360)
        Me.Controls.Add(Me.ListView1)
        Me.Name = "FrmReceived"
        Me.Text = "Received messages"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents ListView1 As ListView
    Friend WithEvents ColumnTime As ColumnHeader
    Friend WithEvents ColumnMessage As ColumnHeader
    Friend WithEvents ColumnNumber As ColumnHeader
    Friend WithEvents ColumnDirection As ColumnHeader
End Class
