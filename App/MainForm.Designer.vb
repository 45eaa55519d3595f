Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        _settingsCache = New Dictionary(Of String, String)
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Top to bottom: info, input, status and clock; the action button beside the action group;
    ' the settings group; the grid. LayoutControls shrinks this layout by the rows it hides.
    Private Sub InitializeComponent()
        _infoLabel = New System.Windows.Forms.Label
        _inputBox = New System.Windows.Forms.TextBox
        _statusLabel = New System.Windows.Forms.Label
        _clockLabel = New System.Windows.Forms.Label
        _actionButton = New System.Windows.Forms.Button
        _actionGroup = New System.Windows.Forms.GroupBox
        _settingsGroup = New System.Windows.Forms.GroupBox
        _dataGrid = New System.Windows.Forms.DataGridView
        CType(_dataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_infoLabel
        '
        _infoLabel.Location = New System.Drawing.Point(12, 9)
        _infoLabel.Size = New System.Drawing.Size(576, 23)
        _infoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_inputBox
        '
        _inputBox.Location = New System.Drawing.Point(12, 35)
        _inputBox.Size = New System.Drawing.Size(576, 20)
        _inputBox.TabIndex = 0
        '
        '_statusLabel
        '
        _statusLabel.Location = New System.Drawing.Point(12, 61)
        _statusLabel.Size = New System.Drawing.Size(576, 23)
        _statusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_clockLabel (empty until the first clock tick)
        '
        _clockLabel.Location = New System.Drawing.Point(12, 87)
        _clockLabel.Size = New System.Drawing.Size(576, 18)
        _clockLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_actionButton
        '
        _actionButton.Location = New System.Drawing.Point(130, 111)
        _actionButton.Size = New System.Drawing.Size(100, 40)
        _actionButton.TabIndex = 1
        '
        '_actionGroup
        '
        _actionGroup.Location = New System.Drawing.Point(270, 108)
        _actionGroup.Size = New System.Drawing.Size(200, 45)
        '
        '_settingsGroup
        '
        _settingsGroup.Location = New System.Drawing.Point(12, 160)
        _settingsGroup.Size = New System.Drawing.Size(576, 140)
        '
        '_dataGrid
        '
        _dataGrid.AllowUserToAddRows = False
        _dataGrid.AutoGenerateColumns = False
        _dataGrid.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn)
        _dataGrid.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn)
        _dataGrid.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn)
        _dataGrid.Columns.Add(New System.Windows.Forms.DataGridViewCheckBoxColumn)
        _dataGrid.Location = New System.Drawing.Point(12, 310)
        _dataGrid.Size = New System.Drawing.Size(576, 200)
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(600, 520)
        Me.Controls.Add(_infoLabel)
        Me.Controls.Add(_inputBox)
        Me.Controls.Add(_statusLabel)
        Me.Controls.Add(_clockLabel)
        Me.Controls.Add(_actionButton)
        Me.Controls.Add(_actionGroup)
        Me.Controls.Add(_settingsGroup)
        Me.Controls.Add(_dataGrid)
        Me.Name = ResourceStrings.ReadResourceString(-511279042)
        AddHandler Load, AddressOf OnFormLoad
        AddHandler _actionButton.Click, AddressOf OnRefreshClick
        AddHandler _inputBox.TextChanged, AddressOf OnSelectionChanged
        CType(_dataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
