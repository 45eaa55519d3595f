<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PasswordPromptForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PasswordPromptForm))
        Me.lbl_Intro = New System.Windows.Forms.Label
        Me.txt_Password = New System.Windows.Forms.TextBox
        Me.lbl_Password = New System.Windows.Forms.Label
        Me.btn_OK = New System.Windows.Forms.Button
        Me.pbPassword = New System.Windows.Forms.PictureBox
        CType(Me.pbPassword, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lbl_Intro
        '
        Me.lbl_Intro.Font = New System.Drawing.Font("Tahoma", 9.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Intro.Location = New System.Drawing.Point(12, 9)
        Me.lbl_Intro.Name = "lbl_Intro"
        Me.lbl_Intro.Size = New System.Drawing.Size(407, 30)
        Me.lbl_Intro.TabIndex = 0
        Me.lbl_Intro.Text = "סיסמא זו משמשת כאימות על מנת להיכנס לאזורים רגישים כמו מחסומי טיפול והגדרות כלל" & _
            "יות שונות. אנא הזינו את הסיסמא הכלולה בדיסק המכיל את העדכון :"
        '
        'txt_Password
        '
        Me.txt_Password.Location = New System.Drawing.Point(73, 49)
        Me.txt_Password.Name = "txt_Password"
        Me.txt_Password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txt_Password.Size = New System.Drawing.Size(146, 20)
        Me.txt_Password.TabIndex = 1
        '
        'lbl_Password
        '
        Me.lbl_Password.Location = New System.Drawing.Point(12, 49)
        Me.lbl_Password.Name = "lbl_Password"
        Me.lbl_Password.Size = New System.Drawing.Size(100, 23)
        Me.lbl_Password.TabIndex = 2
        Me.lbl_Password.Text = "סיסמא:"
        '
        'btn_OK
        '
        Me.btn_OK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_OK.Location = New System.Drawing.Point(179, 75)
        Me.btn_OK.Name = "btn_OK"
        Me.btn_OK.Size = New System.Drawing.Size(75, 23)
        Me.btn_OK.TabIndex = 3
        Me.btn_OK.Text = "אישור"
        Me.btn_OK.UseVisualStyleBackColor = True
        AddHandler Me.btn_OK.Click, AddressOf Me.OnOkClick
        '
        'pbPassword
        '
        Me.pbPassword.Image = CType(resources.GetObject("pbPassword.Image"), System.Drawing.Image)
        Me.pbPassword.Location = New System.Drawing.Point(345, 24)
        Me.pbPassword.Name = "pbPassword"
        Me.pbPassword.Size = New System.Drawing.Size(48, 48)
        Me.pbPassword.TabIndex = 4
        Me.pbPassword.TabStop = False
        '
        'Password
        '
        Me.AcceptButton = Me.btn_OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(419, 107)
        Me.ControlBox = False
        Me.Controls.Add(Me.pbPassword)
        Me.Controls.Add(Me.txt_Password)
        Me.Controls.Add(Me.btn_OK)
        Me.Controls.Add(Me.lbl_Password)
        Me.Controls.Add(Me.lbl_Intro)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Password"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ממשק אימות סיסמא"
        AddHandler Me.Load, AddressOf Me.OnFormLoad
        CType(Me.pbPassword, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private lbl_Intro As System.Windows.Forms.Label
    Private txt_Password As System.Windows.Forms.TextBox
    Private lbl_Password As System.Windows.Forms.Label
    Private btn_OK As System.Windows.Forms.Button
    Private pbPassword As System.Windows.Forms.PictureBox
End Class
