' Keeps the main SQLite database in step with a password-protected backup database, and holds a
' few small form helpers. Synchronize first has PwdDatabaseFile and CanOpenDatabase check that the
' backup can be read. It then reads the backup's rows for _currentUser and writes them into the
' main database inside transactions, holding _dataLock's writer lock. After that it refreshes the
' form and the export files from the new settings. RecordExists and GetLastSyncDate read the main
' database under the same lock's reader side, so they wait, up to their timeouts, while a sync
' holds the writer lock. The type import of Process lets ExitIfAlreadyRunning call
' GetProcessesByName and GetCurrentProcess without qualification.
Imports System.Diagnostics.Process
Imports System.IO
Imports System.Threading
Imports System.Data.SQLite

Partial Public Class MainForm
    Inherits Form

#Region "Private Class Variables"

#End Region

#Region "Shared Sqlite Objects"

#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Synchronizes the settings between the backup database and the main database
    ''' </summary>
    ''' <returns>Zero means all queries were run successfully,
    '''          one means the database file could not be prepared, two means the update failed
    '''          and 10 means something went wrong</returns>
    ''' <remarks></remarks>
    Public Function Synchronize() As Integer
        ' Works in two phases under one writer lock. The first phase copies the backup's rows into
        ' the main database when the first column of the backup's first row differs from the local
        ' primaryCol setting, or when _forceSync is set. The second phase copies dependent rows
        ' for the three tracked settings when their values or lookups differ. Each phase commits
        ' its own transaction. A missing backup file and a writer-lock timeout both return 0. A
        ' rollback that fails in the outer handlers escapes as an ApplicationException.
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511261126), True)

        ' ErrorStatus starts at 0 and is only raised: 1 when the backup cannot be opened, 2 when
        ' the check-in update fails, and 10 for other failures. The AppException handler is the
        ' one place that sets it back to 0.
        Dim ErrorStatus As Integer
        Dim exportDir As String
        Dim backupFile As String

        Dim backupPrimaryCol As String

        ' Either phase can set this flag. It later decides whether check-ins are updated and stale
        ' export files are removed.
        Dim hasContentChanged As Boolean
        Dim updatedCount As Integer

        Dim builder As SQLiteConnectionStringBuilder

        Dim i As Integer

        ' Both connections exist from the start, so the outer Finally can close them even when an
        ' exception comes before either is opened.
        Dim mainConnection As SQLiteConnection = New SQLiteConnection()
        Dim mainCommand As SQLiteCommand = Nothing
        Dim backupConnection As SQLiteConnection = New SQLiteConnection()
        Dim backupCommand As SQLiteCommand = Nothing
        ' settingRows holds three settings rows of eight slots each. Slot 0 is the setting name, 1
        ' its kind, 2 its current value, 3 the value read from the backup, 4 a file name pattern,
        ' 5 a value looked up from slot 2, and 6 the value found in the backup for slot 3. Unset
        ' slots stay Nothing.
        Dim settingRows As String()() = New String(2)() {}
        WriteLogEntry(ResourceStrings.ReadResourceString(-511272387), ResourceStrings.ReadResourceString(-511262256), True)

        Dim transaction As SQLiteTransaction
        Dim transactionOpen As Boolean
        Dim reader As SQLiteDataReader

        Dim hasRows As Boolean
        Dim lockTaken As Boolean
        Dim correctValue As Boolean
        settingRows(0) = New String(7) {}
        settingRows(1) = New String(7) {}
        settingRows(2) = New String(7) {}
        hasContentChanged = False
        transactionOpen = False
        transaction = Nothing
        correctValue = True
        hasRows = True
        'initial value
        backupPrimaryCol = String.Empty
        ErrorStatus = 0
        Try
            ' Rows 1 and 2 share one kind in slot 1, and only that kind is later eligible for
            ' export-file deletion. Row 0 has another kind and an empty pattern.
            settingRows(0)(0) = ResourceStrings.ReadResourceString(-511267895)
            settingRows(0)(1) = ResourceStrings.ReadResourceString(-511277524)

            settingRows(0)(2) = GetSetting(settingRows(0)(0), -1)
            settingRows(0)(4) = String.Empty

            ' The file patterns for rows 1 and 2 are built from the value held before syncing.
            ' After a change, the pattern therefore still matches the files made for the old
            ' value, and those are the ones deleted.
            settingRows(1)(0) = ResourceStrings.ReadResourceString(-511259527)
            settingRows(1)(1) = ResourceStrings.ReadResourceString(-511278903)

            settingRows(1)(2) = GetSetting(settingRows(1)(0), -1)
            'File name pattern
            settingRows(1)(4) = _currentUser + ResourceStrings.ReadResourceString(-511258804) + LookupValue(settingRows(1)(2), ResourceStrings.ReadResourceString(-511278903), ResourceStrings.ReadResourceString(-511258664))

            settingRows(2)(0) = ResourceStrings.ReadResourceString(-511258950)
            settingRows(2)(1) = ResourceStrings.ReadResourceString(-511278903)

            settingRows(2)(2) = GetSetting(settingRows(2)(0), -1)
            'File name pattern
            settingRows(2)(4) = _currentUser + ResourceStrings.ReadResourceString(-511260196) + LookupValue(settingRows(2)(2), ResourceStrings.ReadResourceString(-511278903), ResourceStrings.ReadResourceString(-511258664))

            ' These three values are captured before any write so they can be compared afterwards.
            ' primaryCol is compared with the backup; indicatorCol and correspondingCol are
            ' compared with their new values to decide whether the grid reloads.
            Dim indicatorCol As String
            Dim correspondingCol As String
            Dim primaryCol As String
            indicatorCol = GetSetting(ResourceStrings.ReadResourceString(-511272914), -1)
            correspondingCol = GetSetting(ResourceStrings.ReadResourceString(-511271986), -1)
            primaryCol = GetSetting(ResourceStrings.ReadResourceString(-511276535), -1)


            'Backup database file.
            backupFile = _backupRoot + ResourceStrings.ReadResourceString(-511274013)

            ' When the backup file is absent nothing is synced and ErrorStatus stays 0; only a log
            ' entry marks the case.
            If (File.Exists(backupFile)) Then

                ' PwdDatabaseFile returns False when the file opens neither with nor without the
                ' password. That gives status 1 before either connection is opened.
                If PwdDatabaseFile() Then
                    'Construct database connections.
                    mainConnection.ConnectionString = _connectionString

                    builder = New SQLiteConnectionStringBuilder()
                    builder.DataSource = backupFile
                    ' FailIfMissing makes Open throw rather than create an empty database if the
                    ' file is gone when the connection opens.
                    builder.Password = ResourceStrings.ReadResourceString(-511273994)
                    builder.FailIfMissing = True
                    Dim connectionString = builder.ToString()


                    ' If the file has disappeared since the first check, the whole block is
                    ' skipped and the method returns 0 without the missing-file log entry.
                    If (File.Exists(backupFile)) Then

                        'Construct database connections.
                        backupConnection.ConnectionString = connectionString
                        ' Reads come from the backup through backupConnection. All writes go through
                        ' mainConnection, which uses _connectionString, and its transactions.
                        backupConnection.Open()
                        mainConnection.Open()
                        mainCommand = mainConnection.CreateCommand()


                        'Read second database for changed value.
                        backupCommand = backupConnection.CreateCommand()
                        backupCommand.CommandText = ResourceStrings.ReadResourceString(-511262217)
                        ' _currentUser is bound as a parameter, so this read and the full read
                        ' below see only rows for that user.
                        backupCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511262378), _currentUser)

                        Try

                            reader = backupCommand.ExecuteReader()

                            'Try to read first line.
                            reader.Read()

                            ' HasRows is tested after Read, so an empty result leaves
                            ' backupPrimaryCol as String.Empty. If primaryCol is non-empty, that
                            ' still counts as changed.
                            If reader.HasRows Then
                                ' The value is converted late to String. A DBNull here throws
                                ' InvalidCastException, which reaches the outer System.Exception
                                ' handler and gives status 10.
                                backupPrimaryCol = reader(0)
                            End If

                            reader.Close()
                        Catch ex As SQLiteException
                            WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511262344) & ex.Message, True)
                            Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511262422) & ex.Message)
                        End Try

                        'Compare values, if different then the content has changed.
                        If (backupPrimaryCol <> primaryCol) Then
                            hasContentChanged = True
                        End If

                        'Lock data synchronization between this process and user processes
                        updatedCount = 0
                        lockTaken = False
                        Try
                            ' The writer lock shuts out the readers in RecordExists and
                            ' GetLastSyncDate for the whole sync, including the UI refresh below.
                            ' A timeout is rethrown as AppException and ends the method with
                            ' status 0.
                            _dataLock.AcquireWriterLock(_writeTimeout)
                            lockTaken = True
                        Catch ex As Exception
                            Throw New AppException(ResourceStrings.ReadResourceString(-511271837))
                        End Try

                        If (lockTaken) Then
                            Try
                                ' When neither condition holds, hasRows and correctValue keep
                                ' their initial True. The success branch below is then taken with
                                ' no transaction to commit.
                                If (hasContentChanged Or _forceSync) Then

                                    ' The flag is cleared as soon as it is acted on, so one
                                    ' request forces one full copy.
                                    _forceSync = False
                                    WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511262526), True)
                                    'Open transaction
                                    transaction = mainConnection.BeginTransaction()
                                    transactionOpen = True

                                    ' This statement runs inside the new transaction before the
                                    ' copy. If a later step fails, it stays uncommitted together
                                    ' with the copied rows.
                                    mainCommand.CommandText = ResourceStrings.ReadResourceString(-511262587)
                                    mainCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511276272), False)
                                    Try
                                        mainCommand.ExecuteNonQuery()
                                    Catch ex As SQLiteException
                                        WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511262641) & ex.Message, True)
                                        Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511262618) & ex.Message)
                                    End Try

                                    mainCommand.CommandText = ResourceStrings.ReadResourceString(-511262718)
                                    backupCommand.CommandText = ResourceStrings.ReadResourceString(-511261816)
                                    backupCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511262378), _currentUser)

                                    Try
                                        reader = backupCommand.ExecuteReader()

                                        ' hasRows is reset only here. An empty full read of the
                                        ' backup therefore sends the sync to the failure branch
                                        ' with status 10, while a skipped read does not.
                                        hasRows = False

                                        While reader.Read()

                                            ' DoEvents lets the form process pending messages
                                            ' during a long copy, so event handlers can run while
                                            ' the writer lock and the transaction are held.
                                            Application.DoEvents()

                                            hasRows = True

                                            mainCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511276272), False)
                                            mainCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511276253), reader(0))
                                            mainCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511276345), reader(1))
                                            ' updatedCount adds up the row counts from
                                            ' ExecuteNonQuery. It only decides whether a log entry
                                            ' is written.
                                            updatedCount = updatedCount + mainCommand.ExecuteNonQuery()

                                            ' The backup value is kept in slot 3 of whichever
                                            ' tracked row has the same name. Names not tracked in
                                            ' settingRows are still written.
                                            For i = 0 To 2
                                                If settingRows(i)(0) = reader(0) Then
                                                    settingRows(i)(3) = reader(1)
                                                End If
                                            Next

                                            ' Only one setting is cross-checked. When it has a
                                            ' local value, a backup row with the same name but a
                                            ' different value sets correctValue False, and the
                                            ' whole phase-one copy is then rolled back. An empty
                                            ' local value turns the check off.
                                            If (GetSetting(ResourceStrings.ReadResourceString(-511271297), -1) <> String.Empty) Then
                                                If reader(0) = ResourceStrings.ReadResourceString(-511271297) Then
                                                    If GetSetting(ResourceStrings.ReadResourceString(-511271297), -1) <> reader(1) Then
                                                        correctValue = False
                                                    End If
                                                End If
                                            End If

                                        End While
                                        reader.Close()
                                    Catch ex As SQLiteException
                                        WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511261862) & ex.Message, True)
                                        Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511261835) & ex.Message)
                                    End Try

                                End If

                                ' Both flags must hold. Example: a forced sync whose backup read
                                ' returns no rows leaves hasRows False. That takes the Else
                                ' branch: status 10, rollback, a saved setting and disabled
                                ' controls.
                                If (correctValue And hasRows) Then
                                    If updatedCount > 0 Then
                                        WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511261931), True)
                                    End If

                                    ' Committing here ends the phase-one transaction. Phase two
                                    ' opens its own only if one of the tracked rows needs copying.
                                    If transactionOpen Then
                                        Try
                                            WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511262015), True)
                                            'Commit transaction
                                            transaction.Commit()
                                            transactionOpen = False
                                        Catch ex As SQLiteException
                                            WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511262070) & ex.Message, True)
                                            Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511262023) & ex.Message)
                                        End Try

                                    End If

                                    'Get rows from second database.

                                    updatedCount = 0
                                    ' updatedCount restarts so that the phase-two log entry
                                    ' reflects only rows copied in phase two.
                                    transactionOpen = False
                                    For i = 0 To 2
                                        ' Without a phase-one change, slot 3 takes the current
                                        ' value, so the dependent rows are still checked for the
                                        ' value in use. With a change, slot 3 holds the backup's
                                        ' value, or Nothing if the backup had no row of that name.
                                        ' VB string comparison treats Nothing as equal to
                                        ' String.Empty, so such a row is skipped below.
                                        If Not hasContentChanged Then
                                            settingRows(i)(3) = settingRows(i)(2)
                                        End If

                                        If settingRows(i)(3) <> String.Empty Then
                                            backupCommand = backupConnection.CreateCommand()
                                            ' A new command is created for each tracked row, so
                                            ' its parameters are only this row's value and kind.
                                            backupCommand.CommandText = ResourceStrings.ReadResourceString(-511262137)
                                            backupCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511261300), settingRows(i)(3))
                                            backupCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511261282), settingRows(i)(1))
                                            Try

                                                reader = backupCommand.ExecuteReader()

                                                reader.Read()

                                                If reader.HasRows Then

                                                    ' Slot 5 is what LookupValue gives for the current
                                                    ' value; slot 6 is what the backup holds for the
                                                    ' backup value. This catches differing dependent
                                                    ' data even when slots 2 and 3 are equal. When the
                                                    ' backup returns no row, both stay Nothing and
                                                    ' compare equal.
                                                    settingRows(i)(5) = LookupValue(settingRows(i)(2), settingRows(i)(1), ResourceStrings.ReadResourceString(-511276535))
                                                    settingRows(i)(6) = reader(0)
                                                End If

                                                reader.Close()
                                            Catch ex As SQLiteException
                                                WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511262344) & ex.Message, True)
                                                Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511255089) & ex.Message)
                                            End Try

                                        End If

                                    Next

                                    For i = 0 To 2
                                        If settingRows(i)(3) <> String.Empty Then
                                            ' Example: slot 2 "X" and slot 3 "Y" trigger a copy.
                                            ' Slots 2 and 3 both "X", with slots 5 and 6 equal,
                                            ' instead clear slot 3.
                                            If ((settingRows(i)(5) <> settingRows(i)(6)) Or
                                                (settingRows(i)(2) <> settingRows(i)(3)) Or _forceSync) Then

                                                ' Phase one clears _forceSync whenever it was set,
                                                ' so here it is True only if it was set again in
                                                ' between. Clearing it means it forces at most the
                                                ' first row that reaches this test.
                                                _forceSync = False
                                                hasContentChanged = True

                                                If Not transactionOpen Then
                                                    WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511255065), True)

                                                    'Open transaction
                                                    transaction = mainConnection.BeginTransaction()

                                                    transactionOpen = True
                                                End If

                                                ' The statement is bound to the backup value and
                                                ' kind in slot 3 and slot 1. The dependent rows for
                                                ' the same value and kind are then read from the
                                                ' backup and written into the main database, four
                                                ' columns per row, in the same transaction.
                                                mainCommand.CommandText = ResourceStrings.ReadResourceString(-511255121)
                                                mainCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511261300), settingRows(i)(3))
                                                mainCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511261282), settingRows(i)(1))

                                                Try
                                                    mainCommand.ExecuteNonQuery()

                                                Catch ex As SQLiteException
                                                    WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511262641) & ex.Message, True)
                                                    Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511255184) & ex.Message)
                                                End Try


                                                mainCommand.CommandText = ResourceStrings.ReadResourceString(-511255268)
                                                backupCommand.CommandText = ResourceStrings.ReadResourceString(-511255401)
                                                backupCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511261300), settingRows(i)(3))
                                                backupCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511261282), settingRows(i)(1))
                                                Try
                                                    reader = backupCommand.ExecuteReader()

                                                    While reader.Read()
                                                        Application.DoEvents()

                                                        mainCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511261300), reader(0))
                                                        mainCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511261282), reader(1))
                                                        mainCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511276253), reader(2))
                                                        mainCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511276345), reader(3))
                                                        updatedCount = updatedCount + mainCommand.ExecuteNonQuery()

                                                    End While
                                                    'Closing reader 
                                                    reader.Close()

                                                Catch ex As SQLiteException
                                                    WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511261862) & ex.Message, True)
                                                    Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511255510) & ex.Message)
                                                End Try

                                            Else
                                                ' Clearing slot 3 marks this row as unchanged, which
                                                ' keeps it out of the export-file deletion below.
                                                settingRows(i)(3) = String.Empty
                                            End If
                                        End If

                                    Next


                                    If updatedCount > 0 Then
                                        WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511254582), True)
                                    End If


                                    If transactionOpen Then
                                        Try
                                            WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511254545), True)
                                            transaction.Commit()
                                            transactionOpen = False
                                        Catch ex As SQLiteException
                                            WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511254616) & ex.Message, True)
                                            Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511254713) & ex.Message)
                                        End Try

                                    End If

                                    ' hasContentChanged is True here if either phase found a
                                    ' difference. A failed check-in update sets status 2, but the
                                    ' method goes on to remove stale export files.
                                    If hasContentChanged Then

                                        If Not UpdateArrivingCheckIn() Then
                                            ErrorStatus = 2
                                        End If

                                        ' The export directory sits under _backupRoot. If it does
                                        ' not exist, deletion is skipped without an error.
                                        exportDir = _backupRoot + ResourceStrings.ReadResourceString(-511267917) + Path.DirectorySeparatorChar

                                        If Directory.Exists(exportDir) Then

                                            For i = 0 To 2
                                                ' Only rows with a non-empty slot 3 and the kind
                                                ' shared by rows 1 and 2 qualify, and only when
                                                ' their values differed. Access denied on a delete
                                                ' raises UnauthorizedAccessException, handled below.
                                                ' Other IO errors from a delete reach the outer
                                                ' System.Exception handler.
                                                If (settingRows(i)(3) <> String.Empty) And (settingRows(i)(1) = ResourceStrings.ReadResourceString(-511278903)) Then
                                                    If ((settingRows(i)(5) <> settingRows(i)(6)) Or (settingRows(i)(2) <> settingRows(i)(3))) Then

                                                        Dim oldFiles As String() =
                                                                Directory.GetFiles(exportDir, settingRows(i)(4))

                                                        For Each oldFile As String In oldFiles
                                                            File.Delete(oldFile)
                                                        Next

                                                    End If

                                                End If

                                            Next

                                        End If

                                    End If

                                    ' TopMost follows a setting compared with the same value used
                                    ' by the other flag settings in this file. It is assigned only
                                    ' when it would change.
                                    If (GetSetting(ResourceStrings.ReadResourceString(-511254661), -1) = ResourceStrings.ReadResourceString(-511272908)) Then
                                        If (Not TopMost) Then TopMost = True
                                    Else
                                        If (TopMost) Then
                                            TopMost = False
                                        End If
                                    End If

                                    ' The grid reloads when either column setting is on and the
                                    ' grid is hidden, or when either setting now differs from the
                                    ' value captured before syncing.
                                    If (GetSetting(ResourceStrings.ReadResourceString(-511272914), -1) = ResourceStrings.ReadResourceString(-511272908) Or
                                        GetSetting(ResourceStrings.ReadResourceString(-511271986), -1) = ResourceStrings.ReadResourceString(-511272908)) Then
                                        If Not (_dataGrid.Visible) Or
                                           (indicatorCol <> GetSetting(ResourceStrings.ReadResourceString(-511272914), -1)) Or
                                           (correspondingCol <> GetSetting(ResourceStrings.ReadResourceString(-511271986), -1)) Then
                                            LoadGrid()
                                        End If

                                    End If

                                    ' ExportRange runs after every successful pass while its
                                    ' setting is on, even when nothing changed.
                                    If (GetSetting(ResourceStrings.ReadResourceString(-511254771), -1) = ResourceStrings.ReadResourceString(-511272908)) Then

                                        Me.ExportRange()
                                    End If

                                Else
                                    ' This branch discards any open copy, saves a setting through
                                    ' SaveSetting and disables controls. The two log entries
                                    ' record which check failed, and both can be written.
                                    ErrorStatus = 10
                                    If transactionOpen Then
                                        Try
                                            WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511254767), True)
                                            'Roll back transaction
                                            transaction.Rollback()
                                            transactionOpen = False
                                        Catch ex As SQLiteException
                                            WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511254820) & ex.Message, True)
                                            Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511254900) & ex.Message)
                                        End Try
                                    End If
                                    If (Not SaveSetting(False, ResourceStrings.ReadResourceString(-511271979), ResourceStrings.ReadResourceString(-511273892))) Then
                                        ErrorStatus = 10
                                    End If

                                    DisableControls()
                                    If Not correctValue Then
                                        WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511254879), True)
                                    End If

                                    If Not hasRows Then
                                        WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511254943), True)
                                    End If

                                End If


                            Catch ex As System.ApplicationException
                                ' A status already set, such as 2 from UpdateArrivingCheckIn, is
                                ' kept; otherwise it becomes 10.
                                If ErrorStatus = 0 Then
                                    ErrorStatus = 10
                                End If
                            Catch ex As System.UnauthorizedAccessException
                                ' Access denied, for example from File.Delete, shows a message and
                                ' leaves ErrorStatus as it was, so the method can still return 0.
                                MsgBox(ResourceStrings.ReadResourceString(-511266901),
                               MsgBoxStyle.Exclamation, ResourceStrings.ReadResourceString(-511272082))
                            Finally
                                'release lock
                                Try
                                    ' An ApplicationException from the steps above has already been
                                    ' logged where it was raised; a still-zero status becomes 10, and
                                    ' no open transaction is committed. The lock is released in its
                                    ' own Try so that a failure to release cannot replace that
                                    ' outcome.
                                    _dataLock.ReleaseWriterLock()
                                Catch ex As System.Exception
                                End Try
                            End Try
                        End If

                    End If
                Else
                    ErrorStatus = 1
                End If
            Else
                WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511255004), True)
            End If

        Catch ex As AppException
            ' The only AppException raised in this method is the writer-lock timeout, and it maps
            ' to status 0 rather than an error code.
            ErrorStatus = 0
            If transactionOpen Then
                Try
                    WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511254767), True)
                    'Roll back transaction
                    transaction.Rollback()
                Catch ex1 As SQLiteException
                    WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511254820) & ex1.Message, True)
                    ' This rethrow leaves Synchronize after the Finally block runs, so the caller
                    ' gets an exception instead of a status.
                    Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511254900) & ex1.Message)
                End Try
            End If

        Catch ex As System.Exception
            ' Other exceptions, including the ApplicationException from the first backup read
            ' before the lock is taken, keep a non-zero status and otherwise give 10.
            If ErrorStatus = 0 Then
                ErrorStatus = 10
            End If
            If transactionOpen Then
                Try
                    WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511254767), True)
                    'Roll back transaction
                    transaction.Rollback()
                Catch ex1 As SQLiteException
                    WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511254820) & ex1.Message, True)
                    Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511254900) & ex1.Message)
                End Try
            End If

        Finally
            ' Both connections are closed on every path. Closing mainConnection ends any
            ' transaction that was not committed.
            If backupCommand IsNot Nothing Then
                backupCommand.Dispose()
            End If
            backupConnection.Close()
            If mainCommand IsNot Nothing Then
                mainCommand.Dispose()
            End If
            mainConnection.Close()
        End Try

        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511256085), True)
        Return ErrorStatus
    End Function


    ''' <summary>
    ''' Makes sure the backup database opens with its password: when it only opens without one,
    ''' the password is set. False, without throwing, when it opens neither way.
    ''' </summary>
    Public Function PwdDatabaseFile() As Boolean
        ' The password is tried first, so a file that already has it needs only one open. The
        ' builder is then reused with only Password removed, which keeps FailIfMissing, so a file
        ' that has vanished fails both attempts.
        Dim builder As New SQLiteConnectionStringBuilder()
        builder.DataSource = _backupRoot + ResourceStrings.ReadResourceString(-511274013)
        builder.FailIfMissing = True
        builder.Password = ResourceStrings.ReadResourceString(-511273994)
        If CanOpenDatabase(builder.ToString(), False) Then Return True
        builder.Remove("Password")
        ' Example: a file that opens without a password but not with it gets the password set, and
        ' the method returns True. A file that opens neither way returns False, which Synchronize
        ' turns into status 1.
        Return CanOpenDatabase(builder.ToString(), True)
    End Function

    ''' <summary>
    ''' True when the database opens and its schema can be read; with setPassword the backup
    ''' password is then set on it.
    ''' </summary>
    Private Function CanOpenDatabase(ByVal connectionString As String, ByVal setPassword As Boolean) As Boolean
        ' Any exception, whether from Open, the schema query or ChangePassword, yields False, and
        ' Finally closes the connection either way. The COUNT query reads the schema, so a file
        ' this connection string cannot read fails here even if Open succeeded.
        Dim connection As New SQLiteConnection(connectionString)
        Try
            connection.Open()
            Dim command As SQLiteCommand = connection.CreateCommand()
            command.CommandText = "SELECT COUNT(*) FROM sqlite_master"
            command.ExecuteScalar()
            command.Dispose()
            ' ChangePassword runs on the connection opened without a password and sets the same
            ' backup password that PwdDatabaseFile and Synchronize use.
            If setPassword Then connection.ChangePassword(ResourceStrings.ReadResourceString(-511273994))
            Return True
        Catch ex As Exception
            Return False
        Finally
            connection.Close()
        End Try
    End Function


    ''' <summary>
    ''' Looks up the item in the database
    ''' </summary>
    ''' <returns>True if the item has an entry in the database</returns>
    ''' <remarks></remarks>
    Public Function RecordExists(ByVal recordId As String) As Boolean
        ' The connection opens before the reader lock is taken. A lock timeout closes it and
        ' throws AppException to the caller. A SQLiteException during the read is logged and gives
        ' False. HasRows is tested after Read, so any returned row counts as the record existing.
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511256192), True)

        Dim exists As Boolean
        Dim connection As SQLiteConnection = New SQLiteConnection()

        exists = False
        connection.ConnectionString = _connectionString
        connection.Open()
        Dim command As SQLiteCommand = connection.CreateCommand()
        command.CommandText = ResourceStrings.ReadResourceString(-511256158)
        command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511263388), recordId)

        Dim reader As SQLiteDataReader
        Dim lockTaken As Boolean
        lockTaken = False
        Try
            _dataLock.AcquireReaderLock(_readTimeout)
            lockTaken = True
        Catch ex As Exception
            connection.Close()
            Throw New AppException(ResourceStrings.ReadResourceString(-511256202))
        End Try

        If lockTaken Then
            Try
                reader = command.ExecuteReader()
                reader.Read()

                If reader.HasRows Then
                    exists = True
                Else
                    exists = False
                End If

                reader.Close()

            Catch ex As SQLiteException
                WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511256284) & ex.Message, True)

                exists = False
            Finally
                command.Dispose()
                connection.Close()
                Try
                    ' The command and connection are closed before the lock is released. The
                    ' release has its own Try so that a failure there cannot replace the result.
                    _dataLock.ReleaseReaderLock()
                Catch ex As Exception

                End Try
            End Try

        End If
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511256355), True)
        Return exists
    End Function

    ''' <summary>
    ''' Returns DateTime's default value when its enabling setting is off, or on any exception,
    ''' including a lock timeout or a non-numeric count setting. With a positive count setting, the
    ''' date comes from the first column of a query bound to that count. Otherwise it is today's
    ''' date, joined with a fixed suffix and parsed back. It moves one day later when the query's
    ''' first value is not numeric.
    ''' </summary>
    Public Function GetLastSyncDate() As DateTime
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511256322), True)

        Dim result As DateTime = Nothing

        Dim sql As String

        Try
            If GetSetting(ResourceStrings.ReadResourceString(-511256427), -1) = ResourceStrings.ReadResourceString(-511272908) Then
                Dim connection As SQLiteConnection = New SQLiteConnection()
                connection.ConnectionString = _connectionString
                connection.Open()
                Dim command As SQLiteCommand = connection.CreateCommand()


                Dim lockTaken As Boolean
                Dim reader As SQLiteDataReader

                ' CDbl throws on non-numeric text, and the outer Catch turns that into the default
                ' date. A value of 0 or less takes the Else branch.
                If CDbl(GetSetting(ResourceStrings.ReadResourceString(-511256392), 0)) > 0 Then
                    sql = ResourceStrings.ReadResourceString(-511256512)

                    sql += ResourceStrings.ReadResourceString(-511256569)
                    sql += ResourceStrings.ReadResourceString(-511256529)
                    command.CommandText = sql
                    ' The parameter is the raw setting text with a fixed suffix appended; a
                    ' setting of 3 binds "3" followed by that suffix.
                    command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511255605), GetSetting(ResourceStrings.ReadResourceString(-511256392), 0) & ResourceStrings.ReadResourceString(-511255589))
                    lockTaken = False
                    Try
                        _dataLock.AcquireReaderLock(_readTimeout)
                        lockTaken = True
                    Catch ex As Exception
                        Throw New AppException(ResourceStrings.ReadResourceString(-511255576))
                    End Try

                    If lockTaken Then
                        Try
                            reader = command.ExecuteReader()

                            reader.Read()
                            If reader.HasRows Then
                                ' CDate throws on DBNull or text it cannot parse. The Finally
                                ' still releases the lock, and the outer Catch returns the default
                                ' date. With no row, the result stays the default.
                                result = CDate(reader(0))

                            End If

                            reader.Close()
                        Catch ex As SQLiteException
                            WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511255654) & ex.Message, True)

                            Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511255631) & ex.Message)
                        Finally
                            Try
                                _dataLock.ReleaseReaderLock()
                            Catch ex As Exception

                            End Try
                        End Try

                    End If

                Else
                    ' A Nothing provider means the current culture is used. If the built string
                    ' does not match the exact format, FormatException leads to the default date.
                    result = Date.ParseExact(Now.ToString(ResourceStrings.ReadResourceString(-511268401)) + ResourceStrings.ReadResourceString(-511265165), ResourceStrings.ReadResourceString(-511271423), Nothing)

                    sql = ResourceStrings.ReadResourceString(-511255737)
                    sql += ResourceStrings.ReadResourceString(-511256569)
                    sql += ResourceStrings.ReadResourceString(-511255794)
                    command.CommandText = sql
                    command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511255763), result)
                    lockTaken = False
                    Try
                        _dataLock.AcquireReaderLock(_readTimeout)
                        lockTaken = True
                    Catch ex As Exception
                        Throw New AppException(ResourceStrings.ReadResourceString(-511255759))
                    End Try

                    If lockTaken Then
                        Try
                            reader = command.ExecuteReader()
                            reader.Read()
                            If reader.HasRows Then
                                ' A numeric first value keeps today's date; any other value,
                                ' DBNull included, moves it one day ahead. No row at all also
                                ' keeps today.
                                If Not IsNumeric(reader(0)) Then

                                    result = result.AddDays(1)
                                End If
                            End If

                            reader.Close()
                        Catch ex As SQLiteException
                            WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511255815) & ex.Message, True)

                            Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511255914) & ex.Message)
                        Finally
                            Try
                                _dataLock.ReleaseReaderLock()
                            Catch ex As Exception

                            End Try
                        End Try
                    End If

                End If

                command.Dispose()
                connection.Close()
            End If
        Catch ex As Exception
            ' Nothing assigned to a DateTime gives its default value, the same result as when the
            ' feature is off.
            result = Nothing
        End Try

        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511255992), True)

        Return result
    End Function


    ''' <summary>
    ''' Len returns 0 for empty or Nothing text, so setting SelectionStart to it puts the caret
    ''' after the last character and typing continues the existing text.
    ''' </summary>
    Public Sub FocusInput()
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511255954), True)
        _inputBox.Focus()

        ''Move to end of line
        _inputBox.SelectionStart = Len(_inputBox.Text)
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511256049), True)
    End Sub

    ''' <summary>
    ''' Counts processes that share this process's name, so more than one means another copy with
    ''' that name is running. _keepRunning is cleared before Application.Exit. Exit returns to this
    ''' method, so the closing log entry is still written.
    ''' </summary>
    Public Sub ExitIfAlreadyRunning()
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511256017), True)

        'Check whether this is not the first instance
        If (GetProcessesByName(GetCurrentProcess().ProcessName).Length > 1) Then
            MessageBox.Show(ResourceStrings.ReadResourceString(-511257127), ResourceStrings.ReadResourceString(-511257213), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            _keepRunning = False
            Application.Exit()
        End If
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511257178), True)
    End Sub
#End Region

End Class
