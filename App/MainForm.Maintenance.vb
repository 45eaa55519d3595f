' Holds maintenance routines for the main form: probing files for locks, copying a data file into
' a per-user backup folder, looking up one value in the SQLite database from the text in
' _inputBox, and deleting rows older than a configured age from the log and main databases.
' SyncFileToCache, FindCachedValue and both purge routines write a log entry on entry and on exit.
' They guard database and file access with ReaderWriterLock objects under _readTimeout or
' _writeTimeout. They turn lock timeouts into AppException and SQL failures into
' ApplicationException, and their outer handlers absorb both, so callers see only empty results or
' skipped work.
Imports System.Data.SQLite
Imports System.IO

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
#Region "      Variables"
    ''' <summary>
    ''' Used only in FindCachedValue's non-split branch, together with _idWidth and _idSuffix, to
    ''' build a full id from purely numeric input.
    ''' </summary>
    Private _idPrefix As String 'String to prefix to room numbers
    Private _idWidth As Integer  'Number of digits to pad room numbers with
    Private _idSuffix As String 'String to append to room numbers
#End Region
#Region "      agency area"
#Region "       common - functions"
    ''' <summary>
    ''' Probes for a lock by opening the file with an exclusive read/write share. Any failure counts
    ''' as locked, whether it is a sharing violation or denied access. A file that does not exist
    ''' reports False, so callers that need the file must also check File.Exists.
    ''' </summary>
    Public Function IsFileLocked(ByVal fileName As String) As Boolean
        IsFileLocked = False
        If File.Exists(fileName) Then
            Try
                ' FreeFile gives an unused legacy file number, and the file is closed at once so
                ' the probe does not hold the file.
                Dim fileNumber As Short = FreeFile()
                FileOpen(fileNumber, fileName, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                FileClose(fileNumber)
            Catch
                IsFileLocked = True
            End Try
        End If
    End Function
    ''' <summary>
    ''' True when the database file can be written, that is, it is not locked. An empty name
    ''' stands for the main database.
    ''' </summary>
    Public Function CanWriteDatabase(ByVal fileName As String) As Boolean
        ' Paths are built by plain concatenation, so _dataFolder is expected to end with a
        ' directory separator.
        If fileName = String.Empty Then fileName = _dataFolder & ResourceStrings.ReadResourceString(-511278223)
        Return Not IsFileLocked(fileName)
    End Function
    ''' <summary>
    ''' Refreshes a cached copy of _dataFolder &amp; fileName in a per-user folder under _backupRoot
    ''' when their write times differ. fileLock is held for writing only while the source is copied
    ''' to a staging file beside it. The later steps touch only the staging file and the target
    ''' folder, so they run unlocked. A failed step sets proceed to False, which skips all later
    ''' steps and leaves the previous cached copy in place.
    ''' </summary>
    Public Sub SyncFileToCache(ByVal fileName As String, ByRef fileLock As System.Threading.ReaderWriterLock)
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511263764), True)
        Dim proceed As Boolean = True
        Try
            ' targetPath ends with a separator, so fileName and the resource suffixes are appended
            ' directly.
            Dim targetPath As String = _backupRoot & ResourceStrings.ReadResourceString(-511263860) & Path.DirectorySeparatorChar & _currentUser & Path.DirectorySeparatorChar
            If Directory.Exists(_backupRoot) Then
                Dim sourceTime, targetTime As String
                ' Times are compared as formatted strings, so differences the format does not show
                ' count as equal. GetLastWriteTime does not throw for a missing source, so a
                ' missing source is caught later by the File.Exists check.
                sourceTime = File.GetLastWriteTime(_dataFolder & fileName).ToString(ResourceStrings.ReadResourceString(-511271423))
                If File.Exists(targetPath & fileName) Then
                    targetTime = File.GetLastWriteTime(targetPath & fileName).ToString(ResourceStrings.ReadResourceString(-511271423))
                Else
                    ' A missing target gives an empty string, which differs from any formatted
                    ' time, so a first sync always copies.
                    targetTime = String.Empty
                End If
                If sourceTime <> targetTime Then
                    Dim locked As Boolean = False
                    Try
                        ' A timeout becomes an AppException, which the outer Catch absorbs without
                        ' logging, though the exit entry is still written.
                        fileLock.AcquireWriterLock(_writeTimeout)
                        locked = True
                    Catch e As Exception
                        Throw New AppException(ResourceStrings.ReadResourceString(-511263847))
                    End Try
                    If locked Then
                        Try
                            If Not Directory.Exists(targetPath) Then
                                ' The folder is created only if its drive root exists. Otherwise
                                ' the later File.Move fails and the outer handler logs the error
                                ' with the file name.
                                If Directory.Exists(Directory.GetDirectoryRoot(targetPath)) Then Directory.CreateDirectory(targetPath)
                            End If
                            If Not (IsFileLocked(_dataFolder & fileName & ResourceStrings.ReadResourceString(-511263817))) Then
                                ' File.Copy without overwrite throws if the destination exists, so
                                ' a leftover staging file is removed first.
                                If File.Exists(_dataFolder & fileName & ResourceStrings.ReadResourceString(-511263817)) Then File.Delete(_dataFolder & fileName & ResourceStrings.ReadResourceString(-511263817))
                                If File.Exists(_dataFolder & fileName) Then
                                    File.Copy(_dataFolder & fileName, _dataFolder & fileName & ResourceStrings.ReadResourceString(-511263817))
                                Else
                                    proceed = False
                                End If
                            Else
                                proceed = False
                            End If
                        Catch ae As ApplicationException
                        Catch we As UnauthorizedAccessException
                            ' Only access errors cancel the remaining steps here and warn the
                            ' user. Other exceptions pass to the outer handler once the lock is
                            ' released.
                            proceed = False
                            MsgBox(ResourceStrings.ReadResourceString(-511263934), MsgBoxStyle.Exclamation, ResourceStrings.ReadResourceString(-511272082))
                        Finally
                            Try
                                ' The release is wrapped so that a failure to release cannot
                                ' replace the exception or the result above.
                                fileLock.ReleaseWriterLock()
                            Catch
                            End Try
                        End Try
                    End If
                    Try
                        If proceed Then
                            If Not (IsFileLocked(targetPath & fileName & ResourceStrings.ReadResourceString(-511263817))) Then
                                ' File.Move does not overwrite, so a previous staging file in the
                                ' target folder must be deleted before the move.
                                If File.Exists(targetPath & fileName & ResourceStrings.ReadResourceString(-511263817)) Then File.Delete(targetPath & fileName & ResourceStrings.ReadResourceString(-511263817))
                                File.Move(_dataFolder & fileName & ResourceStrings.ReadResourceString(-511263817), targetPath & fileName & ResourceStrings.ReadResourceString(-511263817))
                            Else
                                proceed = False
                            End If
                        End If
                        If proceed Then
                            If Not (IsFileLocked(targetPath & fileName & ResourceStrings.ReadResourceString(-511263942))) Then
                                ' The second suffix names the set-aside old copy, and any leftover
                                ' one is removed before the current copy is renamed to it.
                                If File.Exists(targetPath & fileName & ResourceStrings.ReadResourceString(-511263942)) Then File.Delete(targetPath & fileName & ResourceStrings.ReadResourceString(-511263942))
                            Else
                                proceed = False
                            End If
                        End If
                        If proceed Then
                            If Not (IsFileLocked(targetPath & fileName)) Then
                                ' The current copy is renamed rather than deleted, so if the final
                                ' move fails the old data still exists under the second suffix.
                                If File.Exists(targetPath & fileName) Then File.Move(targetPath & fileName, targetPath & fileName & ResourceStrings.ReadResourceString(-511263942))
                            Else
                                proceed = False
                            End If
                        End If
                        If proceed Then
                            ' This is the final swap: staging becomes the cached copy, and then
                            ' the set-aside old copy is dropped. File.Delete on a missing path
                            ' does not throw, so a first sync with no old copy still completes.
                            File.Move(targetPath & fileName & ResourceStrings.ReadResourceString(-511263817), targetPath & fileName)
                            File.Delete(targetPath & fileName & ResourceStrings.ReadResourceString(-511263942))
                        End If
                    Catch we As UnauthorizedAccessException
                        ' An access failure in the target folder shows a different warning from
                        ' the one shown for the source copy.
                        MsgBox(ResourceStrings.ReadResourceString(-511266901), MsgBoxStyle.Exclamation, ResourceStrings.ReadResourceString(-511272082))
                    End Try
                End If
            Else
                ' Without the backup root nothing is copied, and only this entry records it.
                WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511264054), True)
            End If
        Catch appEx As AppException
        Catch ex As Exception
            WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511264113) & fileName, True)
        End Try
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511264087), True)
    End Sub

#End Region
#Region "       common - database"
    ''' <summary>
    ''' Returns the first column of the first row found for the text in _inputBox, or an empty
    ''' string. A setting picks one of two modes. In split mode the input is tried as first
    ''' character plus rest, and then split at a separator. Otherwise the whole input, or a padded
    ''' id, is queried once. Empty input returns an empty string without opening a connection.
    ''' </summary>
    Public Function FindCachedValue() As String
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511264184), True)
        Dim connection As New SQLiteConnection
        Dim found As Boolean = False
        Dim result As String = String.Empty
        Try
            If _inputBox.Text <> String.Empty Then
                connection.ConnectionString = _connectionString
                connection.Open()
                Dim command As SQLiteCommand
                Dim reader As SQLiteDataReader
                If GetSetting(ResourceStrings.ReadResourceString(-511273194), -1) = ResourceStrings.ReadResourceString(-511272908) Then
                    ' In split mode, input of one or two characters runs no query and returns an
                    ' empty string.
                    If Len(_inputBox.Text) > 2 Then
                        ' For example, "A123" gives primary "A" and range "123". Both get a
                        ' resource suffix appended and are uppercased before binding.
                        Dim primary As String = Mid(_inputBox.Text, 1, 1) 'pri
                        Dim range As String = Mid(_inputBox.Text, 2) 'range
                        command = connection.CreateCommand
                        command.CommandText = ResourceStrings.ReadResourceString(-511264147)
                        command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511265310), UCase(primary & ResourceStrings.ReadResourceString(-511265293)))
                        command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511265397), UCase(range & ResourceStrings.ReadResourceString(-511265293)))
                        ' This third parameter is bound to False in all three queries.
                        command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511269162), False)
                        Dim locked As Boolean = False
                        Try
                            _dataLock.AcquireReaderLock(_readTimeout)
                            locked = True
                        Catch e As Exception
                            Throw New AppException(ResourceStrings.ReadResourceString(-511265381))
                        End Try
                        If locked Then
                            Try
                                reader = command.ExecuteReader
                                ' Only the first row is read. If the value in column 0 cannot
                                ' convert to String, the outer Catch turns that into an empty
                                ' result.
                                reader.Read()
                                If reader.HasRows Then
                                    found = True
                                    result = reader(0)
                                End If
                                reader.Close()
                            Catch ex As SQLiteException
                                WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511265441) & ex.Message, True)
                                ' The error is logged, and the rethrown exception reaches the
                                ' outer Catch, which yields an empty result. The Finally releases
                                ' the read lock first.
                                Throw New ApplicationException(ResourceStrings.ReadResourceString(-511265512) & ex.Message)
                            Finally
                                Try
                                    _dataLock.ReleaseReaderLock()
                                Catch
                                End Try
                            End Try
                        End If
                        command.Dispose()

                        If Not found Then
                            ' The second attempt splits at the first occurrence of a resource
                            ' separator. With the separator at position 3, primary is characters
                            ' 1–2 and range is everything after position 3. With no separator,
                            ' range is empty and only its suffix is bound.
                            Dim position As Integer = InStr(_inputBox.Text, ResourceStrings.ReadResourceString(-511265482))
                            If position > 0 Then
                                primary = Mid(_inputBox.Text, 1, position - 1) 'pri
                                range = Mid(_inputBox.Text, position + 1) 'range
                            Else
                                primary = _inputBox.Text 'pri
                                range = String.Empty 'range
                            End If
                            command = connection.CreateCommand
                            command.CommandText = ResourceStrings.ReadResourceString(-511265586)
                            command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511265310), UCase(primary & ResourceStrings.ReadResourceString(-511265293)))
                            command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511265397), UCase(range & ResourceStrings.ReadResourceString(-511265293)))
                            command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511269162), False)
                            locked = False
                            Try
                                _dataLock.AcquireReaderLock(_readTimeout)
                                locked = True
                            Catch e As Exception
                                Throw New AppException(ResourceStrings.ReadResourceString(-511265723))
                            End Try
                            If locked Then
                                Try
                                    reader = command.ExecuteReader
                                    reader.Read()
                                    If reader.HasRows Then
                                        found = True
                                        result = reader(0)
                                    End If
                                    reader.Close()
                                Catch ex As SQLiteException
                                    WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511265767) & ex.Message, True)
                                    Throw New ApplicationException(ResourceStrings.ReadResourceString(-511264830) & ex.Message)
                                Finally
                                    Try
                                        _dataLock.ReleaseReaderLock()
                                    Catch
                                    End Try
                                End Try
                            End If
                            command.Dispose()
                        End If
                    End If
                Else
                    command = connection.CreateCommand
                    command.CommandText = ResourceStrings.ReadResourceString(-511264784)
                    command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511269162), False)
                    If IsNumeric(_inputBox.Text) Then
                        ' Numeric input is padded. With _idWidth 4, "7" becomes _idPrefix & "0007"
                        ' & _idSuffix. PadLeft never truncates, so "12345" stays as typed.
                        ' IsNumeric also accepts forms such as "1.5", which are padded as text.
                        command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511263388), _idPrefix & _inputBox.Text.PadLeft(_idWidth, "0"c) & _idSuffix)
                    Else
                        command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511263388), _inputBox.Text)
                    End If
                    Dim locked As Boolean = False
                    Try
                        _dataLock.AcquireReaderLock(_readTimeout)
                        locked = True
                    Catch e As Exception
                        Throw New AppException(ResourceStrings.ReadResourceString(-511264934))
                    End Try
                    If locked Then
                        Try
                            reader = command.ExecuteReader
                            reader.Read()
                            If reader.HasRows Then
                                found = True
                                result = reader(0)
                            End If
                            reader.Close()
                        Catch ex As SQLiteException
                            WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511264998) & ex.Message, True)
                            Throw New ApplicationException(ResourceStrings.ReadResourceString(-511265073) & ex.Message)
                        Finally
                            Try
                                _dataLock.ReleaseReaderLock()
                            Catch
                            End Try
                        End Try
                    End If
                    command.Dispose()
                End If
                connection.Close()
            End If
        Catch
            ' Any failure gives an empty string, including lock timeouts, SQL errors and
            ' conversion errors. The connection is closed here because the normal Close is
            ' skipped.
            result = String.Empty
            connection.Close()
        End Try
        FindCachedValue = result
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511265031), True)
    End Function
    ''' <summary>
    ''' Shared across all instances, this is the read-lock timeout for every query in
    ''' FindCachedValue.
    ''' </summary>
    Private Shared _readTimeout As Integer
#End Region
#Region "       admin - database"
    ''' <summary>
    ''' Deletes log rows older than a configured number of days from a log database file in
    ''' _dataFolder. If the file is absent, nothing happens. All failures are absorbed by the outer
    ''' Catch, so only the log shows them.
    ''' </summary>
    Public Sub PurgeExpiredFile()
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511265123), True)
        Dim cutoff As DateTime
        Dim connection As New SQLiteConnection
        WriteLogEntry(ResourceStrings.ReadResourceString(-511272387), ResourceStrings.ReadResourceString(-511265098), True)
        Try
            Dim setting As String = GetSetting(ResourceStrings.ReadResourceString(-511265173), -1)
            Dim days As Integer
            If IsNumeric(setting) Then
                ' A non-numeric setting falls back to 360 days. CLng rounds decimals, so "2.5"
                ' becomes 2. A value beyond the Integer range throws, and the outer Catch then
                ' skips the purge.
                days = CInt(CLng(setting))
            Else
                days = 360
            End If
            ' Today's date is formatted, a fixed time text is appended, and the result is parsed
            ' with the shared timestamp format in the current culture. This gives a fixed time of
            ' today. With 30 days, the cutoff is that time 30 days earlier.
            cutoff = DateTime.ParseExact(Now.ToString(ResourceStrings.ReadResourceString(-511268401)) & ResourceStrings.ReadResourceString(-511265165), ResourceStrings.ReadResourceString(-511271423), Nothing)
            cutoff = cutoff.AddDays(days * -1)

            Dim logFile As String = _dataFolder & ResourceStrings.ReadResourceString(-511273493)
            If File.Exists(logFile) Then
                Dim builder As New SQLiteConnectionStringBuilder
                builder.DataSource = logFile
                ' The file's existence is already checked, so opening normally finds it.
                builder.FailIfMissing = False
                connection.ConnectionString = builder.ToString

                connection.Open()
                Dim command As SQLiteCommand
                command = connection.CreateCommand
                command.CommandText = ResourceStrings.ReadResourceString(-511265274)
                command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511265231), cutoff)
                Dim locked As Boolean = False
                Try
                    ' The log database has its own lock, separate from _dataLock, so purging it
                    ' does not block main database queries.
                    _logWriteLock.AcquireWriterLock(_writeTimeout)
                    locked = True
                Catch e As Exception
                    ' The connection is closed here because the Finally below is not reached when
                    ' the lock cannot be taken.
                    connection.Close()
                    Throw New AppException(ResourceStrings.ReadResourceString(-511264934))
                End Try
                If locked Then
                    Try
                        Dim deleted As Integer = command.ExecuteNonQuery()
                        If deleted > 0 Then
                            WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511266354) & deleted.ToString & ResourceStrings.ReadResourceString(-511266339), True)
                        End If
                        ' When more than 40 rows are deleted, a second resource statement runs on
                        ' the same command, so the first statement's cutoff parameter is still
                        ' bound. With 41 rows it runs, and with 40 it does not.
                        If deleted > 40 Then
                            command.CommandText = ResourceStrings.ReadResourceString(-511266306)
                            command.ExecuteNonQuery()
                            WriteLogEntry(ResourceStrings.ReadResourceString(-511272387), ResourceStrings.ReadResourceString(-511266421), True)
                        End If
                    Catch ex As SQLiteException
                        WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511266494) & ex.Message, True)
                        Throw New ApplicationException(ResourceStrings.ReadResourceString(-511266433) & ex.Message)
                    Finally
                        ' The command and connection are closed before the writer lock is
                        ' released, so no other writer opens the file while this connection is
                        ' still open.
                        command.Dispose()
                        connection.Close()
                        Try
                            _logWriteLock.ReleaseWriterLock()
                        Catch
                        End Try
                    End Try
                End If
            End If
        Catch
        End Try
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511266543), True)
    End Sub
    ''' <summary>
    ''' Deletes rows older than a configured number of days from the main database using
    ''' _connectionString. It takes the writer lock on _dataLock, so it excludes FindCachedValue's
    ''' readers while it runs. Day parsing, cutoff and follow-up steps match PurgeExpiredFile but
    ''' use their own setting key and delete statement.
    ''' </summary>
    Public Sub PurgeExpiredRecords()
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511266615), True)
        Dim cutoff As DateTime
        Dim connection As New SQLiteConnection
        WriteLogEntry(ResourceStrings.ReadResourceString(-511272387), ResourceStrings.ReadResourceString(-511266585), True)
        Try
            Dim setting As String = GetSetting(ResourceStrings.ReadResourceString(-511266671), -1)
            Dim days As Integer
            If IsNumeric(setting) Then
                days = CInt(CLng(setting))
            Else
                days = 360
            End If
            cutoff = DateTime.ParseExact(Now.ToString(ResourceStrings.ReadResourceString(-511268401)) & ResourceStrings.ReadResourceString(-511265165), ResourceStrings.ReadResourceString(-511271423), Nothing)
            cutoff = cutoff.AddDays(days * -1)

            connection.ConnectionString = _connectionString
            connection.Open()
            Dim command As SQLiteCommand
            command = connection.CreateCommand
            command.CommandText = ResourceStrings.ReadResourceString(-511266650)
            command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511265231), cutoff)
            Dim locked As Boolean = False
            Try
                _dataLock.AcquireWriterLock(_writeTimeout)
                locked = True
            Catch e As Exception
                ' The lock could not be taken, so the connection is closed here before the
                ' AppException, which the outer Catch then absorbs.
                connection.Close()
                Throw New AppException(ResourceStrings.ReadResourceString(-511266732))
            End Try
            If locked Then
                Try
                    Dim deleted As Integer = command.ExecuteNonQuery()
                    If deleted > 0 Then
                        WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511266354) & deleted.ToString & ResourceStrings.ReadResourceString(-511266798), True)
                    End If
                    ' The same more-than-40 threshold triggers the follow-up statement on this
                    ' database.
                    If deleted > 40 Then
                        command.CommandText = ResourceStrings.ReadResourceString(-511266306)
                        command.ExecuteNonQuery()
                        WriteLogEntry(ResourceStrings.ReadResourceString(-511272387), ResourceStrings.ReadResourceString(-511265848), True)
                    End If
                Catch ex As SQLiteException
                    WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511265916) & ex.Message, True)
                    Throw New ApplicationException(ResourceStrings.ReadResourceString(-511265865) & ex.Message)
                Finally
                    command.Dispose()
                    connection.Close()
                    Try
                        ' The release comes after the connection is closed, and a failed release
                        ' is ignored.
                        _dataLock.ReleaseWriterLock()
                    Catch
                    End Try
                End Try
            End If
        Catch
        End Try
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511265943), True)
    End Sub

#End Region
#End Region

End Class
