' Backs the form's three settings editors, each a combo box of sections paired with a key/value
' dictionary: _pathCache, _nameCache and _profileValues. Choosing a section goes through
' LeaveChoice, which runs the editor's Confirm check while the box still shows the old section,
' then loads the new section into its dictionary and lists it in _valuesView. LoadSettings and
' LoadProfile read the SQLite Setting table. The Save methods write a dictionary back key by key
' inside one transaction, updating rows that exist and inserting the rest. Before the second and
' third editors save, their rule grids get a default action, and the Validate functions build the
' error text the Confirm checks show.
Imports System.IO
Imports System.Data.SQLite

Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' With _requireEntryCheck ticked, ConfirmSettingsChange needs text in at least one of _nameBox
    ''' and _codeBox.
    ''' </summary>
    Private _nameBox As TextBox
    Private _codeBox As TextBox
    Private _requireEntryCheck As CheckBox
    ''' <summary>
    ''' _startPicker and _endPicker are compared only when _dateRangeCheck is ticked, and the end
    ''' must be strictly later.
    ''' </summary>
    Private _startPicker As DateTimePicker
    Private _endPicker As DateTimePicker
    ''' <summary>
    ''' _columnsGrid is the primary rule grid: column 0 holds the rule name, at least one of columns
    ''' 1 and 2 must be filled, and column 3 holds the action. _dataGrid, the secondary grid, uses
    ''' columns 0 and 3 the same way.
    ''' </summary>
    Private _columnsGrid As DataGridView
    Private _dataGrid As DataGridView
    Private _dateRangeCheck As CheckBox

    'Hàm cập nhật Table Setting theo Section
    Public Sub SaveSettings(ByVal configSection As String)
        ' Writes every pair of _pathCache under configSection, one row per key. Each key first
        ' gets a SELECT. A found row is updated, and otherwise a row is inserted. The connection
        ' opens outside the Try, so a failure to open is not caught here.
        Dim conn As New SQLiteConnection
        conn.ConnectionString = Me._connectionString
        conn.Open()
        Dim command As SQLiteCommand = conn.CreateCommand

        Try
            Dim tran As SQLiteTransaction = conn.BeginTransaction
            For Each setting In Me._pathCache
                ' Clearing on each pass keeps the previous key's @Value from carrying over into
                ' this key's SELECT.
                command.Parameters.Clear()
                command.CommandText = "SELECT Value FROM Setting WHERE [Key] = @Key AND [Section] = @Section"
                ' @Des is bound for every statement, but only the INSERT reads it, so rows created
                ' here get Description False.
                command.Parameters.AddWithValue("@Des", False)
                command.Parameters.AddWithValue("@Section", configSection)
                command.Parameters.AddWithValue("@Key", setting.Key)
                Dim sdr As SQLiteDataReader = command.ExecuteReader()
                ' The reader must be closed before the same command runs another statement, so
                ' both branches close it before CommandText is swapped.
                If sdr.HasRows = True Then
                    sdr.Close()
                    command.CommandText = "UPDATE Setting SET Value = @Value WHERE [Key] = @Key AND [Section] = @Section"
                Else
                    sdr.Close()
                    command.CommandText = "INSERT INTO Setting ([Section], [Key] , Value, [Description]) Values (@Section, @Key, @Value, @Des)"
                End If
                ' @Value is added only after the statement is chosen, since the SELECT has no use
                ' for it.
                command.Parameters.AddWithValue("@Value", setting.Value)
                command.ExecuteNonQuery()
            Next
            tran.Commit()
        Catch ex As SQLiteException
            ' On an SQLiteException the message is shown and Commit is never reached, so none of
            ' this call's writes are committed.
            MsgBox(ex.Message, , ResourceStrings.A(642341798))
        End Try

        command.Dispose()
        conn.Close()
    End Sub

    'Hàm cập nhật danh sách section từ CSDL
    Public Sub LoadSettings(ByVal configSection As String)
        ' Rebuilds _nameCache from scratch. InitLabelDefaults replaces it with a dictionary
        ' holding only configOldPriceName, then every row of configSection overwrites or adds its
        ' key. Keys from a previously loaded section therefore never survive. A row
        ' (configOldPriceName, NULL) leaves the seeded empty value in place.
        Dim conn As New SQLiteConnection
        Dim command As SQLiteCommand
        Me.InitLabelDefaults(Me._nameCache)
        conn.ConnectionString = Me._connectionString
        conn.Open()
        command = conn.CreateCommand
        command.CommandText = "SELECT [Key], Value FROM Setting WHERE [Section] = @ConfigSection"
        command.Parameters.AddWithValue("@ConfigSection", configSection)
        Try
            Dim stdReader As SQLiteDataReader
            stdReader = command.ExecuteReader()
            While stdReader.Read
                ' The seeded key is already present, so it takes the indexer, while other keys go
                ' through Add. A key repeated in the table overwrites instead of failing, because
                ' ContainsKey sees it by then.
                If Me._nameCache.ContainsKey(stdReader(0)) Then

                    If IsDBNull(stdReader(1)) Then
                        Me._nameCache(stdReader(0)) = String.Empty
                    Else
                        Me._nameCache(stdReader(0)) = stdReader(1)
                    End If
                Else
                    If IsDBNull(stdReader(1)) Then
                        Me._nameCache.Add(stdReader(0), String.Empty)
                    Else
                        Me._nameCache.Add(stdReader(0), stdReader(1))
                    End If
                End If
            End While
            stdReader.Close()
        Catch ex As SQLiteException
            MsgBox(ex.Message, , ResourceStrings.A(642341798))
        End Try
        command.Dispose()
        conn.Close()
    End Sub

    'Hàm cập nhật Table Setting theo Section
    Public Sub SaveEntries(ByVal configSection As String, ByRef entries As Dictionary(Of String, String))
        ' Same upsert as SaveSettings, but for the dictionary passed in and without a Description
        ' on new rows. entries is ByRef yet never reassigned, so the caller's dictionary is only
        ' read.
        Dim conn As New SQLiteConnection
        conn.ConnectionString = Me._connectionString
        conn.Open()
        Dim command As SQLiteCommand = conn.CreateCommand

        Try
            Dim tran As SQLiteTransaction = conn.BeginTransaction
            For Each setting In entries
                command.Parameters.Clear()
                command.CommandText = "SELECT Value FROM Setting WHERE [Section] = @ConfigSection AND [Key] = @Key"
                command.Parameters.AddWithValue("@ConfigSection", configSection)
                command.Parameters.AddWithValue("@Key", setting.Key)
                Dim sdr As SQLiteDataReader = command.ExecuteReader()
                If sdr.HasRows = True Then
                    sdr.Close()
                    command.CommandText = "UPDATE Setting SET Value = @Value WHERE [Section] = @ConfigSection AND [Key] = @Key"
                Else
                    sdr.Close()
                    command.CommandText = "INSERT INTO Setting ([Section], [Key] , Value) Values (@ConfigSection, @Key, @Value)"
                End If
                command.Parameters.AddWithValue("@Value", setting.Value)
                command.ExecuteNonQuery()
            Next
            tran.Commit()
        Catch ex As SQLiteException
            MsgBox(ex.Message, , ResourceStrings.A(642341798))
        End Try
        command.Dispose()
        conn.Close()
    End Sub

    'Hàm cập nhật danh sách section từ CSDL
    Public Sub LoadProfile(ByVal configSection As String)
        ' Counterpart of LoadSettings for _profileValues. InitSecondaryDefaults seeds a fresh
        ' dictionary with configOldPriceName, then the section's rows are merged in, with NULL
        ' read as an empty string.
        Dim conn As New SQLiteConnection
        Dim command As SQLiteCommand
        Me.InitSecondaryDefaults(Me._profileValues)
        conn.ConnectionString = Me._connectionString
        conn.Open()
        command = conn.CreateCommand
        command.CommandText = "SELECT [Key], Value FROM Setting WHERE [Section] = @ConfigSection"
        command.Parameters.AddWithValue("@ConfigSection", configSection)
        Try
            Dim stdReader As SQLiteDataReader
            stdReader = command.ExecuteReader()
            While stdReader.Read
                If Me._profileValues.ContainsKey(stdReader(0)) Then

                    If IsDBNull(stdReader(1)) Then
                        Me._profileValues(stdReader(0)) = String.Empty
                    Else
                        Me._profileValues(stdReader(0)) = stdReader(1)
                    End If
                Else
                    If IsDBNull(stdReader(1)) Then
                        Me._profileValues.Add(stdReader(0), String.Empty)
                    Else
                        Me._profileValues.Add(stdReader(0), stdReader(1))
                    End If
                End If
            End While
            stdReader.Close()
        Catch ex As SQLiteException
            MsgBox(ex.Message, , ResourceStrings.A(642341798))
        End Try
        command.Dispose()
        conn.Close()
    End Sub

    'Hàm cập nhật Table Setting theo Section
    Public Sub SaveProfileEntries(ByVal configSection As String, ByRef entries As Dictionary(Of String, String))
        ' Same steps as SaveEntries, used by the profile editor to store _profileValues.
        Dim conn As New SQLiteConnection
        conn.ConnectionString = Me._connectionString
        conn.Open()
        Dim command As SQLiteCommand = conn.CreateCommand

        Try
            Dim tran As SQLiteTransaction = conn.BeginTransaction
            For Each setting In entries
                command.Parameters.Clear()
                command.CommandText = "SELECT Value FROM Setting WHERE [Section] = @ConfigSection AND [Key] = @Key"
                command.Parameters.AddWithValue("@ConfigSection", configSection)
                command.Parameters.AddWithValue("@Key", setting.Key)
                Dim sdr As SQLiteDataReader = command.ExecuteReader()
                If sdr.HasRows = True Then
                    sdr.Close()
                    command.CommandText = "UPDATE Setting SET Value = @Value WHERE [Section] = @ConfigSection AND [Key] = @Key"
                Else
                    sdr.Close()
                    command.CommandText = "INSERT INTO Setting ([Section], [Key] , Value) Values (@ConfigSection, @Key, @Value)"
                End If
                command.Parameters.AddWithValue("@Value", setting.Value)
                command.ExecuteNonQuery()
            Next
            tran.Commit()
        Catch ex As SQLiteException
            MsgBox(ex.Message, , ResourceStrings.A(642341798))
        End Try
        command.Dispose()
        conn.Close()
    End Sub

    'Read File check
    Public Function IsFileLocked(ByVal filename As String) As Boolean
        ' True only when the file exists and opening it read/write with an exclusive lock throws.
        ' Any exception counts, so missing permission also reads as locked. A missing file reads
        ' as not locked.
        Dim fileCheck As Boolean = False

        If IO.File.Exists(filename) Then
            Try
                ' FreeFile hands out an unused number for the FileOpen/FileClose pair. The file is
                ' closed at once, so the check holds no lock afterwards.
                Dim fileNumber As Short = FreeFile()
                FileOpen(fileNumber, filename, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                FileClose(fileNumber)
            Catch
                fileCheck = True
            End Try
        End If

        Return fileCheck
    End Function

    'Hàm kiểm tra dữ liệu nhập dữ liệu vào DataGridView giá
    Public Function ValidatePrimaryGrid() As String
        ' Returns one line per problem, joined by CR LF, or an empty string when the grid passes.
        ' Only rows with a name in column 0 are checked. The three flags record whether any row
        ' uses Accept, Deny or Reject, for the checks after the loop.
        Dim hasRejectRule As Boolean = False
        Dim hasAcceptRule As Boolean = False
        Dim hasDenyRule As Boolean = False
        Dim msgError As String = String.Empty
        'Kiểm tra số lượng Rule
        If Me._columnsGrid.RowCount > 50 Then
            ' Each message is appended the same way: a line break goes in only when text is
            ' already there, so the result never starts with one.
            If msgError <> String.Empty Then
                msgError = msgError & vbCrLf
            End If
            msgError = msgError & "- Đang có " & Me._columnsGrid.RowCount.ToString & " Rule. Tối đa chỉ 50 Rule."
        End If

        Dim i As Integer
        For i = 0 To Me._columnsGrid.RowCount - 1 Step 1

            If Me._columnsGrid.Rows(i).Cells(0).Value <> String.Empty Then

                If Me._columnsGrid.Rows(i).Cells(1).Value = String.Empty And Me._columnsGrid.Rows(i).Cells(2).Value = String.Empty Then

                    If msgError <> String.Empty Then
                        msgError = msgError & vbCrLf
                    End If
                    msgError = msgError & "- " & Me._columnsGrid.Rows(i).Cells(0).Value & " chưa nhập " & Me._columnsGrid.Columns.Item(1).HeaderText & " và " & Me._columnsGrid.Columns.Item(2).HeaderText & "."

                End If

                If Me._columnsGrid.Rows(i).Cells(3).Value = String.Empty Then
                    If msgError <> String.Empty Then
                        msgError = msgError & vbCrLf
                    End If
                    msgError = msgError & "- " & Me._columnsGrid.Rows(i).Cells(0).Value & " chưa chọn hành động."
                End If

                If Me._columnsGrid.Rows(i).Cells(3).Value = "Accept" Then
                    If Me._columnsGrid.Rows(i).Cells(0).Value <> "Accept" Then
                        If msgError <> String.Empty Then
                            msgError = msgError & vbCrLf
                        End If
                        ' A row whose action is Accept is renamed to Accept in the grid itself,
                        ' not just reported, so the corrected name is already in place when the
                        ' message is shown. Deny and Reject below do the same.
                        Me._columnsGrid.Rows(i).Cells(0).Value = "Accept"
                        msgError = msgError & "- Tên Rule của hành động Accept là Accept."
                    End If
                    hasAcceptRule = True
                End If

                If Me._columnsGrid.Rows(i).Cells(3).Value = "Deny" Then
                    If Me._columnsGrid.Rows(i).Cells(0).Value <> "Deny" Then
                        If msgError <> String.Empty Then
                            msgError = msgError & vbCrLf
                        End If
                        Me._columnsGrid.Rows(i).Cells(0).Value = "Deny"
                        msgError = msgError & "- Tên Rule của hành động Deny là Deny."
                    End If
                    hasDenyRule = True
                End If

                If Me._columnsGrid.Rows(i).Cells(3).Value = "Reject" Then
                    If Me._columnsGrid.Rows(i).Cells(0).Value <> "Reject" Then
                        If msgError <> String.Empty Then
                            msgError = msgError & vbCrLf
                        End If
                        Me._columnsGrid.Rows(i).Cells(0).Value = "Reject"
                        msgError = msgError & "- Tên Rule của hành động Reject là Reject."
                    End If
                    hasRejectRule = True
                End If

                Dim j As Integer
                ' Each pair of rows is met from both sides, so one duplicated name gives two
                ' lines. Because the renames above tie names to actions, two Accept rows give a
                ' duplicate-name line and a same-action line from each side, four lines in all.
                For j = 0 To Me._columnsGrid.RowCount - 1 Step 1
                    If j <> i Then
                        If LCase(Me._columnsGrid.Rows(i).Cells(0).Value) = LCase(Me._columnsGrid.Rows(j).Cells(0).Value) Then
                            If msgError <> String.Empty Then
                                msgError = msgError & vbCrLf
                            End If
                            msgError = msgError & "- " & Me._columnsGrid.Rows(i).Cells(0).Value & " không được trùng nhau."
                        End If
                        If Me._columnsGrid.Rows(i).Cells(3).Value <> String.Empty Then
                            ' OnSouceIP is the default action FillPrimaryStatus writes, so it is
                            ' the one action several rows may share without a message.
                            If Me._columnsGrid.Rows(i).Cells(3).Value <> "OnSouceIP" Then
                                If Me._columnsGrid.Rows(i).Cells(3).Value = Me._columnsGrid.Rows(j).Cells(3).Value Then
                                    If msgError <> String.Empty Then
                                        msgError = msgError & vbCrLf
                                    End If
                                    msgError = msgError & "- " & Me._columnsGrid.Rows(i).Cells(0).Value & " và " & Me._columnsGrid.Rows(j).Cells(3).Value & " được ưu tiên thực hiện trước nên Rule không bao giờ được thực thi, hãy xóa bớt Rule."
                                End If
                            End If

                        End If
                    End If
                Next
            End If
        Next

        ' After the loop, a grid with no Accept row, or with neither a Deny nor a Reject row, gets
        ' one more line for each case.
        If hasAcceptRule = False Then
            If msgError <> String.Empty Then
                msgError = msgError & vbCrLf
            End If
            msgError = msgError & "- Chưa Rule giải quyết tất cả mà bạn cần."
        End If

        If Not hasDenyRule And Not hasRejectRule Then
            If msgError <> String.Empty Then
                msgError = msgError & vbCrLf
            End If
            msgError = msgError & "- Vui lòng tạo 1 Rule cho IP Chuyển Thẻ Mặc Định 203.0.113.0/25 và 1 Rule cho IP Chuyển Thẻ Mặc Định 203.0.113.128/25 ở cuối danh sách mà Rule giải quyết tất cả."
        End If

        Return msgError
    End Function

    ''' <summary>
    ''' Lighter check for _dataGrid. For each named row it reports a missing action in column 3 and
    ''' any case-insensitive repeat of the name; Rule1 and RULE1 give one line from each row. It
    ''' uses the same joining rule and returns empty when nothing is wrong.
    ''' </summary>
    Public Function ValidateSecondaryGrid() As String
        Dim msgError As String = String.Empty
        Dim i As Integer
        For i = 0 To Me._dataGrid.RowCount - 1 Step 1

            If Me._dataGrid.Rows(i).Cells(0).Value <> String.Empty Then

                If Me._dataGrid.Rows(i).Cells(3).Value = String.Empty Then

                    If msgError <> String.Empty Then
                        msgError = msgError & vbCrLf
                    End If
                    msgError = msgError & "- " & Me._dataGrid.Rows(i).Cells(0).Value & " chưa chọn hành động."
                End If

                Dim j As Integer
                For j = 0 To Me._dataGrid.RowCount - 1 Step 1
                    If j <> i Then
                        If LCase(Me._dataGrid.Rows(i).Cells(0).Value) = LCase(Me._dataGrid.Rows(j).Cells(0).Value) Then
                            If msgError <> String.Empty Then
                                msgError = msgError & vbCrLf
                            End If
                            msgError = msgError & "- " & Me._dataGrid.Rows(i).Cells(0).Value & " không được trùng nhau."
                        End If

                    End If
                Next
            End If
        Next
        Return msgError
    End Function

    ''' <summary>
    ''' Gives each named row with no action the default OnSouceIP, the one value ValidatePrimaryGrid
    ''' lets repeat. The loop runs from 1 to Rows.Count and indexes i - 1, which covers every row
    ''' from 0.
    ''' </summary>
    Public Sub FillPrimaryStatus()
        Dim i As Integer
        For i = 1 To Me._columnsGrid.Rows.Count Step 1
            If Me._columnsGrid.Rows(i - 1).Cells(0).Value <> String.Empty Then
                If Me._columnsGrid.Rows(i - 1).Cells(3).Value = String.Empty Then
                    Me._columnsGrid.Rows(i - 1).Cells(3).Value = "OnSouceIP"
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same fill for _dataGrid, with OnSouceIPTransferCase as the default.
    ''' </summary>
    Public Sub FillSecondaryStatus()
        Dim i As Integer
        For i = 1 To Me._dataGrid.Rows.Count Step 1
            If Me._dataGrid.Rows(i - 1).Cells(0).Value <> String.Empty Then
                If Me._dataGrid.Rows(i - 1).Cells(3).Value = String.Empty Then
                    Me._dataGrid.Rows(i - 1).Cells(3).Value = "OnSouceIPTransferCase"
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Decides whether the value-map editor may leave its section. LeaveChoice calls it while
    ''' _comboList still shows that section, so _comboList.Text names the section being left.
    ''' </summary>
    Public Function ConfirmNameChange() As Boolean
        Dim CheckValue As Boolean = True
        ' Equal start and end times fail as well, since only a strictly later end passes.
        If Me._dateRangeCheck.Checked = True Then
            If Me._endPicker.Value <= Me._startPicker.Value Then
                MsgBox("Ngày giờ kết thúc phải lớn hơn ngày giờ bắt đầu.", MsgBoxStyle.Exclamation, "Quản trị")
                CheckValue = False
            End If
        End If

        ' GetValue fetches the stored configOldPriceName, and an empty result skips the question.
        ' A stored value that differs from _pathCache's triggers Yes/No/Cancel. That answer alone
        ' then sets the result, replacing the date check's outcome.
        Dim oldPriceName As String = Me.GetValue(Me._comboList.Text, "configOldPriceName")
        If oldPriceName <> String.Empty Then
            If oldPriceName <> Me._pathCache("configOldPriceName") Then
                Dim SaveData As MsgBoxResult = MsgBox("Cấu hình giá đã thay đổi, bạn có muốn lưu hay không?", MsgBoxStyle.YesNoCancel, "Bản lưu")
                Select Case SaveData
                    Case MsgBoxResult.Yes
                        CheckValue = True

                    ' No reloads the stored values of the section being left, dropping the edits,
                    ' and still returns False, so the box stays on that section.
                    Case MsgBoxResult.No
                        CheckValue = False
                        Me.LoadValueMap(Me._comboList.Text)
                        Me.ShowValueMap()
                        Me.UpdateControls()
                    Case MsgBoxResult.Cancel
                        CheckValue = False
                End Select
            End If

        End If

        Return CheckValue
    End Function

    ''' <summary>
    ''' The settings editor's check collects ValidatePrimaryGrid's errors. When _requireEntryCheck
    ''' is ticked, it adds one if both _nameBox and _codeBox are empty. Any error is shown in a
    ''' single box and makes the result False.
    ''' </summary>
    Public Function ConfirmSettingsChange() As Boolean
        Dim CheckValue As Boolean = True
        Dim msgError As String = Me.ValidatePrimaryGrid()

        If Me._requireEntryCheck.Checked = True Then
            If Me._nameBox.Text = String.Empty And Me._codeBox.Text = String.Empty Then
                If msgError <> String.Empty Then
                    msgError = msgError & vbCrLf
                End If
                msgError = msgError & "- Bạn chưa chọn File hoặc nhập đường dẫn cho bộ Signature."
            End If

        End If

        If msgError <> String.Empty Then
            MsgBox(msgError, MsgBoxStyle.Exclamation, "Quản lý Signature")
            CheckValue = False
        Else
            CheckValue = True
        End If


        ' A differing stored configOldPriceName then asks to save, and, as in ConfirmNameChange,
        ' the answer overrides the validation result. No reloads through LoadSettings. _nameCache
        ' holds that key after any LoadSettings, because InitLabelDefaults seeds it.
        Dim oldPrintName As String = Me.QueryScalar(Me._comboCategoryTarget.Text, "oldPrintName", "configOldPriceName")
        If oldPrintName <> String.Empty Then
            If oldPrintName <> Me._nameCache("configOldPriceName") Then
                Dim SaveData As MsgBoxResult = MsgBox("Cấu hình Print đã thay đổi, bạn có muốn lưu hay không?", MsgBoxStyle.YesNoCancel, "Bản lưu")
                Select Case SaveData
                    Case MsgBoxResult.Yes
                        CheckValue = True

                    Case MsgBoxResult.No
                        CheckValue = False
                        Me.LoadSettings(Me._comboCategoryTarget.Text)
                        Me.ShowSettings()
                        Me.UpdateControls()
                    Case MsgBoxResult.Cancel
                        CheckValue = False
                End Select
            End If

        End If

        Return CheckValue

    End Function

    ''' <summary>
    ''' Profile counterpart: errors come only from ValidateSecondaryGrid, and the comparison and the
    ''' No reload use _profileValues and LoadProfile.
    ''' </summary>
    Public Function ConfirmProfileChange() As Boolean
        Dim CheckValue As Boolean = True
        Dim msgError As String = Me.ValidateSecondaryGrid()

        If msgError <> String.Empty Then
            MsgBox(msgError, MsgBoxStyle.Exclamation, "Quản lý Signature")
            CheckValue = False
        Else
            CheckValue = True
        End If


        Dim oldPrintName As String = Me.QueryScalar(Me._profileCombo.Text, "oldPriceName", "configOldPriceName")
        If oldPrintName <> String.Empty Then
            If oldPrintName <> Me._profileValues("configOldPriceName") Then
                Dim SaveData As MsgBoxResult = MsgBox("Cấu hình Print đã thay đổi, bạn có muốn lưu hay không?", MsgBoxStyle.YesNoCancel, "Bản lưu")
                Select Case SaveData
                    Case MsgBoxResult.Yes
                        CheckValue = True

                    Case MsgBoxResult.No
                        CheckValue = False
                        Me.LoadProfile(Me._profileCombo.Text)
                        Me.ShowProfile()
                        Me.UpdateControls()
                    Case MsgBoxResult.Cancel
                        CheckValue = False
                End Select
            End If

        End If

        Return CheckValue

    End Function

    'Hàm ngăn chặn mở nhiều phần mềm
    Public Sub EnsureSingleInstance()
        ' The processes sharing this process's name include this one, so a count above one means
        ' another copy is running. In that case _canContinue is cleared and the application is
        ' asked to exit.
        Dim AppName As String = System.Diagnostics.Process.GetCurrentProcess.ProcessName
        Dim runningApps() As Process = System.Diagnostics.Process.GetProcessesByName(AppName)

        If runningApps.Length > 1 Then
            MessageBox.Show("Bạn chỉ được mở 1 phần mềm tương ứng!", "Lỗi", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me._canContinue = False
            Application.Exit()
        End If
    End Sub

    Public Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs)
        ' RunStartupCheck goes first, then the buttons are set from the combo boxes' current
        ' selections.
        RunStartupCheck()
        UpdateControls()
    End Sub

    ''' <summary>
    ''' Creates _pathCache with its default keys.
    ''' </summary>
    Public Sub InitializeSettings()
        ' Because _pathCache is passed ByRef, the new dictionary replaces the field and anything
        ' it held before is dropped.
        InitLabelDefaults(_pathCache)
    End Sub

    ''' <summary>
    ''' A new dictionary with the default keys of an editor; configOldPriceName is read by the
    ''' change checks.
    ''' </summary>
    Public Sub InitLabelDefaults(ByRef values As Dictionary(Of String, String))
        ' The ByRef parameter is what lets the new dictionary reach the caller's field; with ByVal
        ' the field would keep its old object.
        values = New Dictionary(Of String, String)
        values.Add("configOldPriceName", String.Empty)
    End Sub

    Public Sub InitSecondaryDefaults(ByRef values As Dictionary(Of String, String))
        ' The profile editor starts from the same single seeded key.
        InitLabelDefaults(values)
    End Sub

    Public Sub ShowValueMap()
        ShowValues(_pathCache)
    End Sub

    Public Sub ShowSettings()
        ShowValues(_nameCache)
    End Sub

    Public Sub ShowProfile()
        ShowValues(_profileValues)
    End Sub

    ''' <summary>
    ''' Lists the entries of the editor chosen last, key and value, in the list view.
    ''' </summary>
    Private Sub ShowValues(ByVal values As Dictionary(Of String, String))
        ' Clearing first means the view shows one dictionary at a time. Rows follow the
        ' dictionary's enumeration order.
        _valuesView.Items.Clear()
        For Each entry As KeyValuePair(Of String, String) In values
            _valuesView.Items.Add(New ListViewItem(New String() {entry.Key, entry.Value}))
        Next
    End Sub

    ''' <summary>
    ''' An editor's buttons work only while something is chosen in it.
    ''' </summary>
    Public Sub UpdateControls()
        ' A SelectedIndex of -1 means nothing is chosen. The four value-map buttons follow
        ' _comboList, and the two save buttons follow their own combo boxes.
        Dim hasEntry As Boolean = _comboList.SelectedIndex >= 0
        _saveValueMapButton.Enabled = hasEntry
        _deleteItemButton.Enabled = hasEntry
        _removeAllButton.Enabled = hasEntry
        _deleteBackupButton.Enabled = hasEntry
        _saveSettingsButton.Enabled = _comboCategoryTarget.SelectedIndex >= 0
        _saveProfileButton.Enabled = _profileCombo.SelectedIndex >= 0
    End Sub

    ''' <summary>
    ''' The list view takes the width of its page and the height left below the main tabs.
    ''' </summary>
    Public Sub ExpandListView()
        Dim page As Control = _valuesView.Parent
        ' The width keeps the left margin on the right as well, and the height stops 6 pixels
        ' above the page bottom. A page of 800 by 500 with the view at left 8, top 40 gives 784 by
        ' 454.
        _valuesView.Size = New Size(page.ClientSize.Width - 2 * _valuesView.Left, page.ClientSize.Height - _valuesView.Top - 6)
    End Sub

    Public Sub DesignListView()
        _valuesView.View = View.Details
        _valuesView.FullRowSelect = True
        _valuesView.GridLines = True
        _valuesView.Columns.Clear()
        ' Key gets a third of the client width by integer division, and Value gets the rest less
        ' 4; at 600 wide that is 200 and 396.
        _valuesView.Columns.Add("Key", _valuesView.ClientSize.Width \ 3)
        _valuesView.Columns.Add("Value", _valuesView.ClientSize.Width - _valuesView.ClientSize.Width \ 3 - 4)
    End Sub

    Public Sub ActivateForm()
        Me.Enabled = True
        Me.Activate()
    End Sub

    ''' <summary>
    ''' _choosing is set while LeaveChoice changes SelectedIndex itself. That raises
    ''' SelectedIndexChanged, and a nested call returns False at once, so its handler neither loads
    ''' nor records anything. _lastChoices holds each combo box's last accepted index.
    ''' </summary>
    Private _choosing As Boolean
    Private _lastChoices As New Dictionary(Of ComboBox, Integer)

    ''' <summary>
    ''' True when the combo box may move to its new choice: with an old choice, confirm runs while
    ''' the box still shows it, and a refusal keeps it.
    ''' </summary>
    Private Function LeaveChoice(ByVal combo As ComboBox, ByVal confirm As Func(Of Boolean)) As Boolean
        If _choosing Then Return False
        Dim chosen As Integer = combo.SelectedIndex
        Dim previous As Integer
        ' A box not seen before has no previous choice (-1), so its first choice is taken without
        ' confirm.
        If Not _lastChoices.TryGetValue(combo, previous) Then previous = -1
        ' The previous index must still exist; if the items shrank below it, the new choice is
        ' taken unchecked. Example: previous 2, user picks 5. The box goes back to 2 and confirm
        ' runs. True moves it to 5, records 5 and returns True; False leaves it on 2 with 2 still
        ' recorded.
        If chosen >= 0 And previous >= 0 And previous < combo.Items.Count Then
            _choosing = True
            combo.SelectedIndex = previous
            Dim leave As Boolean = confirm()
            If leave Then combo.SelectedIndex = chosen
            _choosing = False
            If Not leave Then Return False
        End If
        ' A cleared box (chosen -1) is recorded as -1 and returns False, so nothing is loaded.
        _lastChoices(combo) = chosen
        Return chosen >= 0
    End Function

    Public Sub OnValueMapChosen(ByVal sender As Object, ByVal e As EventArgs)
        ' Loading happens only when the move is allowed. The buttons update either way, since the
        ' selection may have changed or been cleared.
        If LeaveChoice(_comboList, AddressOf ConfirmNameChange) Then
            LoadValueMap(_comboList.Text)
            ShowValueMap()
        End If
        UpdateControls()
    End Sub

    Public Sub OnSettingsChosen(ByVal sender As Object, ByVal e As EventArgs)
        If LeaveChoice(_comboCategoryTarget, AddressOf ConfirmSettingsChange) Then
            LoadSettings(_comboCategoryTarget.Text)
            ShowSettings()
        End If
        UpdateControls()
    End Sub

    Public Sub OnProfileChosen(ByVal sender As Object, ByVal e As EventArgs)
        If LeaveChoice(_profileCombo, AddressOf ConfirmProfileChange) Then
            LoadProfile(_profileCombo.Text)
            ShowProfile()
        End If
        UpdateControls()
    End Sub

    Public Sub OnSaveValueMapClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Stores _pathCache under the chosen section; no grid is touched on this path.
        SaveSettings(_comboList.Text)
    End Sub

    Public Sub OnDeleteItemClick(ByVal sender As Object, ByVal e As EventArgs)
        DeleteItem(_comboList.Text)
    End Sub

    Public Sub OnRemoveAllClick(ByVal sender As Object, ByVal e As EventArgs)
        RemoveAllBy(_comboList.Text)
    End Sub

    Public Sub OnDeleteBackupClick(ByVal sender As Object, ByVal e As EventArgs)
        DeleteBackup(_comboList.Text)
    End Sub

    Public Sub OnSaveSettingsClick(ByVal sender As Object, ByVal e As EventArgs)
        ' The default actions are written into the grid first, then _nameCache is stored under the
        ' chosen section.
        FillPrimaryStatus()
        SaveEntries(_comboCategoryTarget.Text, _nameCache)
    End Sub

    Public Sub OnSaveProfileClick(ByVal sender As Object, ByVal e As EventArgs)
        FillSecondaryStatus()
        ' Same order for the profile editor: _dataGrid is filled, then _profileValues is stored.
        SaveProfileEntries(_profileCombo.Text, _profileValues)
    End Sub

    ''' <summary>
    ''' Puts the advanced and diagnostics pages back, or takes them out again.
    ''' </summary>
    Public Sub OnExtraTabsClick(ByVal sender As Object, ByVal e As EventArgs)
        ' _extraTabsVisible must match the real state. It flips only after the change, and Add
        ' appends, so the two pages return after the others.
        If _extraTabsVisible Then
            _detailTabs.TabPages.Remove(_advancedTab)
            _detailTabs.TabPages.Remove(_diagnosticsTab)
        Else
            _detailTabs.TabPages.Add(_advancedTab)
            _detailTabs.TabPages.Add(_diagnosticsTab)
        End If
        _extraTabsVisible = Not _extraTabsVisible
    End Sub

    Public Sub OnWatchClick(ByVal sender As Object, ByVal e As EventArgs)
        ' The path is a plain concatenation of _currentPath and a resource string, with no
        ' separator added. The same text goes to the watch form as both database path and status.
        ' The form is shown modeless and is not disposed here.
        Dim watchedFile As String = _currentPath & ResourceStrings.GetString(642349181)
        Dim watch As New DatabaseWatchForm
        watch.SetDatabasePath(watchedFile)
        watch.SetStatus(watchedFile)
        watch.Show()
    End Sub

    Public Sub OnAboutClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Using disposes the form once the modal dialog closes.
        Using about As New AboutForm
            about.ShowVersionInfo(String.Empty)
            about.ShowDialog()
        End Using
    End Sub

End Class
