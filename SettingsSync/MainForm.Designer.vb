Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Private _valuesView As ListView
    Private _saveValueMapButton As Button
    Private _deleteItemButton As Button
    Private _removeAllButton As Button
    Private _deleteBackupButton As Button
    Private _saveSettingsButton As Button
    Private _saveProfileButton As Button
    Private _extraTabsButton As Button
    Private _watchButton As Button
    Private _aboutButton As Button

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' The detail tabs hold everything the licence check can disable: the editors on the main tabs,
    ' the list view below them and the watch button on the diagnostics page. The last two detail
    ' pages are taken out at start.
    Private Sub InitializeComponent()
        _detailTabs = New TabControl
        _mainTabs = New TabControl
        _valuesView = New ListView
        _comboList = New ComboBox
        _dateRangeCheck = New CheckBox
        _startPicker = New DateTimePicker
        _endPicker = New DateTimePicker
        _saveValueMapButton = New Button
        _deleteItemButton = New Button
        _removeAllButton = New Button
        _deleteBackupButton = New Button
        _comboCategoryTarget = New ComboBox
        _comboCategory = New ComboBox
        _requireEntryCheck = New CheckBox
        _nameBox = New TextBox
        _codeBox = New TextBox
        _columnsGrid = New DataGridView
        _saveSettingsButton = New Button
        _profileCombo = New ComboBox
        _comboFirst = New ComboBox
        _comboSecond = New ComboBox
        _dataGrid = New DataGridView
        _saveProfileButton = New Button
        _extraTabsButton = New Button
        _watchButton = New Button
        _aboutButton = New Button
        CType(_columnsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(_dataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_detailTabs and _mainTabs
        '
        _detailTabs.Location = New Point(12, 12)
        _detailTabs.Size = New Size(776, 530)
        For Each pageText As String In {"Chung", "Nâng cao", "Chẩn đoán"}
            _detailTabs.TabPages.Add(New TabPage(pageText))
        Next
        _mainTabs.Location = New Point(6, 6)
        _mainTabs.Size = New Size(756, 300)
        For Each pageText As String In {"Cấu hình giá", "Quản lý Signature", "Cấu hình Print", "", "", ""}
            _mainTabs.TabPages.Add(New TabPage(pageText))
        Next
        _valuesView.Location = New Point(6, 312)
        _detailTabs.TabPages(0).Controls.Add(_mainTabs)
        _detailTabs.TabPages(0).Controls.Add(_valuesView)
        '
        'Value map editor
        '
        _comboList.DropDownStyle = ComboBoxStyle.DropDownList
        _comboList.SetBounds(10, 10, 200, 21)
        _dateRangeCheck.SetBounds(220, 10, 200, 21)
        _startPicker.Format = DateTimePickerFormat.Custom
        _startPicker.CustomFormat = "yyyy-MM-dd HH:mm"
        _startPicker.SetBounds(10, 40, 200, 20)
        _endPicker.Format = DateTimePickerFormat.Custom
        _endPicker.CustomFormat = "yyyy-MM-dd HH:mm"
        _endPicker.SetBounds(220, 40, 200, 20)
        _saveValueMapButton.Text = "Lưu"
        _saveValueMapButton.SetBounds(10, 80, 90, 25)
        _deleteItemButton.Text = "Xóa"
        _deleteItemButton.SetBounds(110, 80, 90, 25)
        _removeAllButton.Text = "Xóa tất cả"
        _removeAllButton.SetBounds(210, 80, 90, 25)
        _deleteBackupButton.Text = "Xóa bản sao lưu"
        _deleteBackupButton.SetBounds(310, 80, 120, 25)
        _mainTabs.TabPages(0).Controls.AddRange(New Control() {_comboList, _dateRangeCheck, _startPicker, _endPicker, _saveValueMapButton, _deleteItemButton, _removeAllButton, _deleteBackupButton})
        '
        'Settings editor
        '
        _comboCategoryTarget.DropDownStyle = ComboBoxStyle.DropDownList
        _comboCategoryTarget.SetBounds(10, 10, 200, 21)
        _comboCategory.DropDownStyle = ComboBoxStyle.DropDownList
        _comboCategory.SetBounds(220, 10, 200, 21)
        _requireEntryCheck.SetBounds(430, 10, 200, 21)
        _nameBox.SetBounds(10, 40, 300, 20)
        _codeBox.SetBounds(320, 40, 300, 20)
        AddRuleColumns(_columnsGrid)
        _columnsGrid.SetBounds(10, 70, 620, 190)
        _saveSettingsButton.Text = "Lưu"
        _saveSettingsButton.SetBounds(640, 70, 90, 25)
        _mainTabs.TabPages(1).Controls.AddRange(New Control() {_comboCategoryTarget, _comboCategory, _requireEntryCheck, _nameBox, _codeBox, _columnsGrid, _saveSettingsButton})
        '
        'Profile editor
        '
        _profileCombo.DropDownStyle = ComboBoxStyle.DropDownList
        _profileCombo.SetBounds(10, 10, 200, 21)
        _comboFirst.DropDownStyle = ComboBoxStyle.DropDownList
        _comboFirst.SetBounds(220, 10, 200, 21)
        _comboSecond.DropDownStyle = ComboBoxStyle.DropDownList
        _comboSecond.SetBounds(430, 10, 200, 21)
        AddRuleColumns(_dataGrid)
        _dataGrid.SetBounds(10, 40, 620, 220)
        _saveProfileButton.Text = "Lưu"
        _saveProfileButton.SetBounds(640, 40, 90, 25)
        _mainTabs.TabPages(2).Controls.AddRange(New Control() {_profileCombo, _comboFirst, _comboSecond, _dataGrid, _saveProfileButton})
        '
        'Tools
        '
        _extraTabsButton.Text = "Tab mở rộng"
        _extraTabsButton.SetBounds(12, 555, 110, 25)
        _watchButton.Text = "Xem CSDL"
        _watchButton.SetBounds(6, 6, 110, 25)
        _detailTabs.TabPages(2).Controls.Add(_watchButton)
        _aboutButton.Text = "Giới thiệu"
        _aboutButton.SetBounds(132, 555, 110, 25)
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.ClientSize = New Size(800, 592)
        Me.Controls.AddRange(New Control() {_detailTabs, _extraTabsButton, _aboutButton})
        Me.Name = "MainForm"
        AddHandler Load, AddressOf OnFormLoad
        AddHandler _comboList.SelectedIndexChanged, AddressOf OnValueMapChosen
        AddHandler _comboCategoryTarget.SelectedIndexChanged, AddressOf OnSettingsChosen
        AddHandler _profileCombo.SelectedIndexChanged, AddressOf OnProfileChosen
        AddHandler _saveValueMapButton.Click, AddressOf OnSaveValueMapClick
        AddHandler _deleteItemButton.Click, AddressOf OnDeleteItemClick
        AddHandler _removeAllButton.Click, AddressOf OnRemoveAllClick
        AddHandler _deleteBackupButton.Click, AddressOf OnDeleteBackupClick
        AddHandler _saveSettingsButton.Click, AddressOf OnSaveSettingsClick
        AddHandler _saveProfileButton.Click, AddressOf OnSaveProfileClick
        AddHandler _extraTabsButton.Click, AddressOf OnExtraTabsClick
        AddHandler _watchButton.Click, AddressOf OnWatchClick
        AddHandler _aboutButton.Click, AddressOf OnAboutClick
        CType(_columnsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(_dataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

    ' Name, the two values of which at least one is needed, and the action (column 3).
    Private Shared Sub AddRuleColumns(ByVal grid As DataGridView)
        For Each headerText As String In {"Rule", "IP nguồn", "IP đích", "Hành động"}
            Dim column As New DataGridViewTextBoxColumn
            column.HeaderText = headerText
            grid.Columns.Add(column)
        Next
    End Sub

End Class
