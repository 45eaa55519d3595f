Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Threading
Imports System.Reflection
Imports System.Timers
Imports System.Data.SQLite

Partial Public Class MainForm
Inherits System.Windows.Forms.Form


    ' Controls
    Private _clockLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' Each timer is created in OnFormLoad with SynchronizingObject set to the form, so its Elapsed
    ''' handler is marshaled onto the UI thread and may touch controls directly.
    ''' </summary>
    Private _clockTimer As System.Timers.Timer
    Private _firstHourlyTimer As System.Timers.Timer
    Private _secondHourlyTimer As System.Timers.Timer
    Private _pollTimer As System.Timers.Timer
    ''' <summary>
    ''' A worker thread field is replaced only after its thread has Stopped, and Start is called
    ''' only while it is Unstarted, so each field never starts a second thread while its previous
    ''' one is still alive.
    ''' </summary>
    Private _syncThread As Thread
    Private _alertThread As Thread
    Private _reportThread As Thread
    ''' <summary>
    ''' Date.MinValue means no alert is scheduled, and OnClockTick skips the alert check while the
    ''' field holds it; RefreshGrid and RunAlertCheck set it from GetLastSyncDate.
    ''' </summary>
    Private _nextAlertTime As Date
    ''' <summary>
    ''' Holds the time of the previous clock tick, which the next tick compares with Now to detect a
    ''' jump in time.
    ''' </summary>
    Private _lastUpdate As Date

    ''' <summary>
    ''' Binds to the native shell32 export, which is why the body is empty; it reports whether the
    ''' current process runs with administrator rights.
    ''' </summary>
    <DllImport("shell32.dll", EntryPoint:="IsUserAnAdmin")>
    Public Shared Function IsUserAnAdmin() As Boolean
    End Function

#Region "PublicFunctions"

    ''' <summary>
    ''' Args is expected to hold exactly two elements: Args(0) is compared with a resource flag and
    ''' Args(1) is a folder. Any other length does nothing and returns True. The result is False
    ''' only after a message box has reported a failure. Exceptions other than the two caught types,
    ''' such as an IO error from CopyTo, propagate to the caller.
    ''' </summary>
    Public Function LaunchElevated(ByVal Act As String, ByVal Setting As String, ByVal Args As String()) As Boolean

        Dim status As Boolean = True
        Dim updateProcess As Process
        Dim sourceFile As FileInfo
        Dim installProcess As Process
        Dim elevatedProcess As Process
        Dim index As Integer
        Dim arguments As String

        Try

            ' Maps one Act value onto the other, so that both are handled by the same check below.
            If Act = ResourceStrings.ReadResourceString(-511267461) Then
                Act = ResourceStrings.ReadResourceString(-511257249)
            End If


            ' _dataFolder is built lazily from the common application data folder plus a subfolder
            ' name read from resources, and it ends with a separator so that file names can be
            ' appended directly.
            If _dataFolder = String.Empty Then
                _dataFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & Path.DirectorySeparatorChar & ResourceStrings.ReadResourceString(-511278225) & Path.DirectorySeparatorChar
                If Mid(_dataFolder, Len(_dataFolder), 1) <> Path.DirectorySeparatorChar Then _dataFolder = _dataFolder & Path.DirectorySeparatorChar
            End If


            ' Mid is 1-based, so taking LastIndexOf + 1 characters keeps the trailing separator.
            ' Example: for C:\App\x.exe, LastIndexOf returns 6, and Mid(…, 1, 7) yields C:\App\.
            If _appDirectory = String.Empty Then
                _appDirectory = Assembly.GetExecutingAssembly.Location
                _appDirectory = Mid(_appDirectory, 1, _appDirectory.LastIndexOf(Path.DirectorySeparatorChar) + 1)
            End If


            If Act = ResourceStrings.ReadResourceString(-511257249) Then


                ' Both branches start the same executable from _appDirectory. The first branch
                ' copies that executable in from a subfolder of Args(1) before starting it.
                Select Case Setting

                    Case ResourceStrings.ReadResourceString(-511266920)

                        If UBound(Args, 1) = 1 Then
                            ' The separator is appended so that the subfolder name can follow
                            ' directly. Because arrays are reference types, this change is written
                            ' back into the caller's array.
                            If Mid(Args(1), Len(Args(1)), 1) <> Path.DirectorySeparatorChar Then Args(1) = Args(1) & Path.DirectorySeparatorChar

                            ' When the subfolder is missing, the UnauthorizedAccessException
                            ' thrown below sends control to the relaunch handler in the Catch.
                            If Directory.Exists(Args(1) & ResourceStrings.ReadResourceString(-511267799)) Then
                                sourceFile = New FileInfo(Args(1) & ResourceStrings.ReadResourceString(-511267799) & Path.DirectorySeparatorChar & ResourceStrings.ReadResourceString(-511274455))
                                ' Passing True lets CopyTo overwrite an existing copy. Missing
                                ' write rights in _appDirectory raise UnauthorizedAccessException,
                                ' which also leads to the relaunch handler.
                                sourceFile.CopyTo(_appDirectory & ResourceStrings.ReadResourceString(-511274455), True)

                                updateProcess = New Process
                                ' A non-administrator whose Args(0) matches the flag gets the
                                ' process started through the shell with the verb read from
                                ' resources. In every other case the process starts directly.
                                If Not IsUserAnAdmin() And Args(0) = ResourceStrings.ReadResourceString(-511272908) Then
                                    updateProcess.StartInfo.UseShellExecute = True
                                    updateProcess.StartInfo.Verb = ResourceStrings.ReadResourceString(-511257245)
                                End If
                                updateProcess.StartInfo.FileName = _appDirectory & ResourceStrings.ReadResourceString(-511274455)
                                ' An Args(1) that contains the separator string is wrapped between
                                ' two other resource strings; otherwise it is appended after the
                                ' separator. The same rule builds every argument list in this
                                ' function.
                                If InStr(Args(1), ResourceStrings.ReadResourceString(-511265482)) > 0 Then
                                    updateProcess.StartInfo.Arguments = ResourceStrings.ReadResourceString(-511257217) & Args(0) & ResourceStrings.ReadResourceString(-511257342) & Args(1) & ResourceStrings.ReadResourceString(-511276756)
                                Else
                                    updateProcess.StartInfo.Arguments = ResourceStrings.ReadResourceString(-511257217) & Args(0) & ResourceStrings.ReadResourceString(-511265482) & Args(1)
                                End If
                                ' When Process.Start fails at the system level it raises
                                ' Win32Exception, which the last Catch turns into a message box
                                ' and a False result.
                                updateProcess.Start()
                            Else
                                Throw New UnauthorizedAccessException(ResourceStrings.ReadResourceString(-511257317))
                            End If
                        End If

                    ' The second setting starts the executable already present in _appDirectory,
                    ' without copying anything first.
                    Case ResourceStrings.ReadResourceString(-511267570)

                        If UBound(Args, 1) = 1 Then
                            If Mid(Args(1), Len(Args(1)), 1) <> Path.DirectorySeparatorChar Then Args(1) = Args(1) & Path.DirectorySeparatorChar

                            installProcess = New Process
                            If Not IsUserAnAdmin() And Args(0) = ResourceStrings.ReadResourceString(-511272908) Then
                                installProcess.StartInfo.UseShellExecute = True
                                installProcess.StartInfo.Verb = ResourceStrings.ReadResourceString(-511257245)
                            End If
                            installProcess.StartInfo.FileName = _appDirectory & ResourceStrings.ReadResourceString(-511274455)
                            If InStr(Args(1), ResourceStrings.ReadResourceString(-511265482)) > 0 Then
                                installProcess.StartInfo.Arguments = ResourceStrings.ReadResourceString(-511257217) & Args(0) & ResourceStrings.ReadResourceString(-511257342) & Args(1) & ResourceStrings.ReadResourceString(-511276756)
                            Else
                                installProcess.StartInfo.Arguments = ResourceStrings.ReadResourceString(-511257217) & Args(0) & ResourceStrings.ReadResourceString(-511265482) & Args(1)
                            End If
                            installProcess.Start()
                        End If

                End Select

            End If


        Catch ex As UnauthorizedAccessException
            ' The application relaunches its own assembly through the shell verb. It passes a
            ' resource prefix and Setting, followed by every element of Args encoded with the same
            ' wrapping rule used above.
            If Not IsUserAnAdmin() Then
                elevatedProcess = New Process
                arguments = ResourceStrings.ReadResourceString(-511257291) & Setting

                ' Example: with Args = {x, y z}, where y z contains the separator string, x is
                ' appended after the separator and y z is wrapped between the two wrapper strings.
                For index = 0 To UBound(Args, 1)
                    If InStr(Args(index), ResourceStrings.ReadResourceString(-511265482)) > 0 Then
                        arguments = arguments & ResourceStrings.ReadResourceString(-511257342) & Args(index) & ResourceStrings.ReadResourceString(-511276756)
                    Else
                        arguments = arguments & ResourceStrings.ReadResourceString(-511265482) & Args(index)
                    End If
                Next

                ' Elevate Process
                Try
                    elevatedProcess.StartInfo.UseShellExecute = True
                    elevatedProcess.StartInfo.Verb = ResourceStrings.ReadResourceString(-511257245)
                    elevatedProcess.StartInfo.FileName = Assembly.GetExecutingAssembly.Location
                    elevatedProcess.StartInfo.Arguments = arguments
                    elevatedProcess.Start()

                Catch ex2 As Exception
                    MsgBox(ex2.Message, MsgBoxStyle.Exclamation, ResourceStrings.ReadResourceString(-511257382))
                    status = False

                End Try

            ElseIf IsUserAnAdmin() Then
                MsgBox(ResourceStrings.ReadResourceString(-511257348), MsgBoxStyle.Exclamation, ResourceStrings.ReadResourceString(-511257412))
                status = False
            End If


        Catch ex As Win32Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, ResourceStrings.ReadResourceString(-511257382))
            status = False

        End Try

        Return status

    End Function


#End Region


    ''' <summary>
    ''' RecordExists decides the direction. A missing record runs the first command (isCheckIn) and
    ''' an existing one runs the second. Each command runs under the writer lock, and then the grid
    ''' and status label are updated. Any exception in the Try zeroes affectedRows, so the status
    ''' falls through to a failure message.
    ''' </summary>
    Public Sub RefreshGrid()

        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511257512), True)

        Dim isCheckIn As Boolean
        Dim row, matchedRow As DataGridViewRow
        Dim recordId As String
        Dim lockAcquired As Boolean
        Dim affectedRows As Integer
        Dim command As SQLiteCommand
        Dim connection As New SQLiteConnection
        recordId = String.Empty
        Dim newRow As DataRow
        Dim table As DataTable

        Try
            ' An empty id runs no command, which leaves affectedRows at 0 and selects the no-id
            ' status message at the end.
            recordId = FindCachedValue()
            affectedRows = 0
            lockAcquired = False
            isCheckIn = True

            If recordId <> String.Empty Then
                If RecordExists(recordId) Then
                    isCheckIn = False
                Else
                    isCheckIn = True
                End If
            End If

            ' The connection is opened even when the id is empty, and it is closed on both the
            ' success path and the exception path.
            connection.ConnectionString = _connectionString
            connection.Open()
            command = connection.CreateCommand

            If recordId <> String.Empty Then
                If isCheckIn Then
                    command.CommandText = ResourceStrings.ReadResourceString(-511257477)
                    command.Parameters.Clear()
                    command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511263388), recordId)

                    lockAcquired = False
                    Try
                        ' AcquireWriterLock waits up to _writeTimeout and throws when that time
                        ' runs out. The AppException thrown here is caught by the outer Catch,
                        ' which leaves affectedRows at 0.
                        _dataLock.AcquireWriterLock(_writeTimeout)
                        lockAcquired = True
                    Catch ex As Exception
                        Throw New AppException(ResourceStrings.ReadResourceString(-511256611))
                    End Try

                    If lockAcquired Then
                        Try
                            affectedRows = command.ExecuteNonQuery
                        Catch ex As SQLiteException
                            WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511256702) & ex.Message, True)
                            Throw New ApplicationException(ResourceStrings.ReadResourceString(-511256644) & ex.Message)
                        Finally
                            Try
                                _dataLock.ReleaseWriterLock()
                            Catch ex As Exception
                            End Try
                        End Try
                    End If

                    command.Dispose()

                    ' When this setting matches, the grid keeps every record and only the column 3
                    ' flag of the matching rows is set. Otherwise a row is appended to the bound
                    ' DataTable, with columns 1 and 2 taken from ReadSetting and column 3 set to
                    ' True.
                    If GetSetting(ResourceStrings.ReadResourceString(-511271986), -1) = ResourceStrings.ReadResourceString(-511272908) Then
                        For Each row In _dataGrid.Rows
                            ' Every row whose id matches is marked, not only the first one.
                            If row.Cells(0).Value = recordId Then row.Cells(3).Value = True
                        Next
                    Else
                        ' DataSource must be a DataTable. Otherwise CType throws, and the outer
                        ' Catch reports a failure even though the command has already run.
                        table = CType(_dataGrid.DataSource, DataTable)
                        newRow = table.NewRow
                        newRow(0) = recordId
                        newRow(1) = ReadSetting(recordId, 1)
                        newRow(2) = ReadSetting(recordId, 2)
                        newRow(3) = True
                        table.Rows.Add(newRow)
                    End If

                Else
                    command.CommandText = ResourceStrings.ReadResourceString(-511256741)
                    command.Parameters.Clear()
                    command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511263388), recordId)

                    lockAcquired = False
                    Try
                        _dataLock.AcquireWriterLock(_writeTimeout)
                        lockAcquired = True
                    Catch ex As Exception
                        Throw New AppException(ResourceStrings.ReadResourceString(-511256778))
                    End Try

                    If lockAcquired Then
                        Try
                            affectedRows = command.ExecuteNonQuery
                        Catch ex As SQLiteException
                            WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511256836) & ex.Message, True)
                            Throw New ApplicationException(ResourceStrings.ReadResourceString(-511256937) & ex.Message)
                        Finally
                            Try
                                _dataLock.ReleaseWriterLock()
                            Catch ex As Exception
                            End Try
                        End Try
                    End If

                    command.Dispose()

                    ' When several rows match, the loop keeps the last one. When none match, the
                    ' grid is left unchanged.
                    matchedRow = Nothing
                    For Each row In _dataGrid.Rows
                        If row.Cells(0).Value = recordId Then matchedRow = row
                    Next

                    If matchedRow IsNot Nothing Then
                        ' The same setting as above decides whether the flag is cleared in place
                        ' or the row is removed.
                        If GetSetting(ResourceStrings.ReadResourceString(-511271986), -1) = ResourceStrings.ReadResourceString(-511272908) Then
                            matchedRow.Cells(3).Value = False
                        Else
                            _dataGrid.Rows.Remove(matchedRow)
                        End If
                    End If
                End If
            End If

            connection.Close()

        Catch ex As Exception
            affectedRows = 0
            connection.Close()

        End Try

        ' The input box is cleared whether or not the action succeeded.
        _inputBox.Text = String.Empty

        ' Zero rows with an id logs the failed action together with ReadSetting(recordId, 3). Zero
        ' rows without an id shows a separate status. A success shows the current time in a
        ' resource format, prefixed with ReadSetting(recordId, 3) when the second setting matches.
        If affectedRows = 0 Then
            If recordId <> String.Empty Then
                If isCheckIn Then
                    WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511256905) & ReadSetting(recordId, 3), True)
                Else
                    WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511257008) & ReadSetting(recordId, 3), True)
                End If
                _statusLabel.Text = ResourceStrings.ReadResourceString(-511256966)
            Else
                _statusLabel.Text = ResourceStrings.ReadResourceString(-511257069)
            End If
        Else
            If GetSetting(ResourceStrings.ReadResourceString(-511257025), -1) = ResourceStrings.ReadResourceString(-511272908) Then
                If isCheckIn Then
                    _statusLabel.Text = ReadSetting(recordId, 3) & ResourceStrings.ReadResourceString(-511258170) & Now.ToString(ResourceStrings.ReadResourceString(-511258119))
                Else
                    _statusLabel.Text = ReadSetting(recordId, 3) & ResourceStrings.ReadResourceString(-511258232) & Now.ToString(ResourceStrings.ReadResourceString(-511258119))
                End If
            Else
                If isCheckIn Then
                    _statusLabel.Text = ResourceStrings.ReadResourceString(-511258196) & Now.ToString(ResourceStrings.ReadResourceString(-511258119))
                Else
                    _statusLabel.Text = ResourceStrings.ReadResourceString(-511258290) & Now.ToString(ResourceStrings.ReadResourceString(-511258119))
                End If
            End If
        End If

        ' Each refresh reschedules the next alert from GetLastSyncDate, and OnClockTick watches
        ' that time.
        _nextAlertTime = GetLastSyncDate()

        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511258271), True)

    End Sub


    Public Sub OnRefreshClick(ByVal sender As Object, ByVal e As System.EventArgs)

        RefreshGrid()

    End Sub


    ''' <summary>
    ''' Resetting _failureCount restarts the clock tick's countdown for clearing stale text. The
    ''' button caption then shows one text when RecordExists is true, and the other when it is false
    ''' or the id is empty.
    ''' </summary>
    Public Sub OnSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511258365), True)

        _failureCount = 0

        Try
            Dim recordId As String = FindCachedValue()

            If recordId <> String.Empty Then
                If GetSetting(ResourceStrings.ReadResourceString(-511257025), -1) = ResourceStrings.ReadResourceString(-511272908) Then _statusLabel.Text = ReadSetting(recordId, 3)

                If RecordExists(recordId) Then
                    _actionButton.Text = ResourceStrings.ReadResourceString(-511258312)
                Else
                    _actionButton.Text = ResourceStrings.ReadResourceString(-511277301)
                End If
            Else
                _statusLabel.Text = String.Empty
                _actionButton.Text = ResourceStrings.ReadResourceString(-511277301)
            End If

        Catch ex As Exception
            _statusLabel.Text = String.Empty

        End Try

        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511258424), True)

    End Sub


    Public Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs)

        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511258388), True)

        ' ExitIfAlreadyRunning is called before any timer exists. Timers are created only after
        ' RunStartupChecks succeeds; on failure the message is logged and shown, and _keepRunning
        ' is cleared before Close.
        ExitIfAlreadyRunning()

        If RunStartupChecks() Then

            _clockTimer = New System.Timers.Timer
            ' The clock ticks every second and the poll every ten seconds. Both handlers run on
            ' the UI thread through SynchronizingObject.
            _clockTimer.Interval = 1000
            _clockTimer.SynchronizingObject = Me
            AddHandler _clockTimer.Elapsed, AddressOf OnClockTick
            _clockTimer.Enabled = True

            _pollTimer = New System.Timers.Timer
            _pollTimer.Interval = 10000
            _pollTimer.SynchronizingObject = Me
            AddHandler _pollTimer.Elapsed, AddressOf OnPollTick
            _pollTimer.Enabled = True

            _firstHourlyTimer = New System.Timers.Timer
            ' The setting is in seconds with a default of 3600, and Int drops any fraction before
            ' the value is converted to milliseconds. Example: 1800 gives 1,800,000 ms. A value of
            ' zero or less makes the Interval setter throw.
            _firstHourlyTimer.Interval = Int(GetSetting(ResourceStrings.ReadResourceString(-511258485), 3600)) * 1000
            _firstHourlyTimer.SynchronizingObject = Me
            AddHandler _firstHourlyTimer.Elapsed, AddressOf OnFirstHourlyTick
            _firstHourlyTimer.Enabled = True

            _secondHourlyTimer = New System.Timers.Timer
            _secondHourlyTimer.Interval = Int(GetSetting(ResourceStrings.ReadResourceString(-511258453), 3600)) * 1000
            _secondHourlyTimer.SynchronizingObject = Me
            AddHandler _secondHourlyTimer.Elapsed, AddressOf OnSecondHourlyTick
            _secondHourlyTimer.Enabled = True

            FocusInput()

        Else
            WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511258549), True)
            MsgBox(ResourceStrings.ReadResourceString(-511258549), MsgBoxStyle.OkOnly)
            _keepRunning = False
            Close()
        End If

        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511258618), True)

    End Sub


    ''' <summary>
    ''' The checks run in order: clock jump, one-time grid reload, due alert, due sync, stale text.
    ''' The tick time is recorded last.
    ''' </summary>
    Public Sub OnClockTick(ByVal sender As Object, ByVal e As ElapsedEventArgs)

        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511258588), True)

        Dim secondsElapsed As Long

        ' The label is set at the end of each tick. While it is empty, _lastUpdate holds no
        ' earlier tick time from this handler, so the jump check is skipped.
        If _clockLabel.Text <> String.Empty Then
            secondsElapsed = DateDiff(DateInterval.Second, _lastUpdate, Now)

            ' Ticks are a second apart, so a gap outside the range from -20 to 180 seconds means
            ' the clock moved or the ticks stalled. Example: a last tick at 10:00:00 and Now at
            ' 10:05:00 gives 300, and Now at 09:59:30 gives -30; both values trigger the check.
            If secondsElapsed < -20 Or secondsElapsed > 180 Then
                ' The dialog opens only if it is not already visible and its message setting is
                ' non-empty. ShowDialog blocks this handler, and Exit Sub then skips the rest of
                ' the tick, which leaves _lastUpdate unchanged.
                If Not My.Forms.TimeAlertForm.Visible Then
                    If GetSetting(ResourceStrings.ReadResourceString(-511257636), -1) <> String.Empty Then
                        WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511257620) & _lastUpdate.ToString & ResourceStrings.ReadResourceString(-511257722) & Now.ToString & ResourceStrings.ReadResourceString(-511257711), True)

                        My.Forms.TimeAlertForm.SetMessage(GetSetting(ResourceStrings.ReadResourceString(-511257636), -1))

                        If GetSetting(ResourceStrings.ReadResourceString(-511254661), -1) = ResourceStrings.ReadResourceString(-511272908) Then
                            My.Forms.TimeAlertForm.TopMost = True
                        Else
                            My.Forms.TimeAlertForm.TopMost = False
                        End If

                        My.Forms.TimeAlertForm.ShowDialog()

                        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511257682), True)
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' The flag makes the next tick reload the grid once and then clear itself.
        If _checkInProgress Then
            _checkInProgress = False
            LoadGrid()
        End If

        If _clockLabel.Text <> String.Empty Then
            If GetSetting(ResourceStrings.ReadResourceString(-511256427), -1) = ResourceStrings.ReadResourceString(-511272908) Then
                ' MinValue means nothing is pending. Otherwise the alert thread starts once the
                ' difference from Now to _nextAlertTime reaches zero or below.
                If Date.Compare(_nextAlertTime, Date.MinValue) <> 0 Then
                    If DateDiff(DateInterval.Second, Now, _nextAlertTime) <= 0 Then

                        ' A thread that is still alive is left alone. The Unstarted check below
                        ' then prevents a second Start, which would throw ThreadStateException.
                        If _alertThread Is Nothing OrElse _alertThread.ThreadState = System.Threading.ThreadState.Stopped Then
                            _alertThread = Nothing
                            _alertThread = New Thread(AddressOf RunAlertCheck)
                            _alertThread.Name = ResourceStrings.ReadResourceString(-511257764)
                        End If

                        If _alertThread.ThreadState = System.Threading.ThreadState.Unstarted Then
                            ' Background threads do not keep the process alive after the form
                            ' closes.
                            _alertThread.IsBackground = True
                            _alertThread.Priority = ThreadPriority.BelowNormal
                            _alertThread.Start()
                        End If

                    End If
                End If
            End If
        End If

        ' Sync is due when _nextSyncTime is now or earlier. A MinValue _nextSyncTime is always
        ' due, and RunSync replaces it with today's date.
        secondsElapsed = DateDiff(DateInterval.Second, Now, _nextSyncTime)

        If secondsElapsed <= 0 Then

            If _syncThread Is Nothing OrElse _syncThread.ThreadState = System.Threading.ThreadState.Stopped Then
                _syncThread = Nothing
                _syncThread = New Thread(AddressOf RunSync)
                _syncThread.Name = ResourceStrings.ReadResourceString(-511257755)
            End If

            If _syncThread.ThreadState = System.Threading.ThreadState.Unstarted Then
                _syncThread.IsBackground = True
                _syncThread.Priority = ThreadPriority.BelowNormal
                _syncThread.Start()
            End If

        End If

        ' While either the input or the status holds text, _failureCount counts ticks. On the 61st
        ' tick both are cleared, and non-empty input is logged first. OnSelectionChanged also
        ' resets the count.
        If Not (_inputBox.Text = String.Empty) Or Not (_statusLabel.Text = String.Empty) Then
            _failureCount += 1

            If _failureCount > 60 Then
                If _inputBox.Text <> String.Empty Then
                    WriteLogEntry(ResourceStrings.ReadResourceString(-511272387), ResourceStrings.ReadResourceString(-511257854) & _inputBox.Text & ResourceStrings.ReadResourceString(-511257818), True)
                    _inputBox.Text = String.Empty
                End If

                _statusLabel.Text = String.Empty
                _failureCount = 0
            End If
        End If

        ' Recording the time last means the next tick's jump check measures from the end of this
        ' tick.
        _lastUpdate = Now
        _clockLabel.Text = _lastUpdate.ToString

        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511257890), True)

    End Sub


    ''' <summary>
    ''' Runs a sync round: the settings from the backup, then the import.
    ''' </summary>
    Public Sub OnFirstHourlyTick(ByVal sender As Object, ByVal e As ElapsedEventArgs)

        ' Re-enabling the timer restarts its countdown, so the next run comes a full interval
        ' after Synchronize and RunImport return. An exception in either call leaves the timer
        ' disabled.
        _firstHourlyTimer.Enabled = False
        Synchronize()
        RunImport()
        _firstHourlyTimer.Enabled = True

    End Sub


    ''' <summary>
    ''' Runs the retention purges of the main and the log database.
    ''' </summary>
    Public Sub OnSecondHourlyTick(ByVal sender As Object, ByVal e As ElapsedEventArgs)

        ' Uses the same disable-run-enable pattern as the first timer, so the purges never run
        ' twice within one interval.
        _secondHourlyTimer.Enabled = False
        PurgeExpiredRecords()
        PurgeExpiredFile()
        _secondHourlyTimer.Enabled = True

    End Sub


    ''' <summary>
    ''' Runs on the background sync thread: the scheduled export, then the copies of the main and
    ''' the log database in the backup folder. BackupFiles needs a start time to step from.
    ''' </summary>
    Public Sub RunSync()

        If _nextSyncTime = Date.MinValue Then _nextSyncTime = Date.Today
        BackupFiles()
        ' The main file is synced under _dataLock, the same lock RefreshGrid takes for its writes;
        ' the log file is synced under _logWriteLock.
        SyncFileToCache(ResourceStrings.ReadResourceString(-511278223), _dataLock)
        SyncFileToCache(ResourceStrings.ReadResourceString(-511273493), _logWriteLock)

    End Sub


    ''' <summary>
    ''' Runs on the background alert thread when the time from GetLastSyncDate has passed: a
    ''' notifying log entry, which the mail poll sends, then the next alert time. While no newer
    ''' time is due, no alert stays scheduled until the next check-in or check-out sets one.
    ''' </summary>
    Public Sub RunAlertCheck()

        ' The time is copied before the field is overwritten below, so the log entry names the
        ' time that was actually missed.
        Dim alertTime As Date = _nextAlertTime
        WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), "No check-in or check-out by " & alertTime.ToString, True)
        _nextAlertTime = GetLastSyncDate()
        ' Example: for an alert at 14:00, if GetLastSyncDate still returns 14:00 or earlier, the
        ' field becomes MinValue and OnClockTick stops starting this thread. A later result such
        ' as 15:00 schedules the next run.
        If _nextAlertTime <= alertTime Then _nextAlertTime = Date.MinValue

    End Sub


    Public Sub OnPollTick(ByVal sender As Object, ByVal e As ElapsedEventArgs)

        ' The poll timer stays disabled while QueueMessage runs, and re-enabling it restarts the
        ' ten-second count.
        _pollTimer.Enabled = False
        QueueMessage()
        _pollTimer.Enabled = True

    End Sub


    ''' <summary>
    ''' The report thread starts only when the log buffer exists and holds text, and it follows the
    ''' same reuse rules as the alert and sync threads.
    ''' </summary>
    Public Sub QueueMessage()

        If _logBuffer IsNot Nothing Then
            If _logBuffer.Length > 0 Then

                If _reportThread Is Nothing OrElse _reportThread.ThreadState = System.Threading.ThreadState.Stopped Then
                    _reportThread = Nothing
                    _reportThread = New Thread(AddressOf SendPendingMessage)
                    _reportThread.Name = ResourceStrings.ReadResourceString(-511257867)
                End If

                If _reportThread.ThreadState = System.Threading.ThreadState.Unstarted Then
                    _reportThread.IsBackground = True
                    _reportThread.Priority = ThreadPriority.BelowNormal
                    _reportThread.Start()
                End If

            End If
        End If

    End Sub


    Public Sub SendPendingMessage()

        Dim message As String
        Dim shouldSend As Boolean = False

        ' The text returned by ProcessLogBuffer(2, Nothing) decides whether anything is sent, and
        ' empty text sends nothing.
        message = ProcessLogBuffer(2, Nothing)

        ' When this setting matches, non-empty text still triggers the mail, but its body is
        ' emptied. Otherwise the text is sent as the body.
        If GetSetting(ResourceStrings.ReadResourceString(-511273803), -1) = ResourceStrings.ReadResourceString(-511273892) Then
            If message <> String.Empty Then
                shouldSend = True
                message = String.Empty
            End If
        Else
            If message <> String.Empty Then shouldSend = True
        End If

        ' The first argument is built from _currentUser placed between two resource strings.
        If shouldSend Then SendNotificationEmail(ResourceStrings.ReadResourceString(-511257958) & _currentUser & ResourceStrings.ReadResourceString(-511257931), message)

    End Sub


End Class
