Partial Public Class PasswordForm

  Inherits System.Windows.Forms.Form

  Private components As System.ComponentModel.IContainer

  Private PictureBoxLockin As System.Windows.Forms.PictureBox

  Private ButtonCancel As System.Windows.Forms.Button

  Private TextBoxPassword As System.Windows.Forms.TextBox

  Private LabelDesc As System.Windows.Forms.Label

  Private ButtonOK As System.Windows.Forms.Button

  Private LabelPassword As System.Windows.Forms.Label

  Protected Overrides Sub Dispose(disposing As Boolean)

    If disposing Then

      If Not (Me.components Is Nothing) Then

        Me.components.Dispose()

      End If

    End If

    MyBase.Dispose(disposing)

  End Sub

  Private Sub InitializeComponent()

    Dim resources As _
         System.ComponentModel.ComponentResourceManager = _
         New System.ComponentModel.ComponentResourceManager( _
         GetType(PasswordForm))

    Me.LabelDesc = New System.Windows.Forms.Label

    Me.TextBoxPassword = New System.Windows.Forms.TextBox

    Me.LabelPassword = New System.Windows.Forms.Label

    Me.ButtonOK = New System.Windows.Forms.Button

    Me.ButtonCancel = New System.Windows.Forms.Button

    Me.PictureBoxLockin = New System.Windows.Forms.PictureBox

    CType(Me.PictureBoxLockin,  _
    System.ComponentModel.ISupportInitialize).BeginInit()

    Me.SuspendLayout()

    '
    'LabelDesc
    '
    Me.LabelDesc.Font = _
       New System.Drawing.Font("Trebuchet MS", 9.25!,  _
       System.Drawing.FontStyle.Bold,  _
       System.Drawing.GraphicsUnit.Point,  _
       CType(0, Byte))

    Me.LabelDesc.Location = New System.Drawing.Point(12, 9)

    Me.LabelDesc.Name = "LabelDesc"

    Me.LabelDesc.Size = New System.Drawing.Size(407, 30)

    Me.LabelDesc.TabIndex = 0

    Me.LabelDesc.Text =  _
       "Enter the access password to complete this process:"

    '
    'TextBoxPassword
    '
    Me.TextBoxPassword.Location = New System.Drawing.Point(73, 49)

    Me.TextBoxPassword.Name = "TextBoxPassword"

    Me.TextBoxPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)

    Me.TextBoxPassword.Size = New System.Drawing.Size(146, 20)

    Me.TextBoxPassword.TabIndex = 1

    '
    'LabelPassword
    '
    Me.LabelPassword.Location = New System.Drawing.Point(12, 49)

    Me.LabelPassword.Name = "LabelPassword"

    Me.LabelPassword.Size = New System.Drawing.Size(100, 23)

    Me.LabelPassword.TabIndex = 2

    Me.LabelPassword.Text = "Password:"

    '
    'ButtonOK
    '
    Me.ButtonOK.Font =  _
       New System.Drawing.Font("Trebuchet MS", 8.25!,  _
       System.Drawing.FontStyle.Bold,  _
       System.Drawing.GraphicsUnit.Point,  _
       CType(0, Byte))

    Me.ButtonOK.Location = New System.Drawing.Point(110, 75)

    Me.ButtonOK.Name = "ButtonOK"

    Me.ButtonOK.Size = New System.Drawing.Size(75, 23)

    Me.ButtonOK.TabIndex = 3

    Me.ButtonOK.Text = "Ok"

    Me.ButtonOK.UseVisualStyleBackColor = True

    AddHandler Me.ButtonOK.Click, AddressOf Me.OkButton_Click

    '
    'ButtonCancel
    '
    Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel

    Me.ButtonCancel.Font =  _
       New System.Drawing.Font("Trebuchet MS", 8.25!,  _
       System.Drawing.FontStyle.Bold,  _
       System.Drawing.GraphicsUnit.Point,  _
       CType(0, Byte))

    Me.ButtonCancel.Location = New System.Drawing.Point(235, 75)

    Me.ButtonCancel.Name = "ButtonCancel"

    Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)

    Me.ButtonCancel.TabIndex = 4

    Me.ButtonCancel.Text = "Cancel"

    Me.ButtonCancel.UseVisualStyleBackColor = True

    AddHandler Me.ButtonCancel.Click, AddressOf Me.CancelButton_Click

    '
    'PictureBoxLockin
    '
    Me.PictureBoxLockin.Image =  _
       CType(resources.GetObject("PictureBoxLockin.Image"),   _
       System.Drawing.Image)

    Me.PictureBoxLockin.Location = New System.Drawing.Point(367, 24)

    Me.PictureBoxLockin.Name = "PictureBoxLockin"

    Me.PictureBoxLockin.Size = New System.Drawing.Size(48, 48)

    Me.PictureBoxLockin.TabIndex = 5

    Me.PictureBoxLockin.TabStop = False

    '
    'PasswordForm
    '
    Me.AcceptButton = Me.ButtonOK

    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)

    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font

    Me.CancelButton = Me.ButtonCancel

    Me.ClientSize = New System.Drawing.Size(423, 109)

    Me.ControlBox = False

    Me.Controls.Add(Me.PictureBoxLockin)

    Me.Controls.Add(Me.ButtonCancel)

    Me.Controls.Add(Me.TextBoxPassword)

    Me.Controls.Add(Me.ButtonOK)

    Me.Controls.Add(Me.LabelPassword)

    Me.Controls.Add(Me.LabelDesc)

    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle

    Me.Icon =  _
       CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)

    Me.MaximizeBox = False

    Me.MinimizeBox = False

    Me.Name = "Password"

    Me.ShowIcon = False

    Me.ShowInTaskbar = False

    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent

    Me.Text = "CheckInTime Security Department"

    AddHandler Load, AddressOf Me.PasswordForm_Load

    CType(Me.PictureBoxLockin,  _
    System.ComponentModel.ISupportInitialize).EndInit()

    Me.ResumeLayout(False)

    Me.PerformLayout()

  End Sub

End Class
