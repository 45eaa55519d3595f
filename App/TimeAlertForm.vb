''' <summary>
''' Modal alert for a jump of the system clock; the user closes it with OK.
''' </summary>
Public Class TimeAlertForm
    Inherits System.Windows.Forms.Form

    Private _messageLabel As System.Windows.Forms.Label
    Private _okButton As System.Windows.Forms.Button

    Public Sub New()
        _messageLabel = New System.Windows.Forms.Label
        _okButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        _messageLabel.Location = New System.Drawing.Point(12, 9)
        _messageLabel.Size = New System.Drawing.Size(414, 90)
        _messageLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        _okButton.DialogResult = System.Windows.Forms.DialogResult.OK
        _okButton.Location = New System.Drawing.Point(182, 105)
        _okButton.Size = New System.Drawing.Size(75, 25)
        _okButton.Text = "OK"
        Me.AcceptButton = _okButton
        Me.ClientSize = New System.Drawing.Size(438, 140)
        Me.Controls.Add(_messageLabel)
        Me.Controls.Add(_okButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
    End Sub

    Public Sub SetMessage(ByVal message As String)
        _messageLabel.Text = message
    End Sub

End Class
