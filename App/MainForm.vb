' MainForm prepares and runs the SQLite-backed main window of a Windows Forms app.
' RunStartupChecks finds or creates the data folder and main database and builds the connection
' string. For a new file it creates the schema, records the version and a default row, then asks
' for confirmation through LogEntryForm. It then reads settings, may show the settings dialog,
' synchronizes, waits while the database cannot be written, and lays out and enables the controls.
' WriteLogEntry keeps log rows in a second SQLite file in the same folder and feeds notifiable
' entries to the buffer that ProcessLogBuffer guards; SendNotificationEmail mails through SMTP
' settings. LayoutControls works from sizes captured at the start of RunStartupChecks, so that
' method must run first.
Imports System.IO
Imports System.Threading

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    '**Declare windows variables
    Private _dataGrid As DataGridView
    ''' <summary>
    ''' Its top is captured at startup; LayoutControls hides the group and moves it up when the
    ''' matching setting is off.
    ''' </summary>
    Private _settingsGroup As System.Windows.Forms.GroupBox
    Private _actionGroup As System.Windows.Forms.GroupBox
    Private _statusLabel As System.Windows.Forms.Label
    Private _actionButton As System.Windows.Forms.Button
    Private _inputBox As System.Windows.Forms.TextBox
    Private _infoLabel As System.Windows.Forms.Label

    '**Declare variables
    Private _currentVersion As String
    ''' <summary>
    ''' Folder of both the main database and the log database, always ending with a directory
    ''' separator; it is switched to the application directory when only a template database exists
    ''' there.
    ''' </summary>
    Private _dataFolder As String
    ''' <summary>
    ''' Folder of the executing assembly, kept with its trailing separator so file names can be
    ''' appended directly.
    ''' </summary>
    Private _appDirectory As String
    Private _currentUser As String
    ''' <summary>
    ''' Read from a setting and given a trailing separator during startup.
    ''' </summary>
    Private _backupRoot As String
    Private _checkInProgress As Boolean
    ''' <summary>
    ''' Set once at startup from a command-line switch.
    ''' </summary>
    Private _forceSync As Boolean
    ''' <summary>
    ''' Reset to zero at the start of RunStartupChecks.
    ''' </summary>
    Private _failureCount As Integer
    Private _connectionString As String
    ''' <summary>
    ''' Captured once in RunStartupChecks before any layout change; LayoutControls always starts
    ''' from these, so repeated calls recompute the layout instead of shrinking it again and again.
    ''' </summary>
    Private _originalHeight, _originalGridTop, _originalGroupTop As Integer 'Height, positions of layout items
    Private _keepRunning As Boolean
    ''' <summary>
    ''' Set one day in the past at startup so the first hourly notification check in WriteLogEntry
    ''' passes at once.
    ''' </summary>
    Private _lastNotifyTime As DateTime
    ''' <summary>
    ''' Shared text of pending notifications, read and changed only through ProcessLogBuffer under
    ''' _logBufferLock.
    ''' </summary>
    Private _logBuffer As String
    ''' <summary>
    ''' Shared by all instances; each write to the main database in this file holds its writer lock.
    ''' </summary>
    Private Shared _dataLock As New ReaderWriterLock
    ''' <summary>
    ''' Millisecond timeout passed to each AcquireWriterLock call in this file.
    ''' </summary>
    Private Shared _writeTimeout As Integer
    ''' <summary>
    ''' Writer lock held around each insert into the log database.
    ''' </summary>
    Private Shared _logWriteLock As New ReaderWriterLock
    Private Shared _logBufferLock As New Object
    ''' <summary>
    ''' Serializes the whole logging path, including the check for and creation of the log database
    ''' file, so two threads cannot both create its table.
    ''' </summary>
    Private Shared _dbSyncRoot As New Object


    '**Method to return connection string for e.g. logging dialog
    Public Function GetConnectionString() As String

        ' Is Nothing until RunStartupChecks has built the string.
        Return _connectionString

    End Function


    '**Method to check if command parameter is given
    Public Function HasCommandLineArg(ByVal argument As String) As Boolean

        '*Log entering this function
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511278099), True)

        '*Loop through the command parameters and check if one parameter is userspecific
        Dim found As Boolean = False
        ' Both sides of the comparison are upper-cased, so the match ignores case, and the prefix
        ' must be part of the argument; only a whole-argument match counts, not a substring.
        argument = ResourceStrings.ReadResourceString(-511278204) & UCase(argument)
        Dim index As Integer
        ' Count is one-based here and Item zero-based, hence index - 1; with no arguments the loop
        ' does not run and the result is False.
        For index = 1 To My.Application.CommandLineArgs.Count
            ' The scan continues after a match, so repeated arguments do no harm.
            If UCase(My.Application.CommandLineArgs.Item(index - 1)) = argument Then found = True
        Next index

        '*Return the function value
        HasCommandLineArg = found

        '*Log and exit this function
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511278180), True)

    End Function



    '**Run the startup checks and prepare the database
    Public Function RunStartupChecks() As Boolean

        '*Log entering this function
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511278158), True)

        '*Initialize variables
        Dim dbFile As String
        Dim builder As New System.Data.SQLite.SQLiteConnectionStringBuilder
        Dim canWrite As Boolean
        Dim counter As Integer
        ' Starts True; only failure paths below set it to False.
        Dim result As Boolean = True

        '*Initialize saved or default height of layout items
        _failureCount = 0
        ' These must be read before LayoutControls changes anything, because that method sizes
        ' everything relative to these values.
        _originalHeight = Me.Height
        _originalGridTop = _dataGrid.Top
        _originalGroupTop = _settingsGroup.Top

        '*Initialize version number
        _currentVersion = FileVersionInfo.GetVersionInfo(Application.ExecutablePath).FileVersion

        '*Initialize the run flag
        _keepRunning = True

        '*Initialize the check-in flag
        _checkInProgress = False

        '*Initialize the time of the last notification
        _lastNotifyTime = Now.AddDays(-1)


        ' Exceptions thrown inside, including the ApplicationException ones below, end in the
        ' Catch clauses at the end, so the caller gets False and not an exception.
        Try

            '*Check for settings in the commandline
            _forceSync = HasCommandLineArg(ResourceStrings.ReadResourceString(-511278254))

            '*Get the pathfile information (path) of the executing assembly
            _appDirectory = System.Reflection.Assembly.GetExecutingAssembly().Location
            ' LastIndexOf is zero-based and Mid is one-based, so adding 1 keeps the separator: for
            ' a path with the separator at index 6, Mid takes the first 7 characters, the folder
            ' plus its separator.
            _appDirectory = Mid(_appDirectory, 1, _appDirectory.LastIndexOf(Path.DirectorySeparatorChar) + 1)

            '*Set local database file path and filename
            _dataFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & Path.DirectorySeparatorChar & ResourceStrings.ReadResourceString(-511278225) & Path.DirectorySeparatorChar
            ' Guarantees the trailing separator that file names are appended to.
            If Mid(_dataFolder, Len(_dataFolder), 1) <> Path.DirectorySeparatorChar Then _dataFolder += Path.DirectorySeparatorChar


            '*Create the directory in ApplicationDataFolder if necessary
            If Not Directory.Exists(_dataFolder) Then Directory.CreateDirectory(_dataFolder)
            ' Database file name inside the common application data folder.
            dbFile = _dataFolder & ResourceStrings.ReadResourceString(-511278223)


            '*Check if database file is in userdirectory, otherwise try the application directory and use
            '*that one as a source instead (this should be a template that comes with the application)
            If Not File.Exists(dbFile) Then
                ' With no database in the data folder but one in the application folder, the
                ' application folder becomes the data folder; from then on the log database is
                ' also written there, since WriteLogEntry builds its path from _dataFolder.
                If File.Exists(_appDirectory & ResourceStrings.ReadResourceString(-511278223)) Then

                    '*Prepare to use the database template in the applicationfolder
                    _dataFolder = _appDirectory
                    dbFile = _dataFolder & ResourceStrings.ReadResourceString(-511278223)
                End If
            End If

            '*Set connectionstring to the databasefile
            builder.DataSource = dbFile

            '*Try to open database file
            builder.Password = ResourceStrings.ReadResourceString(-511278334)


            ' With FailIfMissing False, opening creates an empty file, which is why the existence
            ' check below decides whether the schema must be built.
            builder.FailIfMissing = False
            _connectionString = builder.ToString


            '*If the file does not exist, create it and apply the standard schema
            If Not File.Exists(dbFile) Then
                ' This connection is used only for first-time setup and is closed before the
                ' dialog is shown.
                Dim sqlcon As New System.Data.SQLite.SQLiteConnection
                sqlcon.ConnectionString = _connectionString
                sqlcon.Open()
                Dim sqlcom As System.Data.SQLite.SQLiteCommand = sqlcon.CreateCommand

                '###################################################################
                '**Create the tables
                Dim SQLProcValue As String = ResourceStrings.ReadResourceString(-511278301)
                SQLProcValue &= ResourceStrings.ReadResourceString(-511278397)
                SQLProcValue &= ResourceStrings.ReadResourceString(-511278366)
                SQLProcValue &= ResourceStrings.ReadResourceString(-511278463)
                SQLProcValue &= ResourceStrings.ReadResourceString(-511278419)
                SQLProcValue &= ResourceStrings.ReadResourceString(-511278426)


                '**Set table structure 
                SQLProcValue &= ResourceStrings.ReadResourceString(-511278518)
                SQLProcValue &= ResourceStrings.ReadResourceString(-511278466)
                SQLProcValue &= ResourceStrings.ReadResourceString(-511278562)

                SQLProcValue &= ResourceStrings.ReadResourceString(-511271479)
                SQLProcValue &= ResourceStrings.ReadResourceString(-511271465)
                SQLProcValue &= ResourceStrings.ReadResourceString(-511271436)

                SQLProcValue &= ResourceStrings.ReadResourceString(-511278419)


                '**Set table structure 
                SQLProcValue &= ResourceStrings.ReadResourceString(-511271534)
                SQLProcValue &= ResourceStrings.ReadResourceString(-511271504)

                SQLProcValue &= ResourceStrings.ReadResourceString(-511271585)

                SQLProcValue &= ResourceStrings.ReadResourceString(-511271554)
                SQLProcValue &= ResourceStrings.ReadResourceString(-511271650)

                SQLProcValue &= ResourceStrings.ReadResourceString(-511278419)


                '**Set table structure 
                SQLProcValue &= ResourceStrings.ReadResourceString(-511271618)
                SQLProcValue &= ResourceStrings.ReadResourceString(-511271715)

                SQLProcValue &= ResourceStrings.ReadResourceString(-511278419)


                '**Set table structure 
                SQLProcValue &= ResourceStrings.ReadResourceString(-511271692)
                SQLProcValue &= ResourceStrings.ReadResourceString(-511271788)

                SQLProcValue &= ResourceStrings.ReadResourceString(-511271554)
                SQLProcValue &= ResourceStrings.ReadResourceString(-511271650)

                SQLProcValue &= ResourceStrings.ReadResourceString(-511278419)

                '**Create the table
                sqlcom.CommandText = SQLProcValue
                '###################################################################

                '*Set comandtext
                canWrite = False
                ' A timeout from AcquireWriterLock lands in the Catch, which shows a message, asks
                ' the form to close and throws; canWrite becomes True only after the lock is held.
                Try
                    _dataLock.AcquireWriterLock(_writeTimeout)
                    canWrite = True
                Catch ex As Exception
                    MsgBox(ResourceStrings.ReadResourceString(-511271753), MsgBoxStyle.OkOnly)
                    Me.Close()
                    Throw New AppException(ResourceStrings.ReadResourceString(-511271837))
                End Try
                If canWrite Then
                    Try
                        '*Execute command
                        sqlcom.ExecuteNonQuery()
                    Catch ex As System.Data.SQLite.SQLiteException

                        '*Log and exit this function
                        WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511271891) & ex.Message)
                        ' Logging here does not deadlock, because the log uses _logWriteLock and
                        ' _dbSyncRoot, not _dataLock; the Finally still releases the writer lock.
                        Throw New ApplicationException(ResourceStrings.ReadResourceString(-511270976) & ex.Message)
                    Finally
                        Try
                            ' Release is wrapped so that a failure here cannot replace an
                            ' exception already on its way out.
                            _dataLock.ReleaseWriterLock()
                        Catch ex As Exception
                        End Try
                    End Try
                End If

                '#################################################################
                '**Save a database version
                '*Set comandtext
                sqlcom.CommandText = ResourceStrings.ReadResourceString(-511270936)
                ' The parameter stays in the command's collection, so it is still present for
                ' later statements on this same command.
                sqlcom.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511271010), _currentVersion)

                canWrite = False
                Try
                    _dataLock.AcquireWriterLock(_writeTimeout)
                    canWrite = True
                Catch ex As Exception
                    MsgBox(ResourceStrings.ReadResourceString(-511271753), MsgBoxStyle.OkOnly)
                    Me.Close()
                    Throw New AppException(ResourceStrings.ReadResourceString(-511270995))
                End Try
                If canWrite Then
                    Try
                        '*Execute command
                        sqlcom.ExecuteNonQuery()
                    Catch ex As System.Data.SQLite.SQLiteException

                        '*Log and exit this function
                        WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511271073) & ex.Message)
                        Throw New ApplicationException(ResourceStrings.ReadResourceString(-511271050) & ex.Message)
                    Finally
                        Try
                            _dataLock.ReleaseWriterLock()
                        Catch ex As Exception
                        End Try
                    End Try
                End If
                '#################################################################


                '**Create default sources
                '*Set comandtext
                sqlcom.CommandText = ResourceStrings.ReadResourceString(-511276119)
                ' Three values for the default row: a Boolean True, a text from resources and an
                ' empty string.
                sqlcom.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511276272), True)
                sqlcom.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511276253), ResourceStrings.ReadResourceString(-511271150))
                sqlcom.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511276345), String.Empty)
                Try
                    _dataLock.AcquireWriterLock(_writeTimeout)
                    canWrite = True
                Catch ex As Exception
                    MsgBox(ResourceStrings.ReadResourceString(-511271753), MsgBoxStyle.OkOnly)
                    Me.Close()
                    Throw New AppException(ResourceStrings.ReadResourceString(-511271117))
                End Try
                If canWrite Then
                    Try
                        '*Execute command
                        sqlcom.ExecuteNonQuery()
                    Catch ex As System.Data.SQLite.SQLiteException

                        '*Log and exit this function
                        WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511271176) & ex.Message)
                        Throw New ApplicationException(ResourceStrings.ReadResourceString(-511271277) & ex.Message)
                    Finally
                        Try
                            _dataLock.ReleaseWriterLock()
                        Catch ex As Exception
                        End Try
                    End Try
                End If


                '###################################################################
                '*Flush the cache to file
                sqlcom.Dispose()
                ' The connection is closed before the modal dialog so the file is not held open
                ' while the user works in it.
                sqlcon.Close()


                '**Set values
                My.Forms.LogEntryForm.SetMode(True, String.Empty, String.Empty)

                '*Show dialog
                If Mid(_appDirectory, Len(_appDirectory), 1) <> Path.DirectorySeparatorChar Then
                    ' Both branches test the same file; they differ only in whether a separator
                    ' must be added. SetPath receives the current _dataFolder only when that
                    ' file exists.
                    If File.Exists(_appDirectory & Path.DirectorySeparatorChar & ResourceStrings.ReadResourceString(-511271236)) Then
                        My.Forms.LogEntryForm.SetPath(_dataFolder)
                    End If
                Else
                    If File.Exists(_appDirectory & ResourceStrings.ReadResourceString(-511271236)) Then
                        My.Forms.LogEntryForm.SetPath(_dataFolder)
                    End If
                End If
                ' ShowDialog blocks until the form is closed; IsConfirmed is read afterwards.
                My.Forms.LogEntryForm.ShowDialog()


                '*Return the dialog result and take action based on it
                If Not My.Forms.LogEntryForm.IsConfirmed() Then
                    ' Deleting the new file makes the next start run this first-run path again;
                    ' the throw then ends startup through the outer Catch with a False result.
                    File.Delete(dbFile)
                    Me.Close()
                    Throw New ApplicationException(ResourceStrings.ReadResourceString(-511271357))
                End If

            Else
                Try
                    Dim lockedUntil As DateTime
                    ' A lock-until time is read from a setting; only a value matching the exact
                    ' format can block startup, and a value that fails to parse skips the check.
                    If DateTime.TryParseExact(FetchSetting(ResourceStrings.ReadResourceString(-511271297)), ResourceStrings.ReadResourceString(-511271423), Nothing, Globalization.DateTimeStyles.AdjustToUniversal, lockedUntil) Then
                        If Now < lockedUntil Then
                            WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511271366), True)
                            MsgBox(ResourceStrings.ReadResourceString(-511271366), MsgBoxStyle.Exclamation, ResourceStrings.ReadResourceString(-511272561))
                            ' Closing the form does not leave this function, so Exit Function
                            ' ends startup with a False result.
                            Me.Close()
                            Exit Function
                        End If
                    End If
                Catch ex As ApplicationException
                    ' On an ApplicationException while reading the setting, a message is shown and
                    ' the form is asked to close, but there is no Exit Function here, so the steps
                    ' below still run.
                    WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511272532), True)
                    MsgBox(ResourceStrings.ReadResourceString(-511272532), MsgBoxStyle.Exclamation, ResourceStrings.ReadResourceString(-511272561))
                    Me.Close()
                End Try

            End If

            '*Get the current user
            _currentUser = FetchSetting(ResourceStrings.ReadResourceString(-511276234))


            ' An empty user makes the result False, but startup continues; the locked-database
            ' loop below can set the result back to True.
            If _currentUser = String.Empty Then result = False


            '*Check for some kind of override
            Dim shiftPressed, altPressed, ctrlPressed As Boolean
            ' ModifierKeys reports the keys held at this moment, so holding Shift, Alt and Ctrl
            ' together during startup opens the settings dialog just as the command-line switch
            ' does.
            shiftPressed = ((ModifierKeys And Keys.Shift) <> 0)
            altPressed = ((ModifierKeys And Keys.Alt) <> 0)
            ctrlPressed = ((ModifierKeys And Keys.Control) <> 0)

            '*Check for a demanded settingschange
            If HasCommandLineArg(ResourceStrings.ReadResourceString(-511272595)) Or (shiftPressed And altPressed And ctrlPressed) Then

                '*Show dialog and return the result
                _backupRoot = FetchSetting(ResourceStrings.ReadResourceString(-511276444))
                ' Settings mode, given the current user and backup root so the dialog can show
                ' them.
                My.Forms.LogEntryForm.SetMode(False, _currentUser, _backupRoot)
                My.Forms.LogEntryForm.ShowDialog()

            End If


            '*Check for Version update (only after setting dialog came back)
            If HasCommandLineArg(ResourceStrings.ReadResourceString(-511272580)) Then
                ' This entry is written only when the switch is given, after any settings dialog
                ' has closed.
                WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511272694) & _currentVersion & ResourceStrings.ReadResourceString(-511272656), True)
            End If


            '*Determine the download path
            _backupRoot = FetchSetting(ResourceStrings.ReadResourceString(-511276444))
            ' Ensures a trailing separator so file names can be appended to the backup root.
            If Mid(_backupRoot, Len(_backupRoot), 1) <> Path.DirectorySeparatorChar Then
                _backupRoot += Path.DirectorySeparatorChar
            End If

            '*Prepare the form
            Me.UpdateArrivingCheckIn()

            '*Synchronize and check the result
            If Synchronize() > 0 Then

                ' A positive result from Synchronize counts as a failure; zero or a negative value
                ' goes on with the rest of startup.
                result = False
            Else

                '*Reset links and prepare form
                Me.UpdateArrivingCheckIn()
                ' DoEvents handles pending window messages so the form repaints between the long
                ' startup steps.
                Application.DoEvents()
                Me.LayoutControls()
                Application.DoEvents()

                '*Check if database is allowed to get written
                If Not Me.CanWriteDatabase(String.Empty) Then

                    '*Disable controls
                    Me.DisableControls()
                    '*Show dialog that the databasefile is locked
                    My.Forms.SplashForm.Show()
                    ' The splash form stays open while the loop below waits; closing it is how the
                    ' user gives up.
                    My.Forms.SplashForm.SetMessage(ResourceStrings.ReadResourceString(-511272759))


                    ' Each pass waits 50 × 100 ms, about 5 seconds, handling messages between
                    ' sleeps so the splash form stays responsive, then synchronizes again.
                    Do Until Me.CanWriteDatabase(String.Empty)
                        Application.DoEvents()

                        '*Check for every 5 seconds
                        For counter = 1 To 50
                            Thread.Sleep(100)
                            Application.DoEvents()

                            '*Check if the form is still visible
                            If Application.OpenForms(ResourceStrings.ReadResourceString(-511279042)) Is Nothing Then


                                '*Log and exit this function because the database is used by another process
                                WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511272952), True)

                                ' The function value is not yet set, so this returns False, skips
                                ' the closing log entry and leaves the controls disabled.
                                Exit Function
                            End If
                        Next


                        ' Only the last pass counts, since each pass overwrites the result.
                        If Synchronize() > 0 Then
                            result = False
                        Else

                            '*Set buttonstate 
                            result = True

                        End If

                        Application.DoEvents()
                    Loop

                    ' Once the database can be written, one more synchronization decides the final
                    ' result.
                    If Synchronize() > 0 Then
                        result = False
                    Else

                        '*Set buttonstate 
                        result = True

                    End If

                    '*Close dialog that the databasefile is locked
                    My.Forms.SplashForm.Close()

                End If

                '*Show the service status
                Me.LayoutControls()
                ' Runs only on the path where the first synchronization did not fail.
                Me.RunImport()
                Application.DoEvents()

                ' The grid is loaded under the same two-setting condition that LayoutControls uses
                ' to show it.
                If GetSetting(ResourceStrings.ReadResourceString(-511272914), -1) = ResourceStrings.ReadResourceString(-511272908) Or GetSetting(ResourceStrings.ReadResourceString(-511271986), -1) = ResourceStrings.ReadResourceString(-511272908) Then
                    LoadGrid()
                End If


                '*Enable Controls or not
                If GetSetting(ResourceStrings.ReadResourceString(-511271979), -1) <> ResourceStrings.ReadResourceString(-511272908) Then
                    ' Unless this setting matches, the status label shows a notice and the
                    ' controls stay disabled.
                    _statusLabel.Text = ResourceStrings.ReadResourceString(-511271940)
                    Me.DisableControls()
                Else
                    Me.EnableControls()
                End If
            End If

        Catch ex As UnauthorizedAccessException
            ' For example from creating the data folder without rights; only this exception gets a
            ' message.
            result = False
            MsgBox(ResourceStrings.ReadResourceString(-511272057), MsgBoxStyle.Exclamation, ResourceStrings.ReadResourceString(-511272082))

        Catch
            ' Every other failure, including the exceptions thrown above, gives False without a
            ' message.
            result = False
        End Try


        '*Log and exit this function
        RunStartupChecks = result
        ' Reached on every path that does not use Exit Function.
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511272183), True)

    End Function

    '**Send a notification e-mail
    Public Sub SendNotificationEmail(ByVal subject As String, ByVal body As String)

        '*Log entering this function
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511272152), True)


        Try
            ' Mail is sent only when the host setting is not empty; the host is read again to
            ' build the client.
            If GetSetting(ResourceStrings.ReadResourceString(-511272137), -1) <> String.Empty Then
                Dim client As New System.Net.Mail.SmtpClient(GetSetting(ResourceStrings.ReadResourceString(-511272137), -1))
                client.UseDefaultCredentials = False
                ' The port is changed only when the setting is numeric and not zero; otherwise the
                ' client keeps its default port.
                If IsNumeric(GetSetting(ResourceStrings.ReadResourceString(-511272250), -1)) Then
                    If GetSetting(ResourceStrings.ReadResourceString(-511272250), -1) <> 0 Then
                        client.Port = Int(GetSetting(ResourceStrings.ReadResourceString(-511272250), -1))
                    End If
                End If
                ' Explicit credentials are set only when this flag setting matches; default
                ' credentials are turned off either way.
                If GetSetting(ResourceStrings.ReadResourceString(-511272235), -1) = ResourceStrings.ReadResourceString(-511272908) Then
                    client.Credentials = New System.Net.NetworkCredential(GetSetting(ResourceStrings.ReadResourceString(-511272199), -1), GetSetting(ResourceStrings.ReadResourceString(-511272307), -1))
                End If
                ' Sender and recipient come from settings; subject and body come from the caller.
                client.Send(GetSetting(ResourceStrings.ReadResourceString(-511272292), -1), GetSetting(ResourceStrings.ReadResourceString(-511272276), -1), subject, body)
            End If
        Catch ex As Exception
            ' Logged with notify False so that a failed mail does not itself go into the
            ' notification buffer.
            WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511272259) & ex.Message, False)
        End Try


        '*Log and exit this function
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511272347), True)

    End Sub


    '**Method to buffer LogEntries
    Public Function ProcessLogBuffer(ByVal action As Integer, ByVal text As String) As String

        '*Initialize the return value
        Dim result As String = String.Empty


        '*Lock other threads from running this method simultaneously
        SyncLock _logBufferLock

            '*Begin processing
            Select Case action

                ' Action 1 appends the text after a line break, so the buffer starts with a line
                ' break once anything is added.
                Case 1
                    _logBuffer &= Environment.NewLine & text
                ' Action 2 reads and clears within the same lock, so no entry added by another
                ' thread can be lost between the two steps; any other action value returns an
                ' empty string and leaves the buffer as it is.
                Case 2
                    result = _logBuffer
                    _logBuffer = String.Empty

            End Select

        End SyncLock

        '*Return the result
        Return result

    End Function


    '**Log everything to the log file
    Public Sub WriteLogEntry(ByVal category As String, ByVal message As String, Optional ByVal notify As Boolean = True)

        Dim canWrite As Boolean
        Dim connString, logFile As String
        Dim level As Integer
        Dim notifyEnabled As Boolean
        Dim sqlcom As System.Data.SQLite.SQLiteCommand
        Dim sqlcon As New System.Data.SQLite.SQLiteConnection
        notifyEnabled = False
        Dim sql As String


        '*Determine which group of easylog
        Select Case category

            ' Levels 1 to 3 each have their own setting that decides whether their entries may
            ' notify.
            Case ResourceStrings.ReadResourceString(-511271378)
                level = 1
                If GetSetting(ResourceStrings.ReadResourceString(-511272445), -1) = ResourceStrings.ReadResourceString(-511272908) Then notifyEnabled = True

            Case ResourceStrings.ReadResourceString(-511271919)
                level = 2
                If GetSetting(ResourceStrings.ReadResourceString(-511272408), -1) = ResourceStrings.ReadResourceString(-511272908) Then notifyEnabled = True

            Case ResourceStrings.ReadResourceString(-511272387)
                level = 3
                If GetSetting(ResourceStrings.ReadResourceString(-511273528), -1) = ResourceStrings.ReadResourceString(-511272908) Then notifyEnabled = True

            ' This is the category of the entry and exit calls throughout this file; it gets level
            ' 4 and never notifies.
            Case ResourceStrings.ReadResourceString(-511278127)
                level = 4

            Case Else
                ' The check below compares the level with Int of a setting read with a second
                ' argument of 3; with that setting at 3, levels 1 to 3 are stored while 4 and 100
                ' are dropped.
                level = 100

        End Select


        '*Lock other threads for log calls based on the given type
        SyncLock _dbSyncRoot

            '*Check for every logmessage due to loglevels, based on the group variable
            If level <= Int(GetSetting(ResourceStrings.ReadResourceString(-511273508), 3)) Then

                '*Create the connection to the database file
                logFile = _dataFolder & ResourceStrings.ReadResourceString(-511273493)

                ' The log database is a separate file in _dataFolder with its own connection
                ' string.
                Dim builder As New System.Data.SQLite.SQLiteConnectionStringBuilder

                '*Try to open database file
                builder.DataSource = logFile
                ' Opening creates a missing file, so existence is tested before the connection
                ' opens to know whether the table must be created.
                builder.FailIfMissing = False
                connString = builder.ToString


                If Not File.Exists(logFile) Then

                    '*Create the connection to the database file
                    sqlcon.ConnectionString = connString
                    sqlcon.Open()
                    sqlcom = sqlcon.CreateCommand

                    '###################################################################
                    '**Create the log table
                    sql = ResourceStrings.ReadResourceString(-511273480)
                    sql &= ResourceStrings.ReadResourceString(-511273597)
                    sql &= ResourceStrings.ReadResourceString(-511273564)
                    sql &= ResourceStrings.ReadResourceString(-511273650)

                    sql &= ResourceStrings.ReadResourceString(-511278419)


                    '**Set table structure 
                    sql &= ResourceStrings.ReadResourceString(-511271618)
                    sql &= ResourceStrings.ReadResourceString(-511271715)

                    sql &= ResourceStrings.ReadResourceString(-511278419)

                    '**Create the table
                    sqlcom.CommandText = sql


                    ' Errors while creating the table are shown but not rethrown, so the insert
                    ' below is still tried.
                    Try
                        '*Execute command
                        sqlcom.ExecuteNonQuery()
                    Catch ex As System.Data.SQLite.SQLiteException
                        MsgBox(ResourceStrings.ReadResourceString(-511273623) & ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.ReadResourceString(-511276309))
                    End Try

                    '#################################################################
                    '**Save a database version
                    '*Set comandtext
                    sqlcom.CommandText = ResourceStrings.ReadResourceString(-511270936)
                    ' Stays on the command alongside the two parameters added for the insert.
                    sqlcom.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511271010), _currentVersion)


                    Try
                        '*Execute command
                        sqlcom.ExecuteNonQuery()
                    Catch ex As System.Data.SQLite.SQLiteException
                        MsgBox(ResourceStrings.ReadResourceString(-511273601) & ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.ReadResourceString(-511276309))
                    End Try
                    '#################################################################

                Else
                    '*Create the connection to the database file
                    sqlcon.ConnectionString = connString
                    sqlcon.Open()
                    sqlcom = sqlcon.CreateCommand

                End If


                '*Set the fields
                sqlcom.CommandText = ResourceStrings.ReadResourceString(-511273703)
                ' Category and message are passed as parameters, not joined into the SQL text.
                sqlcom.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511273743), category)
                sqlcom.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511273842), message)

                '*Execute the command
                canWrite = False
                ' On a timeout the connection is closed and an exception thrown; SyncLock releases
                ' _dbSyncRoot as the exception leaves, and the caller receives the exception.
                Try
                    _logWriteLock.AcquireWriterLock(_writeTimeout)
                    canWrite = True
                Catch ex As Exception
                    sqlcon.Close()
                    Throw New AppException(ResourceStrings.ReadResourceString(-511273827))
                End Try
                If canWrite Then

                    Try
                        '*Execute command
                        sqlcom.ExecuteNonQuery()

                        '*Add to the notification buffer if enabled
                        If notifyEnabled And notify Then
                            ' Entries reach the buffer only after a successful insert. When this
                            ' setting matches, a bare line break is added at most once per hour;
                            ' otherwise the full entry is appended as category, time and message.
                            If GetSetting(ResourceStrings.ReadResourceString(-511273803), -1) = ResourceStrings.ReadResourceString(-511273892) Then
                                ' Strictly older than one hour: with the last notice at 10:00, an
                                ' entry at 10:30 adds nothing and one at 11:01 adds a line and
                                ' moves the time to 11:01.
                                If _lastNotifyTime < Now.AddHours(-1) Then
                                    ProcessLogBuffer(1, String.Empty)
                                    _lastNotifyTime = Now
                                End If
                            Else
                                ProcessLogBuffer(1, category & ResourceStrings.ReadResourceString(-511273899) & Now.ToString & ResourceStrings.ReadResourceString(-511273873) & message)

                            End If
                        End If

                    Catch ex As System.Data.SQLite.SQLiteException
                        ' Insert failures are shown and not rethrown; the Finally still releases
                        ' the lock.
                        MsgBox(ResourceStrings.ReadResourceString(-511273864) & ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.ReadResourceString(-511276309))
                    Finally
                        Try
                            ' A failed release is ignored so that it cannot hide the result of the
                            ' insert.
                            _logWriteLock.ReleaseWriterLock()
                        Catch ex As Exception
                        End Try
                    End Try
                End If
                '*Cleanup this try structure
                sqlcom.Dispose()
                ' Each call opens and closes its own connection, so no connection is kept between
                ' log entries.
                sqlcon.Close()


            End If
        End SyncLock

    End Sub

    '**Convert seconds to a human readable time format
    Public Function FormatTimeTemplate(ByVal template As String, ByVal seconds As ULong) As String

        Dim result As String
        ' The ULong is widened to Double for FromSeconds; the span supplies whole days and the
        ' remaining hours, minutes and seconds.
        Dim span As TimeSpan = TimeSpan.FromSeconds(seconds)
        ' An empty template falls back to a resource string, the same one that the last step
        ' replaces with the total seconds.
        If template = String.Empty Then
            result = ResourceStrings.ReadResourceString(-511278865)
        Else
            result = template
        End If

        ' Replacements run in this fixed order, so any token containing another token has to be
        ' handled before the shorter one. This group and the next insert the parts of the span:
        ' for 90061 seconds that is 1 day, 1 hour, 1 minute and 1 second.
        result = result.Replace(ResourceStrings.ReadResourceString(-511273972), span.Days.ToString(ResourceStrings.ReadResourceString(-511273979)))
        result = result.Replace(ResourceStrings.ReadResourceString(-511273954), span.Hours.ToString(ResourceStrings.ReadResourceString(-511273979)))
        result = result.Replace(ResourceStrings.ReadResourceString(-511273961), span.Minutes.ToString(ResourceStrings.ReadResourceString(-511273979)))
        result = result.Replace(ResourceStrings.ReadResourceString(-511273952), span.Seconds.ToString(ResourceStrings.ReadResourceString(-511273979)))

        ' The same parts as above, without a format string.
        result = result.Replace(ResourceStrings.ReadResourceString(-511273927), span.Days.ToString())
        result = result.Replace(ResourceStrings.ReadResourceString(-511273935), span.Hours.ToString())
        result = result.Replace(ResourceStrings.ReadResourceString(-511273015), span.Minutes.ToString())
        result = result.Replace(ResourceStrings.ReadResourceString(-511273023), span.Seconds.ToString())

        ' Totals: dividing a ULong with / gives a Double, so these keep fractions; 90061 seconds
        ' is about 1.042 days, 25.017 hours and 1501.017 minutes before formatting.
        result = result.Replace(ResourceStrings.ReadResourceString(-511272999), (seconds / 60 / 60 / 24).ToString(ResourceStrings.ReadResourceString(-511273006)))
        result = result.Replace(ResourceStrings.ReadResourceString(-511272978), (seconds / 60 / 60).ToString(ResourceStrings.ReadResourceString(-511273006)))
        result = result.Replace(ResourceStrings.ReadResourceString(-511272985), (seconds / 60).ToString(ResourceStrings.ReadResourceString(-511273006)))
        result = result.Replace(ResourceStrings.ReadResourceString(-511272976), seconds.ToString(ResourceStrings.ReadResourceString(-511273006)))

        ' The same totals formatted with a second format string.
        result = result.Replace(ResourceStrings.ReadResourceString(-511278810), (seconds / 60 / 60 / 24).ToString(ResourceStrings.ReadResourceString(-511273079)))
        result = result.Replace(ResourceStrings.ReadResourceString(-511278709), (seconds / 60 / 60).ToString(ResourceStrings.ReadResourceString(-511273079)))
        result = result.Replace(ResourceStrings.ReadResourceString(-511277505), (seconds / 60).ToString(ResourceStrings.ReadResourceString(-511273079)))
        result = result.Replace(ResourceStrings.ReadResourceString(-511278865), seconds.ToString(ResourceStrings.ReadResourceString(-511273079)))

        Return result

    End Function


    '**Disconnect subroutine
    Public Sub DisableControls()

        '*Log entering this function
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511273084), True)


        '*Set properties so no further interaction can take place
        _inputBox.Enabled = False
        ' Disables the five interactive controls that EnableControls turns back on.
        _actionButton.Enabled = False
        _actionGroup.Enabled = False
        _settingsGroup.Enabled = False
        _dataGrid.Enabled = False

        '*Log and exit this function
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511273053), True)

    End Sub


    '**Connect subroutine
    Public Sub EnableControls()

        '*Log entering this function
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511273151), True)


        '*Set properties so user can interact with the form
        _inputBox.Enabled = True
        ' Mirror of DisableControls for the same five controls.
        _actionButton.Enabled = True
        _actionGroup.Enabled = True
        _settingsGroup.Enabled = True
        _dataGrid.Enabled = True


        '*Log and exit this function
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511273105), True)

    End Sub

    '**Arrange the controls based on the settings
    Public Sub LayoutControls()

        '*Log entering this function
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511273204), True)

        '*Initialize variables
        Dim formHeight, gridTop, groupTop As Integer
        ' Starting from the values captured at startup lets this method run any number of times
        ' without adding up the reductions below.
        formHeight = _originalHeight
        gridTop = _originalGridTop
        groupTop = _originalGroupTop


        '*Enlarge form if items are enabled, make as small as possible if they are disabled
        If GetSetting(ResourceStrings.ReadResourceString(-511273194), -1) = ResourceStrings.ReadResourceString(-511272908) Then
            ' Only the text of the info label depends on this setting; the layout does not.
            _infoLabel.Text = ResourceStrings.ReadResourceString(-511273156)
        Else
            _infoLabel.Text = ResourceStrings.ReadResourceString(-511277919)
        End If
        ' With the action group shown, the button and the group are centred as a pair with a 40 px
        ' gap: on a 600 px form with a 100 px button and a 200 px group, the pair is 340 px wide,
        ' so the button's left edge is 300 - 170 = 130 and the group's is 130 + 100 + 40 = 270.
        If GetSetting(ResourceStrings.ReadResourceString(-511273280), -1) = ResourceStrings.ReadResourceString(-511272908) Then

            _actionGroup.Visible = True
            _actionButton.Left = CInt(Int(Me.Width / 2) - Int((_actionButton.Width + _actionGroup.Width + 40) / 2))
            _actionGroup.Left = CInt(Int(Me.Width / 2) - Int((_actionButton.Width + _actionGroup.Width + 40) / 2) + _actionButton.Width + 40)
        Else

            _actionGroup.Visible = False
            ' Alone, the button is centred on the form: 300 - 50 = 250 in the same example.
            _actionButton.Left = CInt(Int(Me.Width / 2) - Int(_actionButton.Width / 2))
            ' Hiding the action row removes 50 px from the form height and moves both the grid and
            ' the settings group up by 50 px.
            formHeight -= 50
            gridTop -= 50
            groupTop -= 50
        End If
        If GetSetting(ResourceStrings.ReadResourceString(-511273263), -1) = ResourceStrings.ReadResourceString(-511272908) Then

            _settingsGroup.Visible = True
        Else

            ' The grid moves up 20 px more than the form shrinks, so the grid height computed
            ' below grows by 20 px.
            _settingsGroup.Visible = False
            formHeight = formHeight - 140
            gridTop = gridTop - 160
        End If


        If GetSetting(ResourceStrings.ReadResourceString(-511272914), -1) = ResourceStrings.ReadResourceString(-511272908) Or GetSetting(ResourceStrings.ReadResourceString(-511271986), -1) = ResourceStrings.ReadResourceString(-511272908) Then
            _dataGrid.Visible = True 'Only when the above conditions are met
        Else

            ' When the grid is hidden, a method named by a resource string is called on its data
            ' source through late binding, and the form loses another 150 px.
            If _dataGrid.DataSource IsNot Nothing Then CallByName(_dataGrid.DataSource, ResourceStrings.ReadResourceString(-511277271), CallType.Method)
            _dataGrid.Visible = False
            formHeight -= 150
        End If


        ' Assumes the grid has at least four columns, since indices 1 to 3 are used; column 3 is
        ' shown only in this mode.
        If GetSetting(ResourceStrings.ReadResourceString(-511272914), -1) = ResourceStrings.ReadResourceString(-511272908) Then
            _dataGrid.Columns.Item(1).Width = 115
            _dataGrid.Columns.Item(2).Width = 115
            _dataGrid.Columns.Item(3).Width = 50
            _dataGrid.Columns.Item(3).Visible = True
        Else

            _dataGrid.Columns.Item(1).Width = 140
            _dataGrid.Columns.Item(2).Width = 140
            _dataGrid.Columns.Item(3).Visible = False

        End If
        ' With a 600 px original height and grid top 250 and both optional sections hidden, height
        ' is 600 - 50 - 140 = 410, the grid top is 250 - 50 - 160 = 40 and the grid height is 410
        ' - 40 - 40 = 330.
        _settingsGroup.Top = groupTop
        _dataGrid.Top = gridTop
        ' Sized from the new form height that the next line sets.
        _dataGrid.Height = formHeight - gridTop - 40
        Me.Height = formHeight

        '*Log and exit this function
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511273244), True)

    End Sub

End Class
