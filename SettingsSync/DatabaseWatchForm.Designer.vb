Partial Class DatabaseWatchForm
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"

    Private components As System.ComponentModel.IContainer

    Private InitProgressBar As System.Windows.Forms.ProgressBar
    Private SurveyCompleted As System.Windows.Forms.DataGridViewTextBoxColumn
    Private CheckoutTime As System.Windows.Forms.DataGridViewTextBoxColumn
    Private Approved As System.Windows.Forms.DataGridViewCheckBoxColumn
    Private ParticipantNum As System.Windows.Forms.DataGridViewTextBoxColumn
    Private SecondName As System.Windows.Forms.DataGridViewTextBoxColumn
    Private FirstName As System.Windows.Forms.DataGridViewTextBoxColumn
    Private AutoRefreshCheckbox As System.Windows.Forms.CheckBox
    Private RunAsAdminCheckBox As System.Windows.Forms.CheckBox
    Private CheckInDataGridView As System.Windows.Forms.DataGridView
    Private OKButton As System.Windows.Forms.Button
    Private FileLabel As System.Windows.Forms.Label
    Private FileTextBox As System.Windows.Forms.TextBox

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DatabaseWatchForm))
        Me.FileTextBox = New System.Windows.Forms.TextBox()
        Me.FileLabel = New System.Windows.Forms.Label()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.CheckInDataGridView = New System.Windows.Forms.DataGridView()
        Me.FirstName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SecondName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ParticipantNum = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Approved = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.CheckoutTime = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SurveyCompleted = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RunAsAdminCheckBox = New System.Windows.Forms.CheckBox()
        Me.AutoRefreshCheckbox = New System.Windows.Forms.CheckBox()
        Me.InitProgressBar = New System.Windows.Forms.ProgressBar()
        CType(Me.CheckInDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FileTextBox
        '
        Me.FileTextBox.Enabled = False
        Me.FileTextBox.Location = New System.Drawing.Point(101, 12)
        Me.FileTextBox.Name = "FileTextBox"
        Me.FileTextBox.Size = New System.Drawing.Size(170, 20)
        Me.FileTextBox.TabIndex = 4
        '
        'FileLabel
        '
        Me.FileLabel.Location = New System.Drawing.Point(29, 12)
        Me.FileLabel.Name = "FileLabel"
        Me.FileLabel.Size = New System.Drawing.Size(69, 23)
        Me.FileLabel.TabIndex = 3
        Me.FileLabel.Text = "File"
        Me.FileLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'OKButton
        '
        Me.OKButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.OKButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.OKButton.Location = New System.Drawing.Point(317, 346)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 5
        Me.OKButton.Text = "Exit"
        Me.OKButton.UseVisualStyleBackColor = True
        AddHandler Me.OKButton.Click, AddressOf Me.OnCloseClick
        '
        'CheckInDataGridView
        '
        Me.CheckInDataGridView.AllowUserToAddRows = False
        Me.CheckInDataGridView.AllowUserToDeleteRows = False
        Me.CheckInDataGridView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckInDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.CheckInDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.FirstName, Me.SecondName, Me.ParticipantNum, Me.Approved, Me.CheckoutTime, Me.SurveyCompleted})
        Me.CheckInDataGridView.Location = New System.Drawing.Point(12, 68)
        Me.CheckInDataGridView.MultiSelect = False
        Me.CheckInDataGridView.Name = "CheckInDataGridView"
        Me.CheckInDataGridView.ReadOnly = True
        Me.CheckInDataGridView.Size = New System.Drawing.Size(675, 262)
        Me.CheckInDataGridView.TabIndex = 6
        '
        'FirstName
        '
        Me.FirstName.DataPropertyName = "FirstName"
        Me.FirstName.HeaderText = "FirstName"
        Me.FirstName.Name = "FirstName"
        Me.FirstName.ReadOnly = True
        '
        'SecondName
        '
        Me.SecondName.DataPropertyName = "SecondName"
        Me.SecondName.HeaderText = "SecondName"
        Me.SecondName.Name = "SecondName"
        Me.SecondName.ReadOnly = True
        Me.SecondName.Width = 120
        '
        'ParticipantNum
        '
        Me.ParticipantNum.DataPropertyName = "ParticipantNum"
        Me.ParticipantNum.HeaderText = "ParticipantNum"
        Me.ParticipantNum.Name = "ParticipantNum"
        Me.ParticipantNum.ReadOnly = True
        Me.ParticipantNum.Width = 120
        '
        'Approved
        '
        Me.Approved.DataPropertyName = "Approved"
        Me.Approved.HeaderText = "Approved"
        Me.Approved.Name = "Approved"
        Me.Approved.ReadOnly = True
        Me.Approved.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Approved.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.Approved.Width = 30
        '
        'CheckoutTime
        '
        Me.CheckoutTime.DataPropertyName = "CheckoutTime"
        Me.CheckoutTime.HeaderText = "Check-out Time"
        Me.CheckoutTime.Name = "CheckoutTime"
        Me.CheckoutTime.ReadOnly = True
        Me.CheckoutTime.Width = 120
        '
        'SurveyCompleted
        '
        Me.SurveyCompleted.DataPropertyName = "SurveyCompleted"
        Me.SurveyCompleted.HeaderText = "Survey Completed"
        Me.SurveyCompleted.Name = "SurveyCompleted"
        Me.SurveyCompleted.ReadOnly = True
        Me.SurveyCompleted.Width = 120
        '
        'RunAsAdminCheckBox
        '
        Me.RunAsAdminCheckBox.Checked = True
        Me.RunAsAdminCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.RunAsAdminCheckBox.Location = New System.Drawing.Point(3, 38)
        Me.RunAsAdminCheckBox.Name = "RunAsAdminCheckBox"
        Me.RunAsAdminCheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RunAsAdminCheckBox.Size = New System.Drawing.Size(112, 24)
        Me.RunAsAdminCheckBox.TabIndex = 7
        Me.RunAsAdminCheckBox.Text = "Run as Admin"
        Me.RunAsAdminCheckBox.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.RunAsAdminCheckBox.UseVisualStyleBackColor = True
        AddHandler Me.RunAsAdminCheckBox.CheckedChanged, AddressOf Me.OnFilterChanged
        '
        'AutoRefreshCheckbox
        '
        Me.AutoRefreshCheckbox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AutoRefreshCheckbox.Location = New System.Drawing.Point(583, 10)
        Me.AutoRefreshCheckbox.Name = "AutoRefreshCheckbox"
        Me.AutoRefreshCheckbox.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AutoRefreshCheckbox.Size = New System.Drawing.Size(104, 24)
        Me.AutoRefreshCheckbox.TabIndex = 8
        Me.AutoRefreshCheckbox.Text = "Auto-Refresh"
        Me.AutoRefreshCheckbox.UseVisualStyleBackColor = True
        AddHandler Me.AutoRefreshCheckbox.CheckedChanged, AddressOf Me.OnAutoRefreshChanged
        '
        'InitProgressBar
        '
        Me.InitProgressBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InitProgressBar.Location = New System.Drawing.Point(140, 183)
        Me.InitProgressBar.Name = "InitProgressBar"
        Me.InitProgressBar.Size = New System.Drawing.Size(391, 23)
        Me.InitProgressBar.TabIndex = 9
        '
        'DatabaseWatchForm
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.OKButton
        Me.ClientSize = New System.Drawing.Size(699, 381)
        Me.Controls.Add(Me.InitProgressBar)
        Me.Controls.Add(Me.AutoRefreshCheckbox)
        Me.Controls.Add(Me.RunAsAdminCheckBox)
        Me.Controls.Add(Me.CheckInDataGridView)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.FileTextBox)
        Me.Controls.Add(Me.FileLabel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "InitializeDialog"
        Me.ShowInTaskbar = False
        Me.Text = "Check In/Out Manager"
        AddHandler Me.Shown, AddressOf Me.OnShown
        AddHandler Me.FormClosing, AddressOf Me.OnFormClosing
        CType(Me.CheckInDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
