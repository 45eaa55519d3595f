' Exports time records between two dates from a SQLite database into a text file whose layout
' comes from a configuration file. The function reads wrapper texts, a grouping mode and field
' definitions from that configuration, builds a parameterised query that also selects any
' configured extra columns, and runs it under a shared reader lock. Adjacent rows are merged into
' sections, which end when the first column changes or the grouping period runs out. Each section
' sums its duration in seconds and collects a capped list of start–end times, and only sections
' with a positive total become an output line.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when at least one section line was written; an empty result set, a setup
    ''' failure, a lock timeout or an SQLite error each give False. configPath supplies both the
    ''' layout texts and the export field list, outputPath is overwritten when rows exist, and
    ''' settingPrefix builds the keys for setting-type fields.
    ''' </summary>
    Public Function ExportRecords(ByVal fromDate As Date, ByVal toDate As Date, ByVal configPath As String, ByVal outputPath As String, ByVal settingPrefix As String) As Boolean
        Dim sectionDay As Date
        Dim dayFirst As Boolean
        Dim fieldCount As Integer
        Dim lockAcquired As Boolean
        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511266042), True)
        Dim index As Integer
        Dim ok As Boolean
        Dim sectionStart As Date
        Dim rowDay As Date
        Dim sectionKey As String
        ' Each ReadFieldDefinitions result is five parallel arrays: entry 0 holds field names,
        ' entries 1 and 2 hold the texts placed before and after each rendered value, entry 3
        ' holds the field type and entry 4 a format string.
        Dim exportFields(4)() As String
        Dim exported As Boolean
        Dim column1 As String
        Dim grouping As String
        Dim sourceCount As Integer
        Dim sourceFields(4)() As String
        Dim sourceList As String
        Dim separatorPos As Integer
        Dim currentKey As String
        Dim column2 As String
        Dim sourceIndex As Integer
        Dim line As String
        Dim command As SQLiteCommand
        Dim connection As New SQLiteConnection()
        Dim sql As String
        Dim reader As SQLiteDataReader
        ' Maps each extra column to its value for the current section; keys are registered while
        ' the query is built and values are refreshed whenever a section starts.
        Dim extraValues As New Dictionary(Of String, String)
        WriteLogEntry(ResourceStrings.ReadResourceString(-511272387), ResourceStrings.ReadResourceString(-511265992), True)
        exported = False
        ok = True
        Dim rowSuffix, rowPrefix, tableFooter, tableHeader, fileFooter, fileHeader As String
        Dim writer As System.IO.StreamWriter
        Dim dateFormat As System.Globalization.DateTimeFormatInfo
        Dim dateText As String
        Dim rowEnd, rowStart As Date
        Dim details As String
        ' Set by the grouping check for the current row and cleared only after the pending section
        ' is flushed, so one break request closes exactly one section.
        Dim breakSection As Boolean = False
        currentKey = String.Empty
        line = String.Empty
        ' Running total of seconds across the rows of the current section; only positive row spans
        ' are ever added to it.
        Dim duration As ULong = 0
        details = String.Empty
        ' Placeholder until the first row arrives; the first-row branch overwrites it before any
        ' use.
        sectionStart = Now
        sectionKey = String.Empty
        column1 = String.Empty
        column2 = String.Empty
        grouping = String.Empty
        fileHeader = String.Empty
        tableHeader = String.Empty
        rowPrefix = String.Empty
        rowSuffix = String.Empty
        tableFooter = String.Empty
        fileFooter = String.Empty
        command = Nothing

        Try
            ' All seven layout values come from the same configuration section; grouping is used
            ' as read, while the six wrapper texts pass through UnescapeText so escaped characters
            ' in the file become literal output.
            grouping = LookupValue(configPath, ResourceStrings.ReadResourceString(-511278903), ResourceStrings.ReadResourceString(-511266082))
            fileHeader = UnescapeText(LookupValue(configPath, ResourceStrings.ReadResourceString(-511278903), ResourceStrings.ReadResourceString(-511266080)))
            tableHeader = UnescapeText(LookupValue(configPath, ResourceStrings.ReadResourceString(-511278903), ResourceStrings.ReadResourceString(-511269712)))
            rowPrefix = UnescapeText(LookupValue(configPath, ResourceStrings.ReadResourceString(-511278903), ResourceStrings.ReadResourceString(-511269790)))
            rowSuffix = UnescapeText(LookupValue(configPath, ResourceStrings.ReadResourceString(-511278903), ResourceStrings.ReadResourceString(-511269877)))
            tableFooter = UnescapeText(LookupValue(configPath, ResourceStrings.ReadResourceString(-511278903), ResourceStrings.ReadResourceString(-511269798)))
            fileFooter = UnescapeText(LookupValue(configPath, ResourceStrings.ReadResourceString(-511278903), ResourceStrings.ReadResourceString(-511266051)))

            sourceList = GetSetting(ResourceStrings.ReadResourceString(-511267895), -1)
            ' The source field list comes from a stored setting and is parsed by the same routine
            ' as the export fields; its names decide which configured extra columns may be
            ' queried.
            sourceFields = ReadFieldDefinitions(sourceList, ResourceStrings.ReadResourceString(-511277524))
            sourceCount = UBound(sourceFields(0)) + 1
            exportFields = ReadFieldDefinitions(configPath, ResourceStrings.ReadResourceString(-511278903))
            ' fieldCount is taken from the name array, and the other four arrays are read at the
            ' same positions, so they must be at least as long.
            fieldCount = UBound(exportFields(0)) + 1

            dateFormat = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat
            ' Compares where two pattern letters appear in the culture's short date pattern; the
            ' result decides whether detail entries list day before month or month before day,
            ' following the user's regional order.
            If (InStr(UCase(dateFormat.ShortDatePattern), ResourceStrings.ReadResourceString(-511278810)) > InStr(UCase(dateFormat.ShortDatePattern), ResourceStrings.ReadResourceString(-511277505))) Then
                dayFirst = False
            Else
                dayFirst = True
            End If

            connection.ConnectionString = _connectionString
            command = connection.CreateCommand()
            connection.Open()

            ' The reading loop takes the key, two text columns, and the start and end times from
            ' positions 0 to 4, and copies position 4 onward into extraValues by column name, so
            ' the fragments assembled here must keep that column order.
            sql = ResourceStrings.ReadResourceString(-511266166)
            For index = 1 To fieldCount
                ' Only export fields of the extra-column type whose name also appears in the
                ' source field list are queried; a configured name missing from the source list
                ' later renders nothing.
                If (exportFields(3)(index - 1) = ResourceStrings.ReadResourceString(-511268639)) Then
                    sourceIndex = Array.IndexOf(sourceFields(0), exportFields(0)(index - 1))
                    If (sourceIndex >= 0) Then
                        sql = sql & ResourceStrings.ReadResourceString(-511270168) & exportFields(0)(index - 1) & ResourceStrings.ReadResourceString(-511269036)
                        ' Registering the key here is what later lets ContainsKey admit the field
                        ' when rendering; Add throws on a duplicate name, which lands in the Catch
                        ' below and cancels the export.
                        extraValues.Add(exportFields(0)(index - 1), String.Empty)
                    End If
                End If
            Next index

            sql = sql & ResourceStrings.ReadResourceString(-511266207)
            sql = sql & ResourceStrings.ReadResourceString(-511266303)
            sql = sql & ResourceStrings.ReadResourceString(-511266266)
            sql = sql & ResourceStrings.ReadResourceString(-511259171)
            sql = sql & ResourceStrings.ReadResourceString(-511259149)
            sql = sql & ResourceStrings.ReadResourceString(-511259208)
            command.CommandText = sql
            ' The date range is bound as parameters instead of being concatenated into the query
            ' text.
            command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511259285), fromDate)
            command.Parameters.AddWithValue(ResourceStrings.ReadResourceString(-511259266), toDate)
        Catch ex As Exception
            ' Any failure while reading configuration, opening the database or building the query
            ' ends here; ok becomes False, so neither the lock nor the query is attempted and the
            ' function returns False.
            ok = False
            connection.Close()
        End Try

        If (ok) Then
            lockAcquired = False
            Try
                ' Waits at most _readTimeout for a shared read lock, so concurrent readers can
                ' export while writers are held off; a timeout throws, is swallowed, and leaves
                ' lockAcquired False so the export is skipped.
                _dataLock.AcquireReaderLock(_readTimeout)
                lockAcquired = True
            Catch ex As Exception
            End Try
        End If

        If (lockAcquired And ok) Then
            Try
                ' Sections merge only adjacent rows with the same first-column value, so rows for
                ' one key must arrive together to share a line.
                reader = command.ExecuteReader()
                If (reader.HasRows) Then
                    ' The file is created only when at least one row exists; with no rows nothing
                    ' is written and the result stays False.
                    writer = New System.IO.StreamWriter(outputPath)
                    writer.Write(fileHeader)
                    writer.Write(tableHeader)

                    Do While (reader.Read())
                        ' Lets the form process pending messages between rows, so the window keeps
                        ' responding during a long export.
                        System.Windows.Forms.Application.DoEvents()
                        ' With Option Strict Off, the column values convert to Date implicitly;
                        ' positions 3 and 4 hold each row's start and end.
                        rowStart = reader(3)
                        rowEnd = reader(4)
                        ' Rebuilds the start from its day, month and year through a fixed-format
                        ' parse, dropping the time of day so the period checks below compare whole
                        ' days.
                        rowDay = DateTime.ParseExact(rowStart.Day.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259377) & rowStart.Month.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259377) & rowStart.Year.ToString(ResourceStrings.ReadResourceString(-511259385)), ResourceStrings.ReadResourceString(-511268401), Nothing)
                        ' An empty currentKey marks the first row; section state is seeded from it
                        ' without flushing, since no section exists yet.
                        If (currentKey = String.Empty) Then
                            sectionKey = reader(0)
                            column1 = reader(1)
                            column2 = reader(2)
                            currentKey = sectionKey

                            sectionStart = rowStart

                            sectionDay = DateTime.ParseExact(sectionStart.Day.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259377) & sectionStart.Month.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259377) & sectionStart.Year.ToString(ResourceStrings.ReadResourceString(-511259385)), ResourceStrings.ReadResourceString(-511268401), Nothing)
                            ' Copies every column from position four onward into extraValues under
                            ' its column name; the bound is FieldCount because index runs one
                            ' above the position it reads.
                            For index = 5 To reader.FieldCount
                                extraValues(reader.GetName(index - 1)) = reader(index - 1)
                            Next index
                        End If

                        ' Decides whether the current row opens a new period even when its key
                        ' matches; an unrecognised grouping value leaves breakSection False, so
                        ' sections then break only on key changes.
                        Select Case grouping
                            Case ResourceStrings.ReadResourceString(-511268361)
                                ' Yearly: the first day plus one year is still inside. A section
                                ' starting on day 5 of a month keeps rows through day 5 of that
                                ' month a year later and breaks on day 6.
                                If (rowDay > sectionDay.AddYears(1)) Then
                                    breakSection = True
                                End If
                            Case ResourceStrings.ReadResourceString(-511268478)
                                ' Monthly, same rule: starting on day 5, a row on day 5 of the
                                ' next month stays and day 6 breaks. AddMonths clamps to the last
                                ' day, so a section starting on day 31 runs to the end of a
                                ' shorter following month.
                                If (rowDay > sectionDay.AddMonths(1)) Then
                                    breakSection = True
                                End If
                            Case ResourceStrings.ReadResourceString(-511268450)
                                ' Weekly: rows up to seven days after the section's first day
                                ' stay; day eight or later breaks.
                                If (rowDay > sectionDay.AddDays(7)) Then
                                    breakSection = True
                                End If
                            Case ResourceStrings.ReadResourceString(-511259374)
                                ' Daily: compares the calendar parts of the two start timestamps,
                                ' so any row on a different day breaks.
                                If ((sectionStart.Day <> rowStart.Day) Or (sectionStart.Month <> rowStart.Month) Or (sectionStart.Year <> rowStart.Year)) Then
                                    breakSection = True
                                End If
                            Case ResourceStrings.ReadResourceString(-511259348)
                                ' Breaks on every row, so each record becomes its own line; on the
                                ' first row this flushes an empty section, which is dropped
                                ' because its duration is still zero.
                                breakSection = True
                            Case Else
                        End Select

                        ' Flushes the pending section before the current row is counted: the line
                        ' is built from the previous section's state, the state is then reset from
                        ' this row, and only afterwards are this row's seconds and detail added to
                        ' the new section.
                        If (currentKey <> reader(0) Or breakSection) Then
                            'End Of Section - Before Starting The New One
                            Dim fieldType As String
                            ' Renders one piece per export field in configuration order; each
                            ' piece is the field's before-text, its value and its after-text, so
                            ' the field list alone defines the layout of a line.
                            For index = 1 To fieldCount
                                fieldType = exportFields(3)(index - 1)
                                If (fieldType = ResourceStrings.ReadResourceString(-511277919)) Then
                                    ' For the key type, when the separator occurs in the key, the
                                    ' text up to two characters before it is kept; a separator at
                                    ' position 6 keeps the first 4 characters. Otherwise the whole
                                    ' key is used.
                                    separatorPos = InStr(sectionKey, ResourceStrings.ReadResourceString(-511259353))
                                    If (separatorPos > 0) Then
                                        line = line & UnescapeText(exportFields(1)(index - 1)) & Mid(sectionKey, 1, separatorPos - 2) & UnescapeText(exportFields(2)(index - 1))
                                    Else
                                        line = line & UnescapeText(exportFields(1)(index - 1)) & sectionKey & UnescapeText(exportFields(2)(index - 1))
                                    End If
                                ElseIf (fieldType = ResourceStrings.ReadResourceString(-511279000)) Then
                                    line = line & UnescapeText(exportFields(1)(index - 1)) & column1 & UnescapeText(exportFields(2)(index - 1))
                                ElseIf (fieldType = ResourceStrings.ReadResourceString(-511279095)) Then
                                    line = line & UnescapeText(exportFields(1)(index - 1)) & column2 & UnescapeText(exportFields(2)(index - 1))
                                ElseIf (fieldType = ResourceStrings.ReadResourceString(-511259444)) Then
                                    ' With no format, the default ToString text is cut before the
                                    ' first occurrence of a separator string and its leading part
                                    ' is kept; with a format, that format string is applied to the
                                    ' section start.
                                    If (exportFields(4)(index - 1) = String.Empty) Then
                                        dateText = sectionStart.ToString()
                                        line = line & UnescapeText(exportFields(1)(index - 1)) & Mid(dateText, 1, InStr(dateText, ResourceStrings.ReadResourceString(-511265482)) - 1) & UnescapeText(exportFields(2)(index - 1))
                                    Else
                                        line = line & UnescapeText(exportFields(1)(index - 1)) & sectionStart.ToString(exportFields(4)(index - 1)) & UnescapeText(exportFields(2)(index - 1))
                                    End If
                                ElseIf (fieldType = ResourceStrings.ReadResourceString(-511259449)) Then
                                    ' Duration fields pass the section's total seconds and the
                                    ' field's format to FormatTimeTemplate.
                                    line = line & UnescapeText(exportFields(1)(index - 1)) & FormatTimeTemplate(exportFields(4)(index - 1), duration) & UnescapeText(exportFields(2)(index - 1))
                                ElseIf (fieldType = ResourceStrings.ReadResourceString(-511259437)) Then
                                    line = line & UnescapeText(exportFields(1)(index - 1)) & details & UnescapeText(exportFields(2)(index - 1))
                                ElseIf (fieldType = ResourceStrings.ReadResourceString(-511259423)) Then
                                    ' Setting fields read a stored setting whose key joins
                                    ' settingPrefix, a separator and the field name, so one layout
                                    ' can pull different values for each caller's prefix.
                                    line = line & UnescapeText(exportFields(1)(index - 1)) & GetSetting(settingPrefix & ResourceStrings.ReadResourceString(-511274584) & exportFields(0)(index - 1), -1) & UnescapeText(exportFields(2)(index - 1))
                                ElseIf (fieldType = ResourceStrings.ReadResourceString(-511268639)) Then
                                    ' Extra fields render only if they were registered during
                                    ' query building; otherwise the whole piece, before and after
                                    ' texts included, is left out.
                                    If (extraValues.ContainsKey(exportFields(0)(index - 1))) Then
                                        line = line & UnescapeText(exportFields(1)(index - 1)) & extraValues(exportFields(0)(index - 1)) & UnescapeText(exportFields(2)(index - 1))
                                    End If
                                ElseIf (fieldType = ResourceStrings.ReadResourceString(-511259399)) Then
                                    ' Emits only the before and after texts, acting as a fixed
                                    ' literal within the line.
                                    line = line & UnescapeText(exportFields(1)(index - 1)) & UnescapeText(exportFields(2)(index - 1))
                                Else
                                    'Bad Configuration Items, Just Jump Over
                                End If
                            Next index

                            'Write Only If Duration Is Over
                            If (duration > 0) Then
                                ' A section whose rows added no positive seconds is dropped
                                ' entirely; exported turns True only once a line actually reaches
                                ' the file.
                                writer.Write(rowPrefix)
                                writer.Write(line)
                                writer.Write(rowSuffix)
                                exported = True
                            End If

                            ' Reseeds the section from the current row; line, details, duration
                            ' and breakSection must be cleared here, or the previous section's
                            ' text and seconds would carry into the next line.
                            sectionKey = reader(0)
                            column1 = reader(1)
                            column2 = reader(2)
                            currentKey = sectionKey
                            line = String.Empty
                            details = String.Empty
                            duration = 0
                            breakSection = False
                            sectionStart = rowStart
                            sectionDay = DateTime.ParseExact(sectionStart.Day.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259377) & sectionStart.Month.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259377) & sectionStart.Year.ToString(ResourceStrings.ReadResourceString(-511259385)), ResourceStrings.ReadResourceString(-511268401), Nothing)
                            For index = 5 To reader.FieldCount
                                extraValues(reader.GetName(index - 1)) = reader(index - 1)
                            Next index
                        End If

                        ' Only positive spans count, so a row whose end equals or precedes its
                        ' start adds nothing. A start of 10:00:00 and an end of 10:02:30 add 150
                        ' seconds.
                        If (DateDiff(DateInterval.Second, rowStart, rowEnd) > 0) Then
                            duration = Convert.ToUInt64(duration + DateDiff(DateInterval.Second, rowStart, rowEnd))
                        End If

                        ' Details stop growing once they reach 500 characters; the check comes
                        ' before appending, so the final text can exceed 500 by one entry plus its
                        ' separator.
                        If (Len(details) < 500) Then
                            If (details <> String.Empty) Then
                                details = details & ResourceStrings.ReadResourceString(-511268079)
                            End If

                            ' With daily grouping all rows share a day, so each entry shows only
                            ' the start and end times of day; other groupings prefix both ends
                            ' with day and month.
                            If (grouping = ResourceStrings.ReadResourceString(-511259374)) Then
                                details = details & rowStart.Hour.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259403) _
                                    & rowStart.Minute.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259403) _
                                    & rowStart.Second.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511278204) _
                                    & rowEnd.Hour.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259403) _
                                    & rowEnd.Minute.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259403) _
                                    & rowEnd.Second.ToString(ResourceStrings.ReadResourceString(-511273979))

                            ElseIf (dayFirst) Then
                                ' Day-first order for both ends of the span; the separator strings
                                ' between the parts come from the resource table.
                                details = details & rowStart.Day.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259377) _
                                & rowStart.Month.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511265482) _
                                & rowStart.Hour.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259403) _
                                & rowStart.Minute.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259403) _
                                & rowStart.Second.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511278204) _
                                & rowEnd.Day.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259377) _
                                & rowEnd.Month.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511265482) _
                                & rowEnd.Hour.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259403) _
                                & rowEnd.Minute.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259403) _
                                & rowEnd.Second.ToString(ResourceStrings.ReadResourceString(-511273979))

                            Else
                                ' The other order, month before day, for cultures whose short date
                                ' pattern puts the month first.
                                details = details & rowStart.Month.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259377) _
                                & rowStart.Day.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511265482) _
                                & rowStart.Hour.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259403) _
                                & rowStart.Minute.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259403) _
                                & rowStart.Second.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511278204) _
                                & rowEnd.Month.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259377) _
                                & rowEnd.Day.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511265482) _
                                & rowEnd.Hour.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259403) _
                                & rowEnd.Minute.ToString(ResourceStrings.ReadResourceString(-511273979)) & ResourceStrings.ReadResourceString(-511259403) _
                                & rowEnd.Second.ToString(ResourceStrings.ReadResourceString(-511273979))
                            End If
                        End If
                    Loop

                    '' Do For Last Section Writing
                    For index = 1 To fieldCount
                        ' Flushes the last section after the loop, since inside the loop a section
                        ' is written only when a later row closes it; the rendering rules match
                        ' those inside the loop.
                        Select Case exportFields(3)(index - 1)
                            Case ResourceStrings.ReadResourceString(-511277919)
                                separatorPos = InStr(sectionKey, ResourceStrings.ReadResourceString(-511259353))
                                If (separatorPos > 0) Then
                                    line = line & UnescapeText(exportFields(1)(index - 1)) & Mid(sectionKey, 1, separatorPos - 2) & UnescapeText(exportFields(2)(index - 1))
                                Else
                                    line = line & UnescapeText(exportFields(1)(index - 1)) & sectionKey & UnescapeText(exportFields(2)(index - 1))
                                End If
                            Case ResourceStrings.ReadResourceString(-511279000)
                                line = line & UnescapeText(exportFields(1)(index - 1)) & column1 & UnescapeText(exportFields(2)(index - 1))
                            Case ResourceStrings.ReadResourceString(-511279095)
                                line = line & UnescapeText(exportFields(1)(index - 1)) & column2 & UnescapeText(exportFields(2)(index - 1))
                            Case ResourceStrings.ReadResourceString(-511259444)
                                If (exportFields(4)(index - 1) = String.Empty) Then
                                    dateText = sectionStart.ToString()
                                    line = line & UnescapeText(exportFields(1)(index - 1)) & Mid(dateText, 1, InStr(dateText, ResourceStrings.ReadResourceString(-511265482)) - 1) & UnescapeText(exportFields(2)(index - 1))
                                Else
                                    line = line & UnescapeText(exportFields(1)(index - 1)) & sectionStart.ToString(exportFields(4)(index - 1)) & UnescapeText(exportFields(2)(index - 1))
                                End If
                            Case ResourceStrings.ReadResourceString(-511259449)
                                line = line & UnescapeText(exportFields(1)(index - 1)) & FormatTimeTemplate(exportFields(4)(index - 1), duration) & UnescapeText(exportFields(2)(index - 1))
                            Case ResourceStrings.ReadResourceString(-511259437)
                                line = line & UnescapeText(exportFields(1)(index - 1)) & details & UnescapeText(exportFields(2)(index - 1))
                            Case ResourceStrings.ReadResourceString(-511259423)
                                line = line & UnescapeText(exportFields(1)(index - 1)) & GetSetting(settingPrefix & ResourceStrings.ReadResourceString(-511274584) & exportFields(0)(index - 1), -1) & UnescapeText(exportFields(2)(index - 1))
                            Case ResourceStrings.ReadResourceString(-511268639)
                                If (extraValues.ContainsKey(exportFields(0)(index - 1))) Then
                                    line = line & UnescapeText(exportFields(1)(index - 1)) & extraValues(exportFields(0)(index - 1)) & UnescapeText(exportFields(2)(index - 1))
                                End If
                            Case ResourceStrings.ReadResourceString(-511259399)
                                line = line & UnescapeText(exportFields(1)(index - 1)) & UnescapeText(exportFields(2)(index - 1))
                            Case Else
                                'Bad Configuration Items, Just Jump Over
                        End Select
                    Next index

                    'Write Only If Duration Is Over
                    If (duration > 0) Then
                        ' The same zero-duration rule as in the loop applies to the final section.
                        writer.Write(rowPrefix)
                        writer.Write(line)
                        writer.Write(rowSuffix)
                        exported = True
                    End If

                    ' Footers are written once, after all section lines, and only when the file
                    ' was created.
                    writer.Write(tableFooter)
                    writer.Write(fileFooter)
                    writer.Close()
                End If

                reader.Close()
            Catch ex As System.Data.SQLite.SQLiteException
                ' Only SQLite errors are caught and logged with their message; other exceptions
                ' still run the Finally block and then propagate to the caller.
                WriteLogEntry(ResourceStrings.ReadResourceString(-511271919), ResourceStrings.ReadResourceString(-511259507) & ex.Message, True)
                exported = False
            Finally
                ' Cleanup runs on both paths: the writer is closed again, which has no effect on a
                ' closed StreamWriter, then the command is disposed, the connection closed and the
                ' reader lock released.
                If writer IsNot Nothing Then writer.Close()
                If (Not (command Is Nothing)) Then
                    command.Dispose()
                    connection.Close()
                End If
                Try
                    ' Release errors are swallowed so that they cannot replace the function's
                    ' result with an exception.
                    _dataLock.ReleaseReaderLock()
                Catch ex As Exception
                End Try
            End Try
        End If

        ' Assigning to the function name sets the return value; the closing log entry below still
        ' runs.
        ExportRecords = exported

        WriteLogEntry(ResourceStrings.ReadResourceString(-511278127), ResourceStrings.ReadResourceString(-511259475), True)
    End Function
End Class
