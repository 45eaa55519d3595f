' Imports a marker-delimited text file into a SQLite database under a shared writer lock and one
' transaction. RunImport takes the file path and a field specification from settings, skips a file
' whose creation and write times match the stored stamp, and runs preparatory statements. It then
' feeds the file line by line through a state machine that finds header and record markers with
' FindMarker, using markers decoded by UnescapeText. Each finished record becomes column values
' taken by position, separator, marker or compiled script, and is inserted. Afterwards it checks a
' count against a configured limit, copies rows whose keys clash under fresh keys, and commits or
' rolls back.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when the parse finished and the transaction was committed. It returns
    ''' False when a setting or the import folder is missing, when the file is unchanged since the
    ''' last run, when the count exceeds the limit, or when a step throws. Exceptions raised in the
    ''' body are caught inside the method and turned into a False result, so callers get a Boolean
    ''' rather than an exception for those failures.
    ''' </summary>
    Public Function RunImport() As Boolean
        'Loops through the records in the import file and adds them to the database
        '----------------------------------------------------------------
        Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511268845), True)

        Dim piece As String
        Dim deleteAfterImport As Boolean
        Dim useHeaderMarkers As Boolean
        Dim columnIndex As Integer
        ' Set on the pass where a record's field text is complete, so that the record is inserted
        ' on that same pass; it is cleared again after the insert.
        Dim recordReady As Boolean
        ' Record-section progress flags for the start, fields start, fields end and end markers.
        ' Each is set either by a match or at once when its marker is configured empty. Only the
        ' two field flags are cleared after each record, so recordStartFound and recordEndFound
        ' hold for the rest of the file.
        Dim recordFieldsEndFound As Boolean
        Dim recordFieldsStartFound As Boolean
        Dim recordEndFound As Boolean
        Dim recordStartFound As Boolean
        Dim lastCount As Integer
        Dim fileTime As DateTime
        ' Holds one script per column, is compiled once before parsing, and is then called by
        ' column name, once per record for each script-sourced column and once per extracted value
        ' when scripts exist.
        Dim compiler As New SourceCompiler
        ' Four parallel arrays filled by ReadFieldDefinitions and indexed by the same column
        ' number. Entry 0 holds the column names used in SQL and as script names. Entry 1 holds
        ' the value source: a position, a heading name, a start marker or a script. Entry 2 holds
        ' a length, separator, end marker or flag. Entry 3 holds a flag compared with resource
        ' texts.
        Dim columnSpec(3)() As String
        Dim fileStamp As String
        ' Unconsumed text of the current line. Matched markers are cut off its front, and a new
        ' line is read only once the buffer is empty.
        Dim lineBuffer As String
        ' Position of the earliest marker found in lineBuffer during the current pass. A marker
        ' matches only when its own position equals this value, so markers are consumed strictly
        ' in the order they appear in the text.
        Dim nearestPos As Integer
        ' Tracks whether the writer lock was obtained, so that the guarded statement runs only
        ' after a successful acquire.
        Dim lockTaken As Boolean
        Dim headerRead As Boolean
        ' Header progress flags, set like the record flags but never cleared, so a header section
        ' is recognised at most once per file. headerRead separately records that the heading line
        ' has been turned into column positions.
        Dim headerFieldsEndFound As Boolean
        Dim headerFieldsStartFound As Boolean
        Dim headerEndFound As Boolean
        Dim headerStartFound As Boolean
        Dim success As Boolean
        Dim importSpec As String
        Dim fileChanged As Boolean
        ' Section flags. When both are False and nothing matched on a pass, any gathered text is
        ' discarded.
        Dim inRecordSection As Boolean
        Dim inHeaderSection As Boolean
        ' True only between a fields start marker and its end. While it holds, unmatched buffer
        ' text belongs to the current header or record and is appended to recordText.
        Dim collectingText As Boolean
        Dim headerSetting As String
        Dim deleteSetting As String
        Dim lastStamp As String
        ' Number of passes since the last match or consumed buffer. The loop stops when it reaches
        ' five, and the import is then marked as failed.
        Dim idleCount As Integer
        ' Accumulates the field text of the current heading or record between its field markers,
        ' including the line breaks of multi-line blocks.
        Dim recordText As String
        ' Running total of rows reported by the record inserts, kept as text. Adding the Integer
        ' from ExecuteNonQuery with += converts numerically under VB's loose typing, and the sum
        ' is stored back as text for the final log entry.
        Dim insertedCount As String
        Dim hasScripts As Boolean
        ' Set when a marker was consumed during the current pass. No other marker is then tried
        ' against the shortened buffer until the next pass, and the fallback handling of unmatched
        ' text is skipped.
        Dim matched As Boolean
        Dim command As SQLite.SQLiteCommand
        ' One connection object that is opened twice: first for the preparatory statements, then
        ' for the locked import.
        Dim connection As New SQLite.SQLiteConnection
        Dim sql As String
        Dim dataReader As SQLite.SQLiteDataReader
        ' Starts as Nothing and is set back to Nothing right after commit. The error handler rolls
        ' back only while it is not Nothing.
        Dim transaction As SQLite.SQLiteTransaction = Nothing

        '----------------------------------------------------------------
        matched = False
        inHeaderSection = False
        headerRead = False
        inRecordSection = False
        collectingText = False
        recordReady = False

        recordText = String.Empty
        lineBuffer = String.Empty

        idleCount = 0
        nearestPos = 0

        ' Placeholder until the file is found. It is saved only when fileChanged becomes True,
        ' which first requires the real stamp to have been computed.
        fileStamp = Now.ToString()

        fileChanged = False
        headerStartFound = False
        headerEndFound = False
        headerFieldsStartFound = False
        headerFieldsEndFound = False
        recordStartFound = False
        recordEndFound = False
        recordFieldsStartFound = False
        recordFieldsEndFound = False
        hasScripts = False
        success = False

        '----------------------------------------------------------------
        'Get the import specification
        importSpec = Me.GetSetting(ResourceStrings.ReadResourceString(-511267895), -1)

        Dim recordFieldsEndPos As Integer
        Dim recordFieldsStartPos As Integer
        Dim recordEndPos As Integer
        Dim recordStartPos As Integer
        Dim headerFieldsEndPos As Integer
        Dim headerFieldsStartPos As Integer
        Dim headerEndPos As Integer
        Dim headerStartPos As Integer
        Dim importFile As String
        Dim index As Integer
        Dim position As Integer
        Dim skipRecord As Boolean
        Dim endPos As Integer
        Dim hasValue As Boolean
        Dim startPos As Integer
        Dim value As String
        Dim parts As String()
        Dim result As Object
        Dim keyColumn As Integer
        Dim paramName As String
        Dim fileReader As System.IO.StreamReader
        Dim recordFieldsEnd As String
        Dim recordFieldsStart As String
        Dim recordEnd As String
        Dim recordStart As String
        Dim fieldSeparator As String
        Dim headerFieldsEnd As String
        Dim headerFieldsStart As String
        Dim headerEnd As String
        Dim headerStart As String
        Dim schemaTable As System.Data.DataTable
        Dim separator As String
        Dim schemaRow As System.Data.DataRow
        Dim rowIndex As Integer
        Dim fieldIndex As Integer
        Dim keySuffix As String
        Dim suffixCount As Integer
        Dim sourceColumns As System.Data.DataTable
        Dim targetColumns As System.Data.DataTable
        Dim insertSql As String
        Dim insertValues As String
        Dim newKey As String
        Dim found As Boolean
        Dim sourceRestrictions As String()
        Dim targetRestrictions As String()
        Dim columnRow As System.Data.DataRow
        Dim keyCommand As SQLite.SQLiteCommand
        Dim checkCommand As SQLite.SQLiteCommand
        Dim insertCommand As SQLite.SQLiteCommand
        Dim keyReader As SQLite.SQLiteDataReader
        Dim checkReader As SQLite.SQLiteDataReader

        ' Every exception that escapes the steps below lands in one of the two handlers at the end
        ' of the method and becomes a False result. Only ApplicationException is logged there.
        Try
            If importSpec = String.Empty Then
                'No import file was specified.  Exiting
                Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511267888), True)
            Else
                Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511272387), ResourceStrings.ReadResourceString(-511267938), True)

                ' _backupRoot must already exist. Only the import subfolder beneath it is created
                ' on demand, so a missing root skips the import with just a log entry.
                If System.IO.Directory.Exists(_backupRoot) Then
                    If Not System.IO.Directory.Exists(_backupRoot & ResourceStrings.ReadResourceString(-511267917)) Then
                        System.IO.Directory.CreateDirectory(_backupRoot & ResourceStrings.ReadResourceString(-511267917))
                    End If

                    If Me.GetSetting(ResourceStrings.ReadResourceString(-511268018), -1) = String.Empty Then
                        'No import file name was specified.  Exiting
                        Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511268013), True)
                    Else
                        ' The path is built by plain concatenation. Any separator between
                        ' _backupRoot and the subfolder text must come from those values
                        ' themselves; only the separator before the file name is added here.
                        importFile = _backupRoot & ResourceStrings.ReadResourceString(-511267917) & System.IO.Path.DirectorySeparatorChar & Me.GetSetting(ResourceStrings.ReadResourceString(-511268018), -1)

                        ' Stamp saved by the previous run. It is read with FetchSetting, and
                        ' SaveSetting writes the new value at the end of the method.
                        lastStamp = Me.FetchSetting(ResourceStrings.ReadResourceString(-511271150))

                        If System.IO.File.Exists(importFile) Then
                            '----------------------------------------------------------------
                            'Get the file properties and compare them to the last time the file was imported
                            fileTime = System.IO.File.GetCreationTime(importFile)
                            ' The stamp is the creation time and the last write time, both
                            ' formatted with the same resource format and joined by a resource
                            ' separator. Replacing or rewriting the file therefore changes the
                            ' stamp. Equal stamps mean nothing is imported and False is returned.
                            fileStamp = fileTime.ToString(ResourceStrings.ReadResourceString(-511271423))

                            fileTime = System.IO.File.GetLastWriteTime(importFile)
                            fileStamp = fileStamp & ResourceStrings.ReadResourceString(-511268079) & fileTime.ToString(ResourceStrings.ReadResourceString(-511271423))

                            ' Any difference counts as modified, including an empty stored stamp
                            ' on the first run. fileChanged causes the new stamp to be saved even
                            ' if the import later fails, so an unchanged file is not retried.
                            If fileStamp <> lastStamp Then
                                'Modified
                                fileChanged = True

                                ' This first Open serves only the preparatory statements, and the
                                ' connection is closed again before the file is parsed.
                                connection.ConnectionString = _connectionString
                                connection.Open()

                                ' For each schema row, a Strings function chosen by name is
                                ' applied to field 3. The row triggers a statement only when that
                                ' result equals one resource text and field 2 equals the text
                                ' later used as the target table restriction.
                                schemaTable = connection.GetSchema(ResourceStrings.ReadResourceString(-511268055))
                                For Each schemaRow In schemaTable.Rows
                                    Dim lateArgs As Object() = {schemaRow(3)}
                                    Dim copyBack As Boolean() = {True}
                                    ' LateGet invokes the named Strings member with schemaRow(3)
                                    ' as its only argument. copyBack allows a ByRef parameter to
                                    ' hand back a changed value, which the next lines copy into
                                    ' the row.
                                    Dim tableKind As Object = CompilerServices.NewLateBinding.LateGet(Nothing, GetType(Strings), ResourceStrings.ReadResourceString(-511268058), lateArgs, Nothing, Nothing, copyBack)
                                    If copyBack(0) Then
                                        schemaRow(3) = lateArgs(0)
                                    End If

                                    If tableKind = ResourceStrings.ReadResourceString(-511268046) Then
                                        If schemaRow(2).ToString() = ResourceStrings.ReadResourceString(-511268146) Then
                                            command = connection.CreateCommand()
                                            command.CommandText = ResourceStrings.ReadResourceString(-511268142)

                                            lockTaken = False

                                            Try
                                                Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511272387), ResourceStrings.ReadResourceString(-511268109), True)
                                                ' The writer lock is taken around each statement
                                                ' separately. A failure to acquire it within
                                                ' _writeTimeout is logged and turned into
                                                ' AppException, which abandons the whole run through
                                                ' the outer handler.
                                                _dataLock.AcquireWriterLock(_writeTimeout)
                                                lockTaken = True
                                            Catch ex As Exception
                                                Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511272387), ResourceStrings.ReadResourceString(-511268177), True)
                                                Throw New AppException(ResourceStrings.ReadResourceString(-511268267))
                                            End Try

                                            If lockTaken Then
                                                ' Statement errors are logged and rethrown as
                                                ' ApplicationException. The Finally releases the
                                                ' lock whether or not the statement succeeded, and a
                                                ' failure to release is ignored.
                                                Try
                                                    command.ExecuteNonQuery()
                                                Catch ex As SQLite.SQLiteException
                                                    Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511268327) & ex.Message, True)
                                                    Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511268302) & ex.Message)
                                                Finally
                                                    Try
                                                        _dataLock.ReleaseWriterLock()
                                                    Catch ex As Exception
                                                    End Try
                                                End Try
                                            End If
                                        End If
                                    End If
                                Next

                                '----------------------------------------------------------------
                                'Get a list of columns to check
                                columnSpec = Me.ReadFieldDefinitions(importSpec, ResourceStrings.ReadResourceString(-511277524))

                                ' columnIndex starts at the column count, for example 3 for
                                ' columns 0 to 2. The loop then visits indices 2, 1 and 0,
                                ' appending a fragment for each column whose entry 3 equals the
                                ' resource flag, so the fragments appear in reverse column order.
                                columnIndex = UBound(columnSpec(0)) + 1

                                command = connection.CreateCommand()
                                sql = ResourceStrings.ReadResourceString(-511269424)
                                sql &= ResourceStrings.ReadResourceString(-511278562)
                                sql &= ResourceStrings.ReadResourceString(-511271479)
                                sql &= ResourceStrings.ReadResourceString(-511271465)
                                sql &= ResourceStrings.ReadResourceString(-511271436)

                                While columnIndex > 0
                                    If columnSpec(3)(columnIndex - 1) = ResourceStrings.ReadResourceString(-511268639) Then
                                        sql = sql & ResourceStrings.ReadResourceString(-511269387) & columnSpec(0)(columnIndex - 1) & ResourceStrings.ReadResourceString(-511269490)
                                    End If
                                    columnIndex -= 1
                                End While
                                sql &= ResourceStrings.ReadResourceString(-511278419)

                                command.CommandText = sql

                                ' The lock is held for this one statement only. If it cannot be
                                ' taken, AppException ends the run before the import file is
                                ' opened.
                                lockTaken = False
                                Try
                                    _dataLock.AcquireWriterLock(_writeTimeout)
                                    lockTaken = True
                                Catch ex As Exception
                                    Throw New AppException(ResourceStrings.ReadResourceString(-511269487))
                                End Try

                                If lockTaken Then
                                    Try
                                        command.ExecuteNonQuery()
                                    Catch ex As SQLite.SQLiteException
                                        Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511269561) & ex.Message, True)
                                        Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511269518) & ex.Message)
                                    Finally
                                        Try
                                            _dataLock.ReleaseWriterLock()
                                        Catch ex As Exception
                                        End Try
                                    End Try
                                End If

                                ' Closed so that the parsing phase starts from a fresh Open made
                                ' under the writer lock, which is then held until the import ends.
                                connection.Close()
                                '----------------------------------------------------------------

                                '----------------------------------------------------------------
                                'Check to see if the file should be deleted once it has been imported
                                deleteSetting = Me.GetSetting(ResourceStrings.ReadResourceString(-511269614), -1)
                                ' Deletion is enabled only by an exact match with the resource
                                ' text; any other value, including empty, keeps the file.
                                If deleteSetting = ResourceStrings.ReadResourceString(-511272908) Then
                                    deleteAfterImport = True
                                Else
                                    deleteAfterImport = False
                                End If

                                '----------------------------------------------------------------
                                'Check to see if the file has a header section
                                headerSetting = Me.LookupValue(importSpec, ResourceStrings.ReadResourceString(-511277524), ResourceStrings.ReadResourceString(-511269576))
                                ' Header markers are used only on an exact match. Otherwise the
                                ' header scan is skipped and record markers are searched from the
                                ' first line.
                                If headerSetting = ResourceStrings.ReadResourceString(-511272908) Then
                                    useHeaderMarkers = True
                                Else
                                    useHeaderMarkers = False
                                End If

                                '----------------------------------------------------------------
                                'Get the markers
                                headerStart = Me.UnescapeText(Me.LookupValue(importSpec, ResourceStrings.ReadResourceString(-511277524), ResourceStrings.ReadResourceString(-511269577)))
                                headerEnd = Me.UnescapeText(Me.LookupValue(importSpec, ResourceStrings.ReadResourceString(-511277524), ResourceStrings.ReadResourceString(-511269680)))
                                headerFieldsStart = Me.UnescapeText(Me.LookupValue(importSpec, ResourceStrings.ReadResourceString(-511277524), ResourceStrings.ReadResourceString(-511269657)))
                                headerFieldsEnd = Me.UnescapeText(Me.LookupValue(importSpec, ResourceStrings.ReadResourceString(-511277524), ResourceStrings.ReadResourceString(-511269745)))
                                ' Used to split the heading line into names, and as the fallback
                                ' separator for delimited columns that give none of their own, but
                                ' only after a heading line has been read.
                                fieldSeparator = Me.UnescapeText(Me.LookupValue(importSpec, ResourceStrings.ReadResourceString(-511277524), ResourceStrings.ReadResourceString(-511269739)))
                                recordStart = Me.UnescapeText(Me.LookupValue(importSpec, ResourceStrings.ReadResourceString(-511277524), ResourceStrings.ReadResourceString(-511269712)))
                                recordEnd = Me.UnescapeText(Me.LookupValue(importSpec, ResourceStrings.ReadResourceString(-511277524), ResourceStrings.ReadResourceString(-511269798)))
                                recordFieldsStart = Me.UnescapeText(Me.LookupValue(importSpec, ResourceStrings.ReadResourceString(-511277524), ResourceStrings.ReadResourceString(-511269790)))
                                recordFieldsEnd = Me.UnescapeText(Me.LookupValue(importSpec, ResourceStrings.ReadResourceString(-511277524), ResourceStrings.ReadResourceString(-511269877)))

                                '----------------------------------------------------------------
                                'Open the import file
                                fileReader = System.IO.File.OpenText(importFile)

                                '----------------------------------------------------------------
                                lockTaken = False
                                Try
                                    _dataLock.AcquireWriterLock(_writeTimeout)
                                    lockTaken = True
                                Catch ex As Exception
                                    fileReader.Close()
                                    Throw New AppException(ResourceStrings.ReadResourceString(-511269870))
                                End Try

                                If lockTaken Then
                                    Try
                                        ' Controls are disabled and the progress form shown while
                                        ' the lock is held; DoEvents lets the form paint. Each way
                                        ' out of this block re-enables the controls, either after
                                        ' rollback or commit, or in the error handler.
                                        Me.DisableControls()

                                        My.Forms.SplashForm.Show()
                                        My.Forms.SplashForm.SetMessage(ResourceStrings.ReadResourceString(-511268922))
                                        Application.DoEvents()

                                        connection.ConnectionString = _connectionString
                                        connection.Open()

                                        Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511268892), True)

                                        ' Everything from here to the commit runs in this one
                                        ' transaction on this connection: the record inserts, the
                                        ' count check and the key renaming.
                                        transaction = connection.BeginTransaction()

                                        command = connection.CreateCommand()
                                        ' First half of the record insert: the column list from
                                        ' entry 0, with a resource separator before every name
                                        ' except the first.
                                        sql = ResourceStrings.ReadResourceString(-511268959)
                                        For index = 0 To UBound(columnSpec(0))
                                            If index > 0 Then
                                                sql &= ResourceStrings.ReadResourceString(-511269053)
                                            End If

                                            sql = sql & ResourceStrings.ReadResourceString(-511269028) & columnSpec(0)(index) & ResourceStrings.ReadResourceString(-511269036)
                                        Next
                                        sql &= ResourceStrings.ReadResourceString(-511269012)

                                        For index = 0 To UBound(columnSpec(0))
                                            If columnSpec(2)(index) = ResourceStrings.ReadResourceString(-511277919) Then
                                                keyColumn = index + 1
                                            End If

                                            If index > 0 Then
                                                sql &= ResourceStrings.ReadResourceString(-511269053)
                                            End If

                                            ' Record insert parameters are numbered from 1 in
                                            ' column order (prefix and 1, prefix and 2, and so
                                            ' on), matching the names bound per record. The
                                            ' column-copy insert built later numbers its own
                                            ' parameters from 0.
                                            paramName = ResourceStrings.ReadResourceString(-511269002) & (index + 1).ToString()
                                            sql &= paramName

                                            ' Each column is registered with the script compiler
                                            ' under its name. When the name's last seven
                                            ' characters equal a resource text, those seven are
                                            ' removed first, and the same trimming is applied
                                            ' wherever the script is called.
                                            If Strings.Right(columnSpec(0)(index), 7) = ResourceStrings.ReadResourceString(-511268611) Then
                                                compiler.AddSource(Mid(columnSpec(0)(index), 1, Len(columnSpec(0)(index)) - 7), columnSpec(1)(index))
                                            Else
                                                compiler.AddSource(columnSpec(0)(index), columnSpec(1)(index))
                                            End If

                                            ' Any column whose source starts with the resource
                                            ' script marker makes hasScripts True. That enables
                                            ' compilation and also the per-value script calls for
                                            ' every non-script column.
                                            If Mid(columnSpec(1)(index), 1, 1) = ResourceStrings.ReadResourceString(-511276764) Then
                                                hasScripts = True
                                            End If
                                        Next
                                        sql &= ResourceStrings.ReadResourceString(-511269116)
                                        command.CommandText = sql
                                        insertedCount = "0"

                                        If hasScripts Then
                                            Try
                                                ' Compiled once before any line is read, so a
                                                ' compile failure ends the import before parsing
                                                ' starts.
                                                compiler.Compile()

                                                If compiler.GetErrors().Count <> 0 Then
                                                    ' The logged text is the first error's message,
                                                    ' taken from two characters after the first
                                                    ' occurrence of a resource separator. If the
                                                    ' separator is absent, InStr returns 0 and Mid
                                                    ' starts at the second character. The exception
                                                    ' thrown next is caught by the Catch below, logged
                                                    ' again and rethrown with a different prefix.
                                                    Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511269098) & Mid(compiler.GetErrors()(0).ToString(), InStr(compiler.GetErrors()(0).ToString(), ResourceStrings.ReadResourceString(-511269069)) + 2), True)
                                                    Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511269098) & Mid(compiler.GetErrors()(0).ToString(), InStr(compiler.GetErrors()(0).ToString(), ResourceStrings.ReadResourceString(-511269069)) + 2))
                                                End If
                                            Catch ex As Exception
                                                Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511269183) & ex.Message, True)
                                                Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511269183) & ex.Message)
                                            End Try
                                        End If

                                        ' And binds tighter than Or. The loop therefore continues
                                        ' while there are more lines, fewer than five idle passes
                                        ' and no record end matched yet, or while text is still
                                        ' buffered and there are fewer than five idle passes.
                                        ' After a record end has matched, no further lines are
                                        ' read and only the rest of the buffer is drained.
                                        Do While Not fileReader.EndOfStream And idleCount < 5 And Not recordEndFound Or Not (lineBuffer = String.Empty) And idleCount < 5

                                            ' Counted up on every pass, and reset whenever a
                                            ' marker is consumed or the buffer is emptied.
                                            idleCount += 1
                                            matched = False

                                            If lineBuffer = String.Empty Then
                                                Application.DoEvents()
                                                ' ReadLine drops the line terminator, so
                                                ' Environment.NewLine is added back. This keeps the
                                                ' line breaks inside multi-line fields and lets an
                                                ' emptied line be recognised as exactly a newline.
                                                lineBuffer = fileReader.ReadLine() & Environment.NewLine
                                            End If

                                            ' Starts at the buffer length so that any marker found
                                            ' inside the buffer can lower it. Example: for x{a}y
                                            ' plus a newline, with fields start { at 2 and fields
                                            ' end } at 4, nearestPos becomes 2. Only the start
                                            ' marker matches on this pass, and } is matched on the
                                            ' next pass against the shortened buffer.
                                            nearestPos = Len(lineBuffer)

                                            ' The header scan runs only while some header marker
                                            ' is still unfound and header markers are enabled.
                                            ' Positions are recomputed only for markers that have
                                            ' not yet been found.
                                            If (Not headerStartFound Or Not headerEndFound Or Not headerFieldsStartFound Or Not headerFieldsEndFound) And useHeaderMarkers Then

                                                If Not headerStartFound Then
                                                    headerStartPos = Me.FindMarker(lineBuffer, headerStart)
                                                    If headerStartPos > 0 And headerStartPos < nearestPos Then
                                                        nearestPos = headerStartPos
                                                    End If
                                                End If

                                                If Not headerFieldsStartFound Then
                                                    headerFieldsStartPos = Me.FindMarker(lineBuffer, headerFieldsStart)
                                                    If headerFieldsStartPos > 0 And headerFieldsStartPos < nearestPos Then
                                                        nearestPos = headerFieldsStartPos
                                                    End If
                                                End If

                                                If Not headerFieldsEndFound Then
                                                    headerFieldsEndPos = Me.FindMarker(lineBuffer, headerFieldsEnd)
                                                    If headerFieldsEndPos > 0 And headerFieldsEndPos < nearestPos Then
                                                        nearestPos = headerFieldsEndPos
                                                    End If
                                                End If

                                                If Not headerEndFound Then
                                                    headerEndPos = Me.FindMarker(lineBuffer, headerEnd)
                                                    If headerEndPos > 0 And headerEndPos < nearestPos Then
                                                        nearestPos = headerEndPos
                                                    End If
                                                End If

                                                ' A header start is accepted only before any other
                                                ' marker has been seen. With an empty marker the
                                                ' section opens at once without consuming text;
                                                ' matched stays False, so the following checks may
                                                ' fire on the same pass.
                                                If Not matched Then
                                                    If Not headerStartFound And Not headerEndFound And Not headerFieldsStartFound And Not headerFieldsEndFound And Not recordStartFound And Not recordEndFound And Not recordFieldsStartFound And Not recordFieldsEndFound Then
                                                        If headerStart = String.Empty Then
                                                            headerStartFound = True
                                                            inHeaderSection = True
                                                            inRecordSection = False
                                                            collectingText = False
                                                        Else
                                                            If headerStartPos > 0 And headerStartPos = nearestPos Then
                                                                matched = True
                                                                headerStartFound = True
                                                                ' Everything up to and including the marker is
                                                                ' dropped. Example: AB<H>CD with marker <H> found at
                                                                ' 3 leaves Mid from 6, which is CD.
                                                                lineBuffer = Mid(lineBuffer, headerStartPos + Len(headerStart))
                                                                inHeaderSection = True
                                                                inRecordSection = False
                                                                collectingText = False
                                                                idleCount = 0
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                If Not matched Then
                                                    ' The header fields start requires the header to be
                                                    ' open and not yet closed, with no record marker
                                                    ' seen. From then on, collectingText makes each
                                                    ' unmatched line part of the heading text.
                                                    If headerStartFound And Not headerEndFound And Not recordStartFound And Not recordEndFound And Not recordFieldsStartFound And Not recordFieldsEndFound Then
                                                        If headerFieldsStart = String.Empty Then
                                                            headerFieldsStartFound = True
                                                            inHeaderSection = True
                                                            inRecordSection = False
                                                            collectingText = True
                                                        Else
                                                            If headerFieldsStartPos > 0 And headerFieldsStartPos = nearestPos Then
                                                                matched = True
                                                                headerFieldsStartFound = True
                                                                lineBuffer = Mid(lineBuffer, headerFieldsStartPos + Len(headerFieldsStart))
                                                                inHeaderSection = True
                                                                inRecordSection = False
                                                                collectingText = True
                                                                idleCount = 0
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                If Not matched Then
                                                    If headerStartFound And Not headerEndFound And Not recordStartFound And Not recordEndFound And Not recordFieldsStartFound And Not recordFieldsEndFound Then
                                                        If headerFieldsEnd = String.Empty Then
                                                            headerFieldsEndFound = True
                                                        Else
                                                            If headerFieldsEndPos > 0 And headerFieldsEndPos = nearestPos Then
                                                                matched = True
                                                                headerFieldsEndFound = True
                                                                ' The text before the fields end marker completes
                                                                ' the heading text. The rest of the line stays
                                                                ' buffered for the next pass.
                                                                piece = Mid(lineBuffer, 1, headerFieldsEndPos - 1)
                                                                lineBuffer = Mid(lineBuffer, headerFieldsEndPos + Len(headerFieldsEnd))
                                                                recordText &= piece
                                                                inHeaderSection = True
                                                                inRecordSection = False
                                                                collectingText = False
                                                                idleCount = 0
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                If Not matched Then
                                                    ' The header end is considered only after both field
                                                    ' markers have been seen, and an empty header end
                                                    ' marker counts as found immediately.
                                                    If headerStartFound And Not headerEndFound And headerFieldsStartFound And headerFieldsEndFound And Not recordStartFound And Not recordEndFound And Not recordFieldsStartFound And Not recordFieldsEndFound Then
                                                        If headerEnd = String.Empty Then
                                                            headerEndFound = True
                                                        Else
                                                            If headerEndPos > 0 And headerEndPos = nearestPos Then
                                                                matched = True
                                                                headerEndFound = True

                                                                ' When the fields end marker is empty, the heading
                                                                ' text runs up to the header end marker, so that
                                                                ' part is taken here instead. It is skipped once the
                                                                ' heading has been read.
                                                                If headerFieldsEnd = String.Empty And Not headerRead Then
                                                                    piece = Mid(lineBuffer, 1, headerEndPos - 1)
                                                                    recordText &= piece
                                                                End If

                                                                lineBuffer = Mid(lineBuffer, headerEndPos + Len(headerEnd))
                                                                inHeaderSection = False
                                                                inRecordSection = False
                                                                collectingText = False
                                                                idleCount = 0
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            ' Record markers are searched only when the header is
                                            ' complete or header markers are off, and never on a
                                            ' pass that already consumed a header marker.
                                            If (headerStartFound And headerEndFound And headerFieldsStartFound And headerFieldsEndFound Or Not useHeaderMarkers) And Not matched Then

                                                If Not recordStartFound Then
                                                    recordStartPos = Me.FindMarker(lineBuffer, recordStart)
                                                    If recordStartPos > 0 And recordStartPos < nearestPos Then
                                                        nearestPos = recordStartPos
                                                    End If
                                                End If

                                                If Not recordFieldsStartFound Then
                                                    recordFieldsStartPos = Me.FindMarker(lineBuffer, recordFieldsStart)
                                                    If recordFieldsStartPos > 0 And recordFieldsStartPos < nearestPos Then
                                                        nearestPos = recordFieldsStartPos
                                                    End If
                                                End If

                                                If Not recordFieldsEndFound Then
                                                    recordFieldsEndPos = Me.FindMarker(lineBuffer, recordFieldsEnd)
                                                    If recordFieldsEndPos > 0 And recordFieldsEndPos < nearestPos Then
                                                        nearestPos = recordFieldsEndPos
                                                    End If
                                                End If

                                                If Not recordEndFound Then
                                                    recordEndPos = Me.FindMarker(lineBuffer, recordEnd)
                                                    If recordEndPos > 0 And recordEndPos < nearestPos Then
                                                        nearestPos = recordEndPos
                                                    End If
                                                End If

                                                If Not matched Then
                                                    ' A record start is accepted only while no record
                                                    ' marker has been seen. Because recordStartFound is
                                                    ' never cleared, this happens once per file, and
                                                    ' later records need only their field markers.
                                                    If Not recordStartFound And Not recordEndFound And Not recordFieldsStartFound And Not recordFieldsEndFound Then
                                                        If recordStart = String.Empty Then
                                                            recordStartFound = True
                                                            inHeaderSection = False
                                                            inRecordSection = True
                                                            collectingText = False
                                                        Else
                                                            If recordStartPos > 0 And recordStartPos = nearestPos Then
                                                                matched = True
                                                                recordStartFound = True
                                                                lineBuffer = Mid(lineBuffer, recordStartPos + Len(recordStart))
                                                                inHeaderSection = False
                                                                inRecordSection = True
                                                                collectingText = False
                                                                idleCount = 0
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                If Not matched Then
                                                    ' A fields start needs an open record. After each
                                                    ' inserted record the field flags are cleared, so
                                                    ' the next fields start marker is looked for again.
                                                    If recordStartFound And Not recordEndFound And Not recordFieldsStartFound And Not recordFieldsEndFound Then
                                                        If recordFieldsStart = String.Empty Then
                                                            recordFieldsStartFound = True
                                                            inHeaderSection = False
                                                            inRecordSection = True
                                                            collectingText = True
                                                        Else
                                                            If recordFieldsStartPos > 0 And recordFieldsStartPos = nearestPos Then
                                                                matched = True
                                                                recordFieldsStartFound = True
                                                                lineBuffer = Mid(lineBuffer, recordFieldsStartPos + Len(recordFieldsStart))
                                                                inHeaderSection = False
                                                                inRecordSection = True
                                                                collectingText = True
                                                                idleCount = 0
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                If Not matched Then
                                                    ' A fields end is accepted only while a fields block
                                                    ' is open.
                                                    If recordStartFound And Not recordEndFound And recordFieldsStartFound And Not recordFieldsEndFound Then
                                                        If recordFieldsEnd = String.Empty Then
                                                            recordFieldsEndFound = True
                                                        Else
                                                            If recordFieldsEndPos > 0 And recordFieldsEndPos = nearestPos Then
                                                                matched = True
                                                                recordFieldsEndFound = True
                                                                ' Example: for a;b}y plus a newline, with } at 4,
                                                                ' the piece is a;b, y plus the newline stays
                                                                ' buffered, and the record is marked ready.
                                                                piece = Mid(lineBuffer, 1, recordFieldsEndPos - 1)
                                                                lineBuffer = Mid(lineBuffer, recordFieldsEndPos + Len(recordFieldsEnd))
                                                                recordText &= piece
                                                                recordReady = True
                                                                inHeaderSection = False
                                                                inRecordSection = True
                                                                collectingText = False
                                                                idleCount = 0
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                If Not matched Then
                                                    ' A record end can close the section whether or not
                                                    ' a fields block is open.
                                                    If recordStartFound And Not recordEndFound Then
                                                        ' With an empty record end marker nothing happens
                                                        ' here: recordEndFound stays False, so the loop
                                                        ' keeps reading to the end of the file.
                                                        If recordEnd = String.Empty Then
                                                        Else
                                                            If recordEndPos > 0 And recordEndPos = nearestPos Then
                                                                matched = True
                                                                recordEndFound = True

                                                                ' When the fields end marker is empty, a record's
                                                                ' fields close at the record end marker. The text
                                                                ' before that marker is therefore taken here and the
                                                                ' record is made ready.
                                                                If recordFieldsStartFound And recordFieldsEnd = String.Empty Then
                                                                    piece = Mid(lineBuffer, 1, recordEndPos - 1)
                                                                    recordText &= piece
                                                                    recordReady = True
                                                                End If

                                                                lineBuffer = Mid(lineBuffer, recordEndPos + Len(recordEnd))
                                                                inHeaderSection = False
                                                                inRecordSection = False
                                                                collectingText = False
                                                                idleCount = 0
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            ' A buffer holding only a line break is cleared, so
                                            ' the next pass reads a new line instead of searching
                                            ' the same text again.
                                            If lineBuffer = Environment.NewLine Then
                                                lineBuffer = String.Empty
                                                idleCount = 0
                                            End If

                                            ' Nothing matched on this pass. The whole remaining
                                            ' buffer is either appended to the field text, when
                                            ' inside a fields block, or dropped, and the next pass
                                            ' reads a fresh line.
                                            If Not matched Then
                                                If collectingText Then
                                                    recordText &= lineBuffer
                                                End If
                                                lineBuffer = String.Empty
                                                idleCount = 0
                                            End If

                                            ' Between sections any partial text is discarded, so
                                            ' stray lines outside header and record blocks never
                                            ' reach a record.
                                            If Not inHeaderSection And Not inRecordSection And Not matched Then
                                                recordText = String.Empty
                                                lineBuffer = String.Empty
                                                idleCount = 0
                                            End If

                                            ' At end of file inside a record section, the
                                            ' remaining text closes the record, so a last record
                                            ' without an end marker is still inserted. The buffer
                                            ' may already have been emptied by the steps above.
                                            If fileReader.EndOfStream And inRecordSection Then
                                                collectingText = False

                                                If Not recordEndFound Then
                                                    recordText &= lineBuffer
                                                    recordReady = True
                                                End If
                                            End If

                                            ' Non-empty text is either a finished record, when
                                            ' recordReady is set, or heading text that is still
                                            ' being assembled.
                                            If recordText <> String.Empty Then
                                                If recordReady Then
                                                    '----------------------------------------------------------------
                                                    'Ensure that the trailing carriage return line feed is no longer present
                                                    '----------------------------------------------------------------
                                                    If Mid(recordText, Len(recordText) - Len(Environment.NewLine) + 1) = Environment.NewLine Then
                                                        ' Example: a;b followed by a line break has Len 5;
                                                        ' Mid from 4 returns the line break, so the result
                                                        ' is a;b.
                                                        recordText = Mid(recordText, 1, Len(recordText) - Len(Environment.NewLine))
                                                    End If

                                                    skipRecord = False

                                                    ' Parameters are cleared for each record. The first
                                                    ' one is a resource-named flag set to False, and the
                                                    ' same name is added again by the count and
                                                    ' column-copy statements after parsing.
                                                    command.Parameters.Clear()
                                                    command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511269162), False)

                                                    ' One pass per column. value and hasValue start
                                                    ' empty, so a column that yields nothing inserts an
                                                    ' empty string unless the column is required.
                                                    For index = 0 To UBound(columnSpec(1))
                                                        paramName = ResourceStrings.ReadResourceString(-511269002) & (index + 1).ToString()
                                                        value = String.Empty
                                                        hasValue = False

                                                        If Mid(columnSpec(1)(index), 1, 1) = ResourceStrings.ReadResourceString(-511276764) Then
                                                            If hasScripts Then
                                                                Try
                                                                    If Strings.Right(columnSpec(0)(index), 7) = ResourceStrings.ReadResourceString(-511268611) Then
                                                                        ' A script column takes its value from its compiled
                                                                        ' function, called with an empty argument.
                                                                        result = compiler.Call(Mid(columnSpec(0)(index), 1, Len(columnSpec(0)(index)) - 7), String.Empty)
                                                                    Else
                                                                        result = compiler.Call(columnSpec(0)(index), String.Empty)
                                                                    End If
                                                                    value = CStr(result)
                                                                    hasValue = True
                                                                Catch ex As Exception
                                                                    ' A failing script is only logged. value stays empty
                                                                    ' and hasValue False, which drops the record if this
                                                                    ' column is required.
                                                                    Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511269147) & Mid(columnSpec(1)(index), 2), True)
                                                                End Try
                                                            End If
                                                        Else
                                                            If IsNumeric(columnSpec(1)(index)) Then
                                                                If IsNumeric(columnSpec(2)(index)) Then
                                                                    ' Fixed-width column: entry 1 is the 1-based start
                                                                    ' and entry 2 the length, compared numerically under
                                                                    ' loose typing. Example: start 3 and length 4 on
                                                                    ' AB1234XY give 1234. A start past the end leaves
                                                                    ' the value empty; a length that runs past the end
                                                                    ' returns only the characters that exist.
                                                                    If columnSpec(1)(index) <= Len(recordText) Then
                                                                        value = Mid(recordText, columnSpec(1)(index), columnSpec(2)(index))
                                                                        hasValue = True
                                                                    End If
                                                                Else
                                                                    separator = String.Empty

                                                                    ' A delimited column uses its own separator from
                                                                    ' entry 2. Without one, it falls back to
                                                                    ' fieldSeparator only after a heading was read with
                                                                    ' header markers on; otherwise the column stays
                                                                    ' empty.
                                                                    If columnSpec(2)(index) = String.Empty Then
                                                                        If headerRead And useHeaderMarkers And Not (fieldSeparator = String.Empty) Then
                                                                            separator = fieldSeparator
                                                                        End If
                                                                    Else
                                                                        separator = columnSpec(2)(index)
                                                                    End If

                                                                    If separator <> String.Empty Then
                                                                        parts = recordText.Split(separator)

                                                                        ' Entry 1 is a 1-based field number, possibly
                                                                        ' written in by the heading mapping. Example: a;b;c
                                                                        ' split on ; with field 2 gives b. A field number
                                                                        ' beyond the parts leaves the value empty.
                                                                        If columnSpec(1)(index) - 1 <= UBound(parts) Then
                                                                            value = parts(columnSpec(1)(index) - 1)
                                                                            hasValue = True
                                                                        End If
                                                                    End If
                                                                End If
                                                            Else
                                                                ' A non-numeric source is an escaped start marker
                                                                ' searched for in the record text. The value begins
                                                                ' one character after the first character of the
                                                                ' match, and entry 2 is either a length or an end
                                                                ' marker searched for after that point.
                                                                startPos = InStr(recordText, Me.UnescapeText(columnSpec(1)(index)))

                                                                If startPos > 0 Then
                                                                    If IsNumeric(columnSpec(2)(index)) Then
                                                                        value = Mid(recordText, startPos + 1, columnSpec(2)(index))
                                                                        hasValue = True
                                                                    Else
                                                                        endPos = InStr(startPos + 1, recordText, columnSpec(2)(index))

                                                                        ' Example: ID=#42|X with start # at 4 and end |
                                                                        ' found at 7 gives Mid from 5 for 7 - 4 - 1 = 2
                                                                        ' characters, which is 42.
                                                                        If endPos > 0 Then
                                                                            value = Mid(recordText, startPos + 1, endPos - startPos - 1)
                                                                            hasValue = True
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If

                                                            ' When scripts exist and the record is still kept,
                                                            ' each extracted value is also passed to the
                                                            ' column's compiled function. Its return value is
                                                            ' not used here.
                                                            If hasScripts And Not skipRecord Then
                                                                If Strings.Right(columnSpec(0)(index), 7) = ResourceStrings.ReadResourceString(-511268611) Then
                                                                    compiler.Call(Mid(columnSpec(0)(index), 1, Len(columnSpec(0)(index)) - 7), value)
                                                                Else
                                                                    compiler.Call(columnSpec(0)(index), value)
                                                                End If
                                                            End If
                                                        End If

                                                        ' A column whose entry 3 equals the resource flag
                                                        ' must yield a non-empty value. Otherwise the record
                                                        ' is dropped and no further parameters are added for
                                                        ' it.
                                                        If columnSpec(3)(index) = ResourceStrings.ReadResourceString(-511277919) And (Not hasValue Or value = String.Empty) Then
                                                            skipRecord = True
                                                        End If

                                                        If Not skipRecord Then
                                                            command.Parameters.AddWithValue(paramName, value)
                                                        End If
                                                    Next

                                                    If Not skipRecord Then
                                                        Try
                                                            ' A failed insert ends the import. The message and
                                                            ' the record text are logged, and the rethrown
                                                            ' exception reaches the handler that rolls back the
                                                            ' whole transaction.
                                                            insertedCount += command.ExecuteNonQuery()
                                                        Catch ex As SQLite.SQLiteException
                                                            Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511269237) & ex.Message, True)
                                                            Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511269191) & recordText, True)
                                                            Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511269292) & ex.Message)
                                                        End Try
                                                    End If

                                                    ' recordText is cleared whether the record was
                                                    ' inserted or dropped.
                                                    recordText = String.Empty

                                                    'Reset some flags
                                                    recordReady = False
                                                    ' Only the field flags are reset. recordStartFound
                                                    ' stays set, so the following records are recognised
                                                    ' by their field markers alone.
                                                    recordFieldsStartFound = False
                                                    recordFieldsEndFound = False
                                                Else
                                                    ' Once the heading is known, text gathered inside a
                                                    ' header section is discarded rather than being read
                                                    ' as a heading again.
                                                    If headerRead Then
                                                        If inHeaderSection Then
                                                            lineBuffer = String.Empty
                                                            recordText = String.Empty
                                                            idleCount = 0
                                                        End If
                                                    Else
                                                        ' The first text gathered between both header field
                                                        ' markers is the heading line. It is processed once,
                                                        ' and then headerRead is set.
                                                        If headerFieldsStartFound And headerFieldsEndFound Then
                                                            '----------------------------------------------------------------
                                                            'Ensure that the trailing carriage return line feed is no longer present
                                                            '----------------------------------------------------------------
                                                            If Mid(recordText, Len(recordText) - Len(Environment.NewLine) + 1) = Environment.NewLine Then
                                                                recordText = Mid(recordText, 1, Len(recordText) - Len(Environment.NewLine))
                                                            End If

                                                            If useHeaderMarkers And Not (fieldSeparator = String.Empty) Then
                                                                '----------------------------------------------------------------
                                                                'Replace the column headings in the specification by their positions in the header
                                                                '----------------------------------------------------------------
                                                                parts = recordText.Split(fieldSeparator)
                                                                For index = 0 To UBound(columnSpec(1))
                                                                    If Not IsNumeric(columnSpec(1)(index)) Then
                                                                        ' A column named by heading text gets its source
                                                                        ' replaced by the heading's 1-based position.
                                                                        ' Example: for the heading Name;Code;Qty and the
                                                                        ' source Code, IndexOf gives 1 and 2 is stored, so
                                                                        ' records are later read as delimited field 2. Names
                                                                        ' that are not found keep their text and are then
                                                                        ' searched for as start markers.
                                                                        position = Array.IndexOf(parts, columnSpec(1)(index))

                                                                        If position >= 0 Then
                                                                            columnSpec(1)(index) = position + 1
                                                                        Else
                                                                        End If
                                                                    End If
                                                                Next
                                                            End If

                                                            headerRead = True
                                                            recordText = String.Empty
                                                        End If
                                                    End If
                                                End If
                                            End If

                                        Loop

                                        fileReader.Close()

                                        '----------------------------------------------------------------
                                        'Check to see if the whole file has been read
                                        '----------------------------------------------------------------
                                        If Not headerRead And useHeaderMarkers Or idleCount >= 5 Then
                                            success = False
                                        Else
                                            success = True
                                        End If

                                        ' A summary query built from resource text. The first
                                        ' column of its first row is read as a count, and a
                                        ' non-numeric value counts as 0.
                                        sql = ResourceStrings.ReadResourceString(-511269257)
                                        sql &= ResourceStrings.ReadResourceString(-511269348)
                                        sql &= ResourceStrings.ReadResourceString(-511269343)
                                        sql &= ResourceStrings.ReadResourceString(-511270458)
                                        sql &= ResourceStrings.ReadResourceString(-511270515)
                                        sql &= ResourceStrings.ReadResourceString(-511270469)
                                        command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511269162), False)
                                        command.CommandText = sql

                                        Try
                                            dataReader = command.ExecuteReader()

                                            dataReader.Read()

                                            ' Read is called before HasRows is checked. With no
                                            ' rows, lastCount keeps its initial value of 0.
                                            If dataReader.HasRows Then
                                                If IsNumeric(dataReader(0)) Then
                                                    lastCount = CInt(dataReader(0))
                                                Else
                                                    lastCount = 0
                                                End If
                                            End If

                                            dataReader.Close()
                                        Catch ex As SQLite.SQLiteException
                                            Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511270561) & ex.Message, True)
                                            Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511270645) & ex.Message)
                                        End Try

                                        ' The limit setting goes through CDbl, and a non-numeric
                                        ' setting throws, which lands in the error handler and
                                        ' rolls back. Above the limit, the whole import is rolled
                                        ' back, the UI restored and False returned.
                                        If lastCount > CDbl(Me.GetSetting(ResourceStrings.ReadResourceString(-511270612), -1)) Then
                                            Try
                                                Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511270606), True)
                                                transaction.Rollback()
                                                My.Forms.SplashForm.Close()
                                                Me.EnableControls()
                                                Application.DoEvents()
                                            Catch ex As SQLite.SQLiteException
                                                Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511270670) & ex.Message, True)
                                                Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511270748) & ex.Message)
                                            End Try

                                            Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511270821) & lastCount.ToString() & ResourceStrings.ReadResourceString(-511270864), True)
                                            success = False
                                        Else
                                            ' Restriction arrays for the two schema reads. Only
                                            ' the third entry is set: once to the same text that
                                            ' schema field 2 was compared with during preparation,
                                            ' and once to a second table text.
                                            targetRestrictions = New String() {Nothing, Nothing, ResourceStrings.ReadResourceString(-511268146), Nothing, Nothing}
                                            sourceRestrictions = New String() {Nothing, Nothing, ResourceStrings.ReadResourceString(-511269950), Nothing, Nothing}

                                            ' The three helper commands share the connection and
                                            ' therefore the open transaction. keyCommand looks up
                                            ' and rewrites keys, checkCommand tests candidate
                                            ' keys, and insertCommand writes the copies.
                                            keyCommand = connection.CreateCommand()
                                            insertCommand = connection.CreateCommand()
                                            checkCommand = connection.CreateCommand()

                                            Try
                                                targetColumns = connection.GetSchema(ResourceStrings.ReadResourceString(-511269935), targetRestrictions)
                                            Catch ex As SQLite.SQLiteException
                                                Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511269905) & ex.Message, True)
                                                Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511269998) & ex.Message)
                                            End Try

                                            '----------------------------------------------------------------
                                            'Get the table structure of the source table
                                            '----------------------------------------------------------------
                                            Try
                                                sourceColumns = connection.GetSchema(ResourceStrings.ReadResourceString(-511269935), sourceRestrictions)
                                            Catch ex As SQLite.SQLiteException
                                                Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511269964) & ex.Message, True)
                                                Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511270046) & ex.Message)
                                            End Try

                                            '----------------------------------------------------------------
                                            'Build the update and insert command pieces
                                            '----------------------------------------------------------------
                                            sql = ResourceStrings.ReadResourceString(-511270129)
                                            sql &= ResourceStrings.ReadResourceString(-511270112)
                                            insertSql = ResourceStrings.ReadResourceString(-511268959)
                                            insertValues = String.Empty

                                            ' For each target column, a linear search records
                                            ' whether the source schema has a column with the same
                                            ' field 3 value. The column-mapping statement takes a
                                            ' different resource fragment for shared and for
                                            ' missing columns, and the first column uses different
                                            ' fragments from the rest.
                                            For rowIndex = 0 To targetColumns.Rows.Count - 1
                                                columnRow = targetColumns.Rows(rowIndex)

                                                fieldIndex = 0
                                                found = False

                                                Do While fieldIndex <= sourceColumns.Rows.Count - 1
                                                    If columnRow(3) = sourceColumns.Rows(fieldIndex)(3) Then
                                                        found = True
                                                        ' Setting the index to the count ends the search
                                                        ' after the first match, and the increment that
                                                        ' follows keeps it past the loop bound.
                                                        fieldIndex = sourceColumns.Rows.Count
                                                    End If

                                                    fieldIndex += 1
                                                Loop

                                                If rowIndex = 0 Then
                                                    insertSql = insertSql + ResourceStrings.ReadResourceString(-511269028) + columnRow(3) + ResourceStrings.ReadResourceString(-511269036)
                                                    ' Column-copy insert parameters are numbered from 0
                                                    ' by rowIndex. Str adds a leading space for
                                                    ' non-negative numbers, so Trim(Str(3)) gives 3.
                                                    insertValues = insertValues & ResourceStrings.ReadResourceString(-511269002) & Trim(Str(rowIndex))
                                                    If found Then
                                                        sql = sql + ResourceStrings.ReadResourceString(-511270082) + columnRow(3) + ResourceStrings.ReadResourceString(-511270193)
                                                    Else
                                                        sql = sql + ResourceStrings.ReadResourceString(-511270184) + columnRow(3) + ResourceStrings.ReadResourceString(-511270193)
                                                    End If
                                                Else
                                                    insertSql = insertSql + ResourceStrings.ReadResourceString(-511270168) + columnRow(3) + ResourceStrings.ReadResourceString(-511269036)
                                                    insertValues = insertValues & ResourceStrings.ReadResourceString(-511270174) & Trim(Str(rowIndex))
                                                    If found Then
                                                        sql = sql + ResourceStrings.ReadResourceString(-511270158) + columnRow(3) + ResourceStrings.ReadResourceString(-511270193)
                                                    Else
                                                        sql = sql + ResourceStrings.ReadResourceString(-511270267) + columnRow(3) + ResourceStrings.ReadResourceString(-511270193)
                                                    End If
                                                End If
                                            Next

                                            ' The insert is completed with the value list.
                                            ' Parameters with the same prefix-and-index names are
                                            ' bound for each copied row below.
                                            insertSql = insertSql & ResourceStrings.ReadResourceString(-511270249) & insertValues & ResourceStrings.ReadResourceString(-511270216)
                                            insertCommand.CommandText = insertSql

                                            sql &= ResourceStrings.ReadResourceString(-511270224)
                                            sql &= ResourceStrings.ReadResourceString(-511270305)
                                            sql &= ResourceStrings.ReadResourceString(-511270396)
                                            sql &= ResourceStrings.ReadResourceString(-511270368)

                                            ' The resource-named flag parameter is added with True
                                            ' for the column-mapping statement.
                                            command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511269162), True)
                                            command.CommandText = sql

                                            Try
                                                command.ExecuteNonQuery()
                                            Catch ex As SQLite.SQLiteException
                                                Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511263293) & ex.Message, True)
                                                Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511263240) & ex.Message)
                                            End Try

                                            ' Reuses the tail of the count query. Each row it
                                            ' returns is checked for a clashing key.
                                            sql = ResourceStrings.ReadResourceString(-511263348)
                                            sql &= ResourceStrings.ReadResourceString(-511269348)
                                            sql &= ResourceStrings.ReadResourceString(-511269343)
                                            sql &= ResourceStrings.ReadResourceString(-511270458)
                                            sql &= ResourceStrings.ReadResourceString(-511270515)
                                            sql &= ResourceStrings.ReadResourceString(-511270469)
                                            command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511269162), False)
                                            command.CommandText = sql

                                            Try
                                                dataReader = command.ExecuteReader()
                                                Do While dataReader.Read()
                                                    ' keyCommand looks for an existing row keyed by the
                                                    ' current row's first column. A hit means the row
                                                    ' needs a fresh key before it is copied.
                                                    keyCommand.CommandText = ResourceStrings.ReadResourceString(-511263302)
                                                    keyCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511263388), dataReader(0))

                                                    keyReader = keyCommand.ExecuteReader()
                                                    keyReader.Read()

                                                    If keyReader.HasRows Then
                                                        'Rows were found to match the key of the current row
                                                        keySuffix = ResourceStrings.ReadResourceString(-511263370)
                                                        ' Each candidate is the old key, then the suffix
                                                        ' text, then a counter starting at 0 (key, suffix,
                                                        ' 0; then key, suffix, 1; and so on) until both
                                                        ' checks find no row.
                                                        suffixCount = 0
                                                        newKey = String.Empty
                                                        found = True

                                                        'Try new keys until one is found that is not in use
                                                        Do While found
                                                            ' found is cleared first, so a candidate is accepted
                                                            ' unless one of the checks sets it again.
                                                            found = False
                                                            newKey = dataReader(0) + keySuffix + suffixCount.ToString()

                                                            checkCommand.CommandText = ResourceStrings.ReadResourceString(-511263460)
                                                            checkCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511263388), newKey)

                                                            Try
                                                                checkReader = checkCommand.ExecuteReader()

                                                                checkReader.Read()

                                                                If checkReader.HasRows Then
                                                                    found = True
                                                                End If
                                                                checkReader.Close()
                                                            Catch ex As SQLite.SQLiteException
                                                                Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511263546) & ex.Message, True)
                                                                Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511263498) & ex.Message)
                                                            End Try

                                                            ' The second check runs only if the first found no
                                                            ' row. A hit in either check sets found, and the
                                                            ' counter moves on.
                                                            If Not found Then
                                                                checkCommand.CommandText = ResourceStrings.ReadResourceString(-511263595)
                                                                checkCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511263388), newKey)
                                                                Try
                                                                    checkReader = checkCommand.ExecuteReader()

                                                                    checkReader.Read()

                                                                    If checkReader.HasRows Then
                                                                        found = True
                                                                    End If
                                                                    checkReader.Close()
                                                                Catch ex As SQLite.SQLiteException
                                                                    Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511263660) & ex.Message, True)
                                                                    Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511263719) & ex.Message)
                                                                End Try
                                                            End If
                                                            suffixCount += 1
                                                        Loop

                                                        ' Parameters for the copy: each target column takes
                                                        ' the value of the reader column with the same name.
                                                        ' The exceptions are two resource-named columns,
                                                        ' which receive the new key and True. Columns that
                                                        ' are absent from the row get an empty string.
                                                        For rowIndex = 0 To targetColumns.Rows.Count - 1
                                                            columnRow = targetColumns.Rows(rowIndex)

                                                            found = False

                                                            For fieldIndex = 0 To dataReader.VisibleFieldCount - 1
                                                                If columnRow(3) = dataReader.GetName(fieldIndex) Then
                                                                    found = True
                                                                    Select Case columnRow(3).ToString()
                                                                        Case ResourceStrings.ReadResourceString(-511279033)
                                                                            insertCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511269002) + Trim(Str(rowIndex)), newKey)
                                                                        Case ResourceStrings.ReadResourceString(-511263683)
                                                                            insertCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511269002) + Trim(Str(rowIndex)), True)
                                                                        Case Else
                                                                            insertCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511269002) + Trim(Str(rowIndex)), dataReader(fieldIndex))
                                                                    End Select
                                                                End If
                                                            Next

                                                            If Not found Then
                                                                'Use an empty value when the column is not in the source row
                                                                insertCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511269002) + Trim(Str(rowIndex)), String.Empty)
                                                            End If
                                                        Next

                                                        Try
                                                            insertCommand.ExecuteNonQuery()
                                                        Catch ex As SQLite.SQLiteException
                                                            Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511262773) & ex.Message, True)
                                                            Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511262748) & ex.Message)
                                                        End Try

                                                        ' keyReader stays open until the copy has been
                                                        ' inserted, and is closed before the key updates
                                                        ' run.
                                                        keyReader.Close()

                                                        ' Two updates follow, and both bind the new key. The
                                                        ' first also binds the old key taken from the reader
                                                        ' row.
                                                        keyCommand.CommandText = ResourceStrings.ReadResourceString(-511262836)
                                                        keyCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511262907), newKey)
                                                        keyCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511263388), dataReader(0))
                                                        Try
                                                            keyCommand.ExecuteNonQuery()
                                                        Catch ex As SQLite.SQLiteException
                                                            Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511262894) & ex.Message, True)
                                                            Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511262966) & ex.Message)
                                                        End Try

                                                        keyCommand.CommandText = ResourceStrings.ReadResourceString(-511262959)
                                                        keyCommand.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511262907), newKey)
                                                        Try
                                                            keyCommand.ExecuteNonQuery()
                                                        Catch ex As SQLite.SQLiteException
                                                            Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511262985) & ex.Message, True)
                                                            Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511263045) & ex.Message)
                                                        End Try
                                                    Else
                                                        ' No clash was found, so the row is left unchanged.
                                                        keyReader.Close()
                                                    End If
                                                Loop
                                                'Close the reader after looping through the records
                                                dataReader.Close()
                                            Catch ex As ApplicationException
                                                Throw New System.ApplicationException(ex.Message)
                                            Catch ex As SQLite.SQLiteException
                                                Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511263138) & ex.Message, True)
                                                Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511263218) & ex.Message)
                                            End Try

                                            'Delete the rejects out of the database
                                            command.CommandText = ResourceStrings.ReadResourceString(-511263187)
                                            Try
                                                command.ExecuteNonQuery()
                                            Catch ex As SQLite.SQLiteException
                                                Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511264311) & ex.Message, True)
                                                Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511264282) & ex.Message)
                                            End Try

                                            command.CommandText = ResourceStrings.ReadResourceString(-511264360)
                                            Try
                                                command.ExecuteNonQuery()
                                            Catch ex As SQLite.SQLiteException
                                                Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511264433) & ex.Message, True)
                                                Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511264386) & ex.Message)
                                            End Try

                                            Try
                                                Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511264494), True)
                                                ' Setting transaction to Nothing right after Commit
                                                ' stops the error handler from rolling back an
                                                ' import that has already been committed.
                                                transaction.Commit()
                                                transaction = Nothing
                                                My.Forms.SplashForm.Close()
                                                Me.EnableControls()
                                                Application.DoEvents()
                                            Catch ex As SQLite.SQLiteException
                                                Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511264560) & ex.Message, True)
                                                Throw New System.ApplicationException(ResourceStrings.ReadResourceString(-511264640) & ex.Message)
                                            End Try

                                            ' The file is deleted only after the commit. An access
                                            ' error shows a message box but the import still
                                            ' counts as done; other errors go to the handler
                                            ' below, where no rollback happens because the
                                            ' transaction is already Nothing.
                                            If deleteAfterImport Then
                                                Try
                                                    System.IO.File.Delete(importFile)
                                                Catch ex As System.UnauthorizedAccessException
                                                    MsgBox(ResourceStrings.ReadResourceString(-511266901), MsgBoxStyle.Exclamation, ResourceStrings.ReadResourceString(-511272082))
                                                End Try
                                            End If

                                            success = True

                                            Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511264603) & insertedCount.ToString() & ResourceStrings.ReadResourceString(-511264587), True)
                                        End If

                                        ' The command is disposed and the connection closed on
                                        ' both the rollback path and the commit path.
                                        command.Dispose()
                                        connection.Close()
                                    Catch ex As Exception
                                        ' This handler does not rethrow; the writer lock is
                                        ' released below. A transaction not yet committed is
                                        ' rolled back and the import fails; the progress form
                                        ' and controls are restored in every case.
                                        If Not transaction Is Nothing Then
                                            transaction.Rollback()
                                            success = False
                                        End If

                                        My.Forms.SplashForm.Close()
                                        Me.EnableControls()
                                        Application.DoEvents()
                                        connection.Close()

                                        ' The reader may already have been closed after parsing;
                                        ' closing a StreamReader a second time has no effect.
                                        If Not fileReader Is Nothing Then
                                            fileReader.Close()
                                        End If
                                    Finally
                                        Try
                                            'Release the lock
                                            _dataLock.ReleaseWriterLock()
                                        Catch ex As Exception
                                        End Try
                                    End Try
                                End If
                            End If
                        End If
                    End If
                Else
                    'The import folder does not exist.  Nothing to do.  Exiting
                    Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511264679), True)
                End If
            End If
        Catch ex As ApplicationException
            ' Only ApplicationException is logged. Any other exception, such as a failed unescape
            ' or conversion, gives False without a log entry.
            Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511271378), ResourceStrings.ReadResourceString(-511264748), True)
            success = False
        Catch ex As Exception
            success = False
        End Try

        ' The stamp is saved whenever the file differed from the last run, regardless of success,
        ' so later runs skip this file until it changes again.
        If fileChanged Then
            Me.SaveSetting(True, ResourceStrings.ReadResourceString(-511271150), fileStamp)
        End If

        RunImport = success

        Me.WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511264713), True)
    End Function

    ''' <summary>
    ''' Turns the escape sequences of a one-line configured text (\t, \r, \n, \\ …) into the
    ''' characters they stand for. Nothing gives an empty string.
    ''' </summary>
    Public Function UnescapeText(ByVal text As String) As String
        ' Nothing becomes an empty string, so callers can pass LookupValue results straight
        ' through and compare the result with String.Empty.
        If text Is Nothing Then Return String.Empty
        Return System.Text.RegularExpressions.Regex.Unescape(text)
    End Function

    ''' <summary>
    ''' 1-based position of marker in buffer, compared binary; 0 when it is absent or empty
    ''' (empty markers are handled by the callers).
    ''' </summary>
    Public Function FindMarker(ByVal buffer As String, ByVal marker As String) As Integer
        ' This guard is needed because InStr reports an empty search string as found at the start
        ' position. Without it, an empty marker would appear at position 1 and win every
        ' nearest-marker comparison.
        If marker = String.Empty Then Return 0
        ' Binary comparison is case-sensitive. InStr gives 0 when the marker is absent or the
        ' buffer is empty. Example: FindMarker("ab<R>", "<R>") returns 3.
        Return InStr(1, buffer, marker, CompareMethod.Binary)
    End Function

End Class
