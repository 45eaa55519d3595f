' Keeps the form's settings in a SQLite database and in an in-memory dictionary, and uses those
' settings to export records to files, fill the data grid and read lookup values and field
' definitions. UpdateArrivingCheckIn fills _settingsCache, GetSetting reads only from that cache,
' and SaveSetting writes to the database and also updates the cache for non-user settings. Each
' database method opens its own connection from _connectionString and takes _dataLock with a
' timeout before it queries. A Finally block closes the connection and releases the lock, so
' readers can overlap while a writer has sole access. BackupFiles and ExportRange build files
' under _backupRoot through ExportRecords, and BackupFiles moves _nextSyncTime forward one period
' on each run.
Imports System.Data.SQLite
Imports System.Threading
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class MainForm
  Inherits System.Windows.Forms.Form

#Region " Interface "

#End Region ' Interface

#Region " Members "

  ' Settings
  Private _settingsCache As Dictionary(Of String, String)

  ''' <summary>
  ''' Boundary that BackupFiles works back from: the newest exported period ends 30 seconds before
  ''' it, and each BackupFiles run moves it forward by one period.
  ''' </summary>
  Private _nextSyncTime As Date

  ' Used to save connection string


#End Region ' Members

#Region " Subs "

  ''' <summary>
  ''' Exports the newest N periods of records, one file per period and newest first, then deletes
  ''' this user's other files that match the export pattern. The period unit comes from a setting:
  ''' years, months, weeks (seven days) or, for any other value, days. If the report-type setting is
  ''' empty, the method only writes a log entry and returns.
  ''' </summary>
  Public Sub BackupFiles()
    WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511259570), True)
    ' The export runs only if this file exists under _backupRoot, and _backupRoot itself must
    ' exist too.
    Dim dbPath As String = _backupRoot & ResourceStrings.ReadResourceString(-511274013)
    Dim periodEnd As Date
    Dim exportDir As String
    Dim keptFiles() As String
    Dim extension As String
    Dim reportType As String
    Dim index As Integer
    Dim existingFile As String
    Dim fileCount As Integer
    Dim files() As String
    Dim periodLength As Integer
    Dim fileName As String
    Dim periodStart As Date
    Try
      reportType = GetSetting(ResourceStrings.ReadResourceString(-511259527))
      If reportType = String.Empty Then
        WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511259648), True)
      Else
        ' The list of files to keep starts with one slot. Each loop pass grows it by one, so the
        ' array always holds one more element than there are names, and the last slot stays unset
        ' and matches no path. If the loop does not run, only the empty string is left, and every
        ' file that matches the pattern is deleted.
        ReDim keptFiles(0)
        keptFiles(0) = String.Empty
        If Directory.Exists(_backupRoot) Then
          If File.Exists(dbPath) Then
            If Not Directory.Exists(_backupRoot & ResourceStrings.ReadResourceString(-511267917)) Then
              Directory.CreateDirectory(_backupRoot & ResourceStrings.ReadResourceString(-511267917))
            End If
            exportDir = _backupRoot & ResourceStrings.ReadResourceString(-511267917) & Path.DirectorySeparatorChar
            ' The file extension is read from the grouped store with the report type as the group.
            ' If there is no row, LookupValue returns an empty string, and the names and the
            ' search pattern are built without an extension.
            extension = LookupValue(reportType, ResourceStrings.ReadResourceString(-511278903), ResourceStrings.ReadResourceString(-511258664))
            ' GetSetting returns " 1" (Str adds a leading space) when the period-length setting is
            ' missing or not numeric. CInt accepts the space, so the default length is one unit.
            periodLength = CInt(GetSetting(ResourceStrings.ReadResourceString(-511268400), 1))
            ' Example with a month unit and length 1, where the boundary is T: the period runs
            ' from T−30s−1 month to T−30s, and T then moves one month later. On the next run the
            ' new period starts exactly where this one ended, so the periods of successive runs
            ' join without a gap.
            Select Case GetSetting(ResourceStrings.ReadResourceString(-511268381))
              Case ResourceStrings.ReadResourceString(-511268361)
                periodEnd = _nextSyncTime.AddSeconds(-30)
                periodStart = periodEnd.AddYears(periodLength * -1)
                ' The boundary moves forward here, before any export, so it has already advanced
                ' even if a later export fails or throws.
                _nextSyncTime = _nextSyncTime.AddYears(periodLength)
              Case ResourceStrings.ReadResourceString(-511268478)
                periodEnd = _nextSyncTime.AddSeconds(-30)
                periodStart = periodEnd.AddMonths(periodLength * -1)
                _nextSyncTime = _nextSyncTime.AddMonths(periodLength)
              Case ResourceStrings.ReadResourceString(-511268450)
                periodEnd = _nextSyncTime.AddSeconds(-30)
                periodStart = periodEnd.AddDays(periodLength * -7)
                _nextSyncTime = _nextSyncTime.AddDays(periodLength * 7)
              Case Else
                periodEnd = _nextSyncTime.AddSeconds(-30)
                periodStart = periodEnd.AddDays(periodLength * -1)
                _nextSyncTime = _nextSyncTime.AddDays(periodLength)
            End Select
            ' Int cuts off any fraction of the count setting before CInt, and the count defaults
            ' to 1. Each pass handles one period, going back in time from the newest.
            For index = 1 To CInt(Int(GetSetting(ResourceStrings.ReadResourceString(-511258644), 1)))
              fileName = exportDir & _currentUser & ResourceStrings.ReadResourceString(-511274584) & periodStart.ToString(ResourceStrings.ReadResourceString(-511258639)) & ResourceStrings.ReadResourceString(-511274584) & periodEnd.ToString(ResourceStrings.ReadResourceString(-511258639)) & ResourceStrings.ReadResourceString(-511277450) & extension
              fileCount = fileCount + 1
              ReDim Preserve keptFiles(fileCount)
              ' Names are stored in upper case so that the check against existing files below
              ' ignores letter case.
              keptFiles(fileCount - 1) = UCase(fileName)
              ' A file that already exists for a period is kept as it is and not exported again.
              If Not File.Exists(fileName) Then
                ' A success entry goes to the log only when ExportRecords returns True. A failed
                ' export writes nothing here.
                If ExportRecords(periodStart, periodEnd, reportType, fileName, ResourceStrings.ReadResourceString(-511258747)) Then
                  WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511258729) & _currentUser & ResourceStrings.ReadResourceString(-511274584) & periodStart.ToString(ResourceStrings.ReadResourceString(-511258639)) & ResourceStrings.ReadResourceString(-511274584) & periodEnd.ToString(ResourceStrings.ReadResourceString(-511258639)) & ResourceStrings.ReadResourceString(-511277450) & extension & ResourceStrings.ReadResourceString(-511258704), True)
                End If
              End If
              ' The setting is read again on each pass, and both bounds move back by one period.
              ' With days and length 2, a period ending at E next ends at E−2 days.
              Select Case GetSetting(ResourceStrings.ReadResourceString(-511268381))
                Case ResourceStrings.ReadResourceString(-511268361)
                  periodStart = periodStart.AddYears(periodLength * -1)
                  periodEnd = periodEnd.AddYears(periodLength * -1)
                Case ResourceStrings.ReadResourceString(-511268478)
                  periodStart = periodStart.AddMonths(periodLength * -1)
                  periodEnd = periodEnd.AddMonths(periodLength * -1)
                Case ResourceStrings.ReadResourceString(-511268450)
                  periodStart = periodStart.AddDays(periodLength * -7)
                  periodEnd = periodEnd.AddDays(periodLength * -7)
                Case Else
                  periodStart = periodStart.AddDays(periodLength * -1)
                  periodEnd = periodEnd.AddDays(periodLength * -1)
              End Select
            Next
            ' The search lists every file of this user with this extension. Any of them not built
            ' in this run is then removed, which leaves only the N newest periods.
            files = Directory.GetFiles(exportDir, _currentUser & ResourceStrings.ReadResourceString(-511258804) & extension)
            For Each existingFile In files
              If Array.IndexOf(keptFiles, UCase(existingFile)) < 0 Then
                File.Delete(existingFile)
              End If
            Next
          Else
            WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511258810), True)
          End If
        Else
          WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511258850), True)
        End If
      End If
    Catch ex As UnauthorizedAccessException
      ' An access error is shown to the user in a message box. Every other error is only logged,
      ' and the method goes on to write its closing log entry in all cases.
      MsgBox(ResourceStrings.ReadResourceString(-511266901), MsgBoxStyle.Exclamation, ResourceStrings.ReadResourceString(-511272082))
    Catch ex As Exception
      WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ex.Message, True)
    End Try
    WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511258921), True)
  End Sub

  ''' <summary>
  ''' Exports a single file for a start and end date taken from two settings. The dates are parsed
  ''' with one exact format, and if either fails to parse the method stops without a log entry. The
  ''' report type comes from its own setting, which is separate from the one BackupFiles uses.
  ''' </summary>
  Public Sub ExportRange()
    WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511259007), True)
    Dim dbPath As String = _backupRoot & ResourceStrings.ReadResourceString(-511274013)
    Dim rangeEnd As Date
    Dim exportDir, extension, reportType, oldFile As String
    Dim oldFiles() As String
    Dim fileName As String
    Dim rangeStart As Date
    Try
      If Directory.Exists(_backupRoot) Then
        If File.Exists(dbPath) Then
          If Not Directory.Exists(_backupRoot & ResourceStrings.ReadResourceString(-511267917)) Then
            Directory.CreateDirectory(_backupRoot & ResourceStrings.ReadResourceString(-511267917))
          End If
          reportType = GetSetting(ResourceStrings.ReadResourceString(-511258950))
          If reportType = String.Empty Then
            WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511259070), True)
          Else
            exportDir = _backupRoot & ResourceStrings.ReadResourceString(-511267917) & Path.DirectorySeparatorChar
            extension = LookupValue(reportType, ResourceStrings.ReadResourceString(-511278903), ResourceStrings.ReadResourceString(-511258664))
            ' A Nothing provider makes TryParseExact use the current culture. Both dates must
            ' match the same format string.
            If Date.TryParseExact(GetSetting(ResourceStrings.ReadResourceString(-511259120)), ResourceStrings.ReadResourceString(-511271423), Nothing, DateTimeStyles.AdjustToUniversal, rangeStart) Then
              If Date.TryParseExact(GetSetting(ResourceStrings.ReadResourceString(-511259097)), ResourceStrings.ReadResourceString(-511271423), Nothing, DateTimeStyles.AdjustToUniversal, rangeEnd) Then
                fileName = exportDir & _currentUser & ResourceStrings.ReadResourceString(-511260212) & rangeStart.ToString(ResourceStrings.ReadResourceString(-511258639)) & ResourceStrings.ReadResourceString(-511274584) & rangeEnd.ToString(ResourceStrings.ReadResourceString(-511258639)) & ResourceStrings.ReadResourceString(-511277450) & extension
                ' If a file for this exact range already exists, nothing is deleted or exported.
                If Not File.Exists(fileName) Then
                  ' Earlier range files of this user and extension are deleted before the new
                  ' export. They are already gone if ExportRecords then fails.
                  oldFiles = Directory.GetFiles(exportDir, _currentUser & ResourceStrings.ReadResourceString(-511260196) & extension)
                  For Each oldFile In oldFiles
                    File.Delete(oldFile)
                  Next
                  If ExportRecords(rangeStart, rangeEnd, reportType, fileName, ResourceStrings.ReadResourceString(-511260178)) Then
                    WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511258729) & _currentUser & ResourceStrings.ReadResourceString(-511260212) & rangeStart.ToString(ResourceStrings.ReadResourceString(-511258639)) & ResourceStrings.ReadResourceString(-511274584) & rangeEnd.ToString(ResourceStrings.ReadResourceString(-511258639)) & ResourceStrings.ReadResourceString(-511277450) & extension & ResourceStrings.ReadResourceString(-511260174), True)
                  End If
                End If
              End If
            End If
          End If
        Else
          WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511260271), True)
        End If
      Else
        WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511260320), True)
      End If
    Catch ex As UnauthorizedAccessException
      ' Access errors are shown in a message box and other errors are logged, the same as in
      ' BackupFiles.
      MsgBox(ResourceStrings.ReadResourceString(-511266901), MsgBoxStyle.Exclamation, ResourceStrings.ReadResourceString(-511272082))
    Catch ex As Exception
      WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ex.Message, True)
    End Try
    WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511260368), True)
  End Sub

  ''' <summary>
  ''' Reads rows into a four-column table and binds it to _dataGrid, but only while the form looked
  ''' up by name is open. The fourth column is True when the source value is numeric. The outer
  ''' Catch takes every exception, including those thrown inside, so this method never throws, and
  ''' on an error the grid keeps its previous data.
  ''' </summary>
  Public Sub LoadGrid()
    WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511260440), True)
    Dim row As DataRow
    Dim table As DataTable
    Dim lockTaken As Boolean
    Dim savedValue As String
    Dim command As SQLiteCommand
    Dim connection As SQLiteConnection = New SQLiteConnection()
    table = New DataTable(ResourceStrings.ReadResourceString(-511260533))
    ' DoEvents handles pending window messages before the query blocks the UI thread.
    Application.DoEvents()
    Try
      connection.ConnectionString = _connectionString
      connection.Open()
      table.Clear()
      table.Columns.Add(ResourceStrings.ReadResourceString(-511279033), GetType(String))
      table.Columns.Add(ResourceStrings.ReadResourceString(-511278983), GetType(String))
      table.Columns.Add(ResourceStrings.ReadResourceString(-511279079), GetType(String))
      table.Columns.Add(ResourceStrings.ReadResourceString(-511279071), GetType(Boolean))
      command = connection.CreateCommand()
      ' A setting chooses between two query texts. Both get the same parameter, which is set to
      ' False.
      If GetSetting(ResourceStrings.ReadResourceString(-511271986)) = ResourceStrings.ReadResourceString(-511272908) Then
        command.CommandText = ResourceStrings.ReadResourceString(-511260517)
      Else
        command.CommandText = ResourceStrings.ReadResourceString(-511259666)
      End If
      command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511269162), False)
      Dim reader As SQLiteDataReader = Nothing
      lockTaken = False
      Try
        ' If the reader lock is not taken in time, an AppException is thrown. The outer Catch
        ' closes the connection, and the grid is not touched.
        _dataLock.AcquireReaderLock(_readTimeout)
        lockTaken = True
      Catch ex As Exception
        Throw New AppException(ResourceStrings.ReadResourceString(-511259869))
      End Try
      If lockTaken Then
        Try
          reader = command.ExecuteReader()
          While reader.Read()
            row = table.NewRow()
            row(0) = reader(0)
            row(1) = reader(1)
            row(2) = reader(2)
            ' IsNumeric is False for DBNull and for text that is not a number, so those rows show
            ' False.
            If IsNumeric(reader(3)) Then
              row(3) = True
            Else
              row(3) = False
            End If
            table.Rows.Add(row)
          End While
        Catch ex As SQLiteException
          WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511259947) & ex.Message, True)
          Throw New ApplicationException(ResourceStrings.ReadResourceString(-511260020) & ex.Message)
        Catch ex As InvalidOperationException
          Throw New ApplicationException(ResourceStrings.ReadResourceString(-511259992))
        Finally
          ' The reader is closed before the lock is released. An error from the release is
          ' ignored.
          If reader IsNot Nothing Then reader.Close()
          Try
            _dataLock.ReleaseReaderLock()
          Catch ex As Exception
          End Try
        End Try
      End If
      command.Dispose()
      connection.Close()
      ' If the form is not open, the filled table is thrown away and not bound.
      If Application.OpenForms(ResourceStrings.ReadResourceString(-511279042)) IsNot Nothing Then
        _dataGrid.Columns(0).DataPropertyName = ResourceStrings.ReadResourceString(-511279033)
        _dataGrid.Columns(1).DataPropertyName = ResourceStrings.ReadResourceString(-511278983)
        _dataGrid.Columns(2).DataPropertyName = ResourceStrings.ReadResourceString(-511279079)
        _dataGrid.Columns(3).DataPropertyName = ResourceStrings.ReadResourceString(-511279071)
        _dataGrid.Enabled = False
        ' While DataSource is set, one cached setting holds a different value, and it is restored
        ' right after. Code that reads that setting during the binding sees the other value. The
        ' key must already be in the cache: if it is missing, the indexer throws, the outer Catch
        ' swallows it, and the grid stays disabled.
        savedValue = _settingsCache(ResourceStrings.ReadResourceString(-511272914))
        _settingsCache(ResourceStrings.ReadResourceString(-511272914)) = ResourceStrings.ReadResourceString(-511273892)
        _dataGrid.DataSource = table
        _settingsCache(ResourceStrings.ReadResourceString(-511272914)) = savedValue
        _dataGrid.Enabled = True
      End If
    Catch ex As Exception
      connection.Close()
    End Try
    WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511260081), True)
  End Sub

#End Region ' subs

#Region " Functions "

  ''' <summary>
  ''' Returns the value of the first row found for a key within a group and section, or an empty
  ''' string when there is no row or the value is null. A lock timeout closes the connection and
  ''' throws AppException. A SQLite error is logged and thrown again as ApplicationException.
  ''' </summary>
  Public Function LookupValue( _
    ByVal groupName As String, _
    ByVal sectionName As String, _
    ByVal key As String _
    ) As String
    WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511260063), True)
    Dim lockTaken As Boolean
    Dim value As String
    Dim command As SQLiteCommand
    Dim connection As SQLiteConnection = New SQLiteConnection()
    connection.ConnectionString = _connectionString
    ' The connection opens before the Try. If Open fails, the exception goes straight to the
    ' caller.
    connection.Open()
    value = String.Empty
    command = connection.CreateCommand()
    command.CommandText = ResourceStrings.ReadResourceString(-511260159)
    command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511276253), key)
    command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511261300), groupName)
    command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511261282), sectionName)
    lockTaken = False
    Dim reader As SQLiteDataReader
    Try
      _dataLock.AcquireReaderLock(_readTimeout)
      lockTaken = True
    Catch ex As Exception
      connection.Close()
      Throw New AppException(ResourceStrings.ReadResourceString(-511261280))
    End Try
    If lockTaken Then
      Try
        reader = command.ExecuteReader()
        ' Read moves to the first row. HasRows is True when the result has any row, and further
        ' rows are ignored.
        reader.Read()
        If reader.HasRows Then
          If IsDBNull(reader(0)) Then
            value = String.Empty
          Else
            value = CStr(reader(0))
          End If
        End If
        reader.Close()
      Catch ex As SQLiteException
        WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511261345) & ex.Message, True)
        Throw New ApplicationException(ResourceStrings.ReadResourceString(-511261324) & ex.Message)
      Finally
        ' The Finally runs on success and on error, so the command is disposed, the connection
        ' closed and the lock released either way.
        command.Dispose()
        connection.Close()
        Try
          _dataLock.ReleaseReaderLock()
        Catch ex As Exception
        End Try
      End Try
    End If
    LookupValue = value
    WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511261411), True)
  End Function

  ''' <summary>
  ''' Answers only from _settingsCache and never touches the database, so UpdateArrivingCheckIn must
  ''' have filled the cache first. A negative default means there is no default: the cached text is
  ''' returned as it is, or an empty string if the key is missing. A default of zero or more
  ''' requires a numeric value. For example, "5" is returned as "5", while "abc" or a missing key
  ''' with default 1 gives Str(1), which is " 1" with a leading space.
  ''' </summary>
  Public Function GetSetting( _
    ByVal key As String, _
    Optional ByVal defaultValue As Long = -1 _
    ) As String
    If _settingsCache.ContainsKey(key) Then
      If defaultValue < 0 Then
        Return _settingsCache(key)
      Else
        If IsNumeric(_settingsCache(key)) Then
          Return _settingsCache(key)
        Else
          Return Str(defaultValue)
        End If
      End If
    Else
      If defaultValue < 0 Then
        Return String.Empty
      Else
        Return Str(defaultValue)
      End If
    End If
  End Function

  ''' <summary>
  ''' Reads one setting by key straight from the database and skips the cache, so it sees values
  ''' saved as user settings, which never enter the cache. When no row is found it returns an empty
  ''' string.
  ''' </summary>
  Public Function FetchSetting( _
    ByVal key As String _
    ) As String
    WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511261380), True)
    Dim lockTaken As Boolean
    Dim value As String
    Dim command As SQLiteCommand
    Dim connection As SQLiteConnection = New SQLiteConnection()
    connection.ConnectionString = _connectionString
    connection.Open()
    value = String.Empty
    command = connection.CreateCommand()
    command.CommandText = ResourceStrings.ReadResourceString(-511261473)
    command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511276253), key)
    lockTaken = False
    Dim reader As SQLiteDataReader
    Try
      _dataLock.AcquireReaderLock(_readTimeout)
      lockTaken = True
    Catch ex As Exception
      connection.Close()
      Throw New AppException(ResourceStrings.ReadResourceString(-511261546))
    End Try
    If lockTaken Then
      Try
        reader = command.ExecuteReader()
        reader.Read()
        ' A null value is not turned into an empty string here, unlike in LookupValue. CStr on
        ' DBNull raises InvalidCastException, which the Catch does not handle, so it goes to the
        ' caller after the Finally has run.
        If reader.HasRows Then value = CStr(reader(0))
        reader.Close()
      Catch ex As SQLiteException
        WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511261601) & ex.Message, True)
        Throw New ApplicationException(ResourceStrings.ReadResourceString(-511261577) & ex.Message)
      Finally
        command.Dispose()
        connection.Close()
        Try
          _dataLock.ReleaseReaderLock()
        Catch ex As Exception
        End Try
      End Try
    End If
    FetchSetting = value
    WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511261654), True)
  End Function

  ''' <summary>
  ''' Insert values to 'settings' table. If the setting's already in a table,
  ''' the procedure is going to update it.
  ''' Settings cache is updated here
  ''' </summary>
  ''' <param name="key">Key</param>
  ''' <param name="value">Value</param>
  Public Function SaveSetting( _
    ByVal isUserSetting As Boolean, _
    ByVal key As String, _
    ByVal value As String _
    ) As Boolean
    Dim result As Boolean
    WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511260724), True)
    Dim lockTaken As Boolean
    Dim command As SQLiteCommand
    Dim connection As SQLiteConnection = New SQLiteConnection()
    connection.ConnectionString = _connectionString
    connection.Open()
    command = connection.CreateCommand()
    command.CommandText = ResourceStrings.ReadResourceString(-511260689)
    ' The user-setting flag is stored with the row, and UpdateArrivingCheckIn loads only rows
    ' where it is False.
    command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511276272), isUserSetting)
    command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511276253), key)
    command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511276345), value)
    lockTaken = False
    Try
      ' The writer lock waits for all current readers to finish and blocks new ones while the
      ' write runs. A timeout closes the connection and throws AppException.
      _dataLock.AcquireWriterLock(_writeTimeout)
      lockTaken = True
    Catch ex As Exception
      connection.Close()
      Throw New AppException(ResourceStrings.ReadResourceString(-511260848))
    End Try
    If lockTaken Then
      Try
        command.ExecuteNonQuery()
        result = True
        ' The cache changes only after the write succeeds, and only for non-user settings, so it
        ' stays in line with what UpdateArrivingCheckIn would load. On a SQLite error the method
        ' returns False and the cache is left as it was.
        If Not isUserSetting Then
          If _settingsCache.ContainsKey(key) Then
            _settingsCache(key) = value
          Else
            _settingsCache.Add(key, value)
          End If
        End If
      Catch ex As SQLiteException
        WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511260914) & ex.Message, True)
        result = False
      Finally
        command.Dispose()
        connection.Close()
        Try
          _dataLock.ReleaseWriterLock()
        Catch ex As Exception
        End Try
      End Try
    End If
    SaveSetting = result
    WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511260889), True)
  End Function

  ''' <summary>
  ''' Return a string stored under a given setting name
  ''' </summary>
  ''' <param name="name">Name of a setting</param>
  ''' <param name="part">1 for the first column, 2 for the second, 3 for both joined with a separator</param>
  Public Function ReadSetting( _
    ByVal name As String, _
    Optional ByVal part As Integer = 3 _
    ) As String
    WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511260967), True)
    Dim value As String
    Dim lockTaken As Boolean
    Dim command As SQLiteCommand
    Dim connection As SQLiteConnection = New SQLiteConnection()
    connection.ConnectionString = _connectionString
    connection.Open()
    value = String.Empty
    command = connection.CreateCommand()
    command.CommandText = ResourceStrings.ReadResourceString(-511260934)
    command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511263388), name)
    lockTaken = False
    Dim reader As SQLiteDataReader
    Try
      _dataLock.AcquireReaderLock(_readTimeout)
      lockTaken = True
    Catch ex As Exception
      value = String.Empty
      connection.Close()
    End Try
    If lockTaken Then
      Try
        reader = command.ExecuteReader()
        reader.Read()
        If reader.HasRows Then
          Select Case part
            Case 1
              value = CStr(reader(0))
            Case 2
              value = CStr(reader(1))
            Case 3
              If reader(0) = String.Empty Then
                value = CStr(reader(1))
              Else
                value = CStr(reader(0) + ResourceStrings.ReadResourceString(-511265482) + reader(1))
              End If
          End Select
          ' The combined value goes to the log only for part 3.
          If part = 3 Then WriteLogEntry(ResourceStrings.ReadResourceString(-511272387), ResourceStrings.ReadResourceString(-511261002) & value & ResourceStrings.ReadResourceString(-511258704), True)
        End If
        reader.Close()
      Catch ex As SQLiteException
        WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511261073) & ex.Message, True)
        ' A SQLite error is logged and returns an empty string instead of throwing.
        value = String.Empty
      Finally
        command.Dispose()
        connection.Close()
        Try
          _dataLock.ReleaseReaderLock()
        Catch ex As Exception
        End Try
      End Try
    End If
    ReadSetting = value
    WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511261158), True)
  End Function

  ''' <summary>
  ''' Loads the non-user settings of the local database, the rows FetchSetting reads and SaveSetting
  ''' writes, into the cache that GetSetting reads; it prepares the form at start and again after a
  ''' sync changed the settings. A database error is logged and gives False, the cache unchanged.
  ''' </summary>
  Public Function UpdateArrivingCheckIn() As Boolean
    Dim result As Boolean = False
    ' The rows are read into a new dictionary, and the cache is replaced only after the whole read
    ' succeeds, so GetSetting never sees a half-loaded set. If a key appears twice, the later row
    ' overwrites the earlier one.
    Dim loaded As New Dictionary(Of String, String)
    Dim lockTaken As Boolean
    Dim command As SQLiteCommand
    Dim connection As SQLiteConnection = New SQLiteConnection()
    connection.ConnectionString = _connectionString
    connection.Open()
    command = connection.CreateCommand()
    command.CommandText = "SELECT [Key], Value FROM Setting WHERE IsUserSetting = @IsUserSetting"
    command.Parameters.AddWithValue("@IsUserSetting", False)
    lockTaken = False
    Dim reader As SQLiteDataReader
    Try
      _dataLock.AcquireReaderLock(_readTimeout)
      lockTaken = True
    Catch ex As Exception
      connection.Close()
      ' A lock timeout throws AppException and does not return False. The existing cache stays as
      ' it was.
      Throw New AppException(ResourceStrings.ReadResourceString(-511261546))
    End Try
    If lockTaken Then
      Try
        reader = command.ExecuteReader()
        While reader.Read()
          If IsDBNull(reader(1)) Then
            loaded(CStr(reader(0))) = String.Empty
          Else
            loaded(CStr(reader(0))) = CStr(reader(1))
          End If
        End While
        reader.Close()
        _settingsCache = loaded
        result = True
      Catch ex As SQLiteException
        WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511261601) & ex.Message, True)
      Finally
        command.Dispose()
        connection.Close()
        Try
          _dataLock.ReleaseReaderLock()
        Catch ex As Exception
        End Try
      End Try
    End If
    Return result
  End Function

  ''' <summary>
  ''' Field definitions of a group and section as five parallel arrays: 0 name, 1 text before the
  ''' value (or its source), 2 text after it (or its length), 3 type, 4 format. A field is stored as
  ''' one row of the grouped store that LookupValue reads: its key is the field's position (1, 2,
  ''' ...) and its value the five parts joined by tabs. Rows with other keys are the group's
  ''' settings, not fields. No field gives five empty arrays; a lock timeout throws AppException.
  ''' </summary>
  Public Function ReadFieldDefinitions( _
    ByVal groupName As String, _
    ByVal sectionName As String _
    ) As String()()
    ' The sorted dictionary orders fields by their numeric key, so the output follows position
    ' order whatever order the rows arrive in. Gaps close up: keys 1 and 3 become indexes 0 and 1.
    ' Keys that convert to the same integer, such as "2" and "02", overwrite each other, and the
    ' last row wins.
    Dim fields As New SortedDictionary(Of Integer, String())
    Dim result(4)() As String
    Dim lockTaken As Boolean
    Dim command As SQLiteCommand
    Dim connection As SQLiteConnection = New SQLiteConnection()
    connection.ConnectionString = _connectionString
    connection.Open()
    command = connection.CreateCommand()
    command.CommandText = ResourceStrings.ReadResourceString(-511255401)
    command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511261300), groupName)
    command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511261282), sectionName)
    lockTaken = False
    Dim reader As SQLiteDataReader
    Try
      _dataLock.AcquireReaderLock(_readTimeout)
      lockTaken = True
    Catch ex As Exception
      connection.Close()
      Throw New AppException(ResourceStrings.ReadResourceString(-511261280))
    End Try
    If lockTaken Then
      Try
        reader = command.ExecuteReader()
        ' Columns: group, section, key, value.
        While reader.Read()
          ' And is not short-circuiting, so both tests run on every row. Rows whose key is not
          ' numeric, or whose value is null, are skipped as settings.
          If IsNumeric(reader(2)) And Not IsDBNull(reader(3)) Then
            fields(CInt(reader(2))) = CStr(reader(3)).Split(ControlChars.Tab)
          End If
        End While
        reader.Close()
      Catch ex As SQLiteException
        WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511261345) & ex.Message, True)
        Throw New ApplicationException(ResourceStrings.ReadResourceString(-511261324) & ex.Message)
      Finally
        command.Dispose()
        connection.Close()
        Try
          _dataLock.ReleaseReaderLock()
        Catch ex As Exception
        End Try
      End Try
    End If
    For part As Integer = 0 To 4
      ' With no fields, the upper bound is −1, so each of the five arrays has zero length and none
      ' is Nothing.
      result(part) = New String(fields.Count - 1) {}
    Next
    Dim index As Integer = 0
    For Each parts As String() In fields.Values
      For part As Integer = 0 To 4
        ' A value with fewer than five tab-separated parts leaves the remaining arrays empty. For
        ' example, "Name<tab>Pre" fills parts 0 and 1 and leaves parts 2 to 4 as empty strings.
        ' Parts after the fifth are dropped.
        If part <= UBound(parts) Then
          result(part)(index) = parts(part)
        Else
          result(part)(index) = String.Empty
        End If
      Next
      index += 1
    Next
    Return result
  End Function

#End Region

End Class
