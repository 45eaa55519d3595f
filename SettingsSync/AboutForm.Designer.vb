Partial Class AboutForm
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code"

    Private components As System.ComponentModel.IContainer


    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutForm))
        Me.Logo = New System.Windows.Forms.PictureBox()
        Me.ProductNameLabel = New System.Windows.Forms.Label()
        Me.VersionLabel = New System.Windows.Forms.Label()
        Me.ErrorLabel = New System.Windows.Forms.Label()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.ErrorMessageLabel = New System.Windows.Forms.Label()
        CType(Me.Logo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Logo
        '
        Me.Logo.Image = CType(resources.GetObject("Logo.Image"), System.Drawing.Image)
        Me.Logo.Location = New System.Drawing.Point(83, 12)
        Me.Logo.Name = "Logo"
        Me.Logo.Size = New System.Drawing.Size(48, 48)
        Me.Logo.TabIndex = 0
        Me.Logo.TabStop = False
        '
        'ProductNameLabel
        '
        Me.ProductNameLabel.Location = New System.Drawing.Point(8, 104)
        Me.ProductNameLabel.Name = "ProductNameLabel"
        Me.ProductNameLabel.Size = New System.Drawing.Size(202, 23)
        Me.ProductNameLabel.TabIndex = 1
        Me.ProductNameLabel.Text = "Check In/Out Manager"
        Me.ProductNameLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'VersionLabel
        '
        Me.VersionLabel.Location = New System.Drawing.Point(31, 81)
        Me.VersionLabel.Name = "VersionLabel"
        Me.VersionLabel.Size = New System.Drawing.Size(149, 23)
        Me.VersionLabel.TabIndex = 2
        Me.VersionLabel.Text = "Ver 1.0.1"
        Me.VersionLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ErrorLabel
        '
        Me.ErrorLabel.Location = New System.Drawing.Point(8, 157)
        Me.ErrorLabel.Name = "ErrorLabel"
        Me.ErrorLabel.Size = New System.Drawing.Size(194, 23)
        Me.ErrorLabel.TabIndex = 3
        Me.ErrorLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'OKButton
        '
        Me.OKButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.OKButton.Location = New System.Drawing.Point(70, 192)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 4
        Me.OKButton.Text = "Exit"
        Me.OKButton.UseVisualStyleBackColor = True
        AddHandler Me.OKButton.Click, AddressOf Me.OnOkClick
        '
        'ErrorMessageLabel
        '
        Me.ErrorMessageLabel.Location = New System.Drawing.Point(8, 131)
        Me.ErrorMessageLabel.Name = "ErrorMessageLabel"
        Me.ErrorMessageLabel.Size = New System.Drawing.Size(202, 23)
        Me.ErrorMessageLabel.TabIndex = 5
        Me.ErrorMessageLabel.Text = "Failure: Database not found"
        Me.ErrorMessageLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'AboutForm
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.OKButton
        Me.ClientSize = New System.Drawing.Size(214, 227)
        Me.Controls.Add(Me.ErrorMessageLabel)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.ErrorLabel)
        Me.Controls.Add(Me.VersionLabel)
        Me.Controls.Add(Me.ProductNameLabel)
        Me.Controls.Add(Me.Logo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SplashDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Check In/Out Manager"
        CType(Me.Logo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private Logo As System.Windows.Forms.PictureBox
    Private ProductNameLabel As System.Windows.Forms.Label
    Private ErrorLabel As System.Windows.Forms.Label
    Private ErrorMessageLabel As System.Windows.Forms.Label
    Private VersionLabel As System.Windows.Forms.Label
#End Region

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private OKButton As System.Windows.Forms.Button
End Class
