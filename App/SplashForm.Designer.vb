Partial Public Class SplashForm

  Inherits System.Windows.Forms.Form

  Private components As System.ComponentModel.IContainer

  Private LabelDesc As System.Windows.Forms.Label

  Protected Overrides Sub Dispose(disposing As Boolean)

    If disposing Then

      If Not (Me.components Is Nothing) Then

        Me.components.Dispose()

      End If

    End If

    MyBase.Dispose(disposing)

  End Sub

  Private Sub InitializeComponent()

    Me.LabelDesc = New Label

    Me.SuspendLayout()

    '
    'LabelDesc
    '
    Me.LabelDesc.Font = New System.Drawing.Font("Trebuchet MS", _
    14.0!, System.Drawing.FontStyle.Bold, _
    System.Drawing.GraphicsUnit.Point, CType(0, Byte))

    Me.LabelDesc.Location = New System.Drawing.Point(12, 9)

    Me.LabelDesc.Name = "LabelDesc"

    Me.LabelDesc.Size = New System.Drawing.Size(414, 123)

    Me.LabelDesc.TabIndex = 0

    Me.LabelDesc.TextAlign = _
      System.Drawing.ContentAlignment.MiddleCenter

    '
    'SplashForm
    '
    Me.AutoScaleDimensions = _
      New System.Drawing.SizeF(6.0!, 13.0!)

    Me.AutoScaleMode = _
      System.Windows.Forms.AutoScaleMode.Font

    Me.ClientSize = New System.Drawing.Size(512, 133)

    Me.ControlBox = False

    Me.Controls.Add(Me.LabelDesc)

    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle

    Me.MaximizeBox = False

    Me.MinimizeBox = False

    Me.Name = "CustomMessage"

    Me.ShowIcon = False

    Me.ShowInTaskbar = False

    Me.StartPosition = _
      System.Windows.Forms.FormStartPosition.CenterParent

    Me.Text = "Check-In-Time applies updates..."

    Me.TopMost = True

    Me.ResumeLayout(False)

  End Sub

End Class
