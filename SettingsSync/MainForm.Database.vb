' Keeps the form's SQLite store and its combo boxes in step. Each method opens its own connection
' from _connectionString and runs parameterized commands whose SQL text and parameter names come
' from ResourceStrings.A, then closes the connection before returning. Reload methods copy a
' query's first column into one or more combo boxes and put back earlier selections. Lookup
' methods return strings or fill _pathCache, and delete methods bind a single name.
' InitializeDatabase creates the schema, writes a fixed row set plus an encrypted, date-based row,
' and ends by calling ImportFile. SQLite errors raised while executing a command are shown in a
' message box and the method carries on, so callers get partial or default results instead of an
' exception.
Imports System.Data.SQLite
Imports System.Runtime.InteropServices

Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Filled by ReloadSelectors from the same rows as _comboFirst and _comboSecond, but unlike
    ''' those two its selection is not put back after a reload.
    ''' </summary>
    Private _profileCombo As ComboBox
    ''' <summary>
    ''' Refilled by ReloadCategories with the same rows as _comboCategory; after Items.Clear its
    ''' selection is not restored.
    ''' </summary>
    Private _comboCategoryTarget As ComboBox
    Private _comboFirst As ComboBox
    Private _comboSecond As ComboBox
    Private _comboCategory As ComboBox
    Private _comboList As ComboBox
    ''' <summary>
    ''' Filled by LoadValueMap, which maps a row's first column to its second column; it must
    ''' already exist when LoadValueMap reads rows.
    ''' </summary>
    Private _pathCache As Dictionary(Of String, String)
    ''' <summary>
    ''' Set by SetValueMap when active is False; it refers to the caller's dictionary, so later
    ''' changes the caller makes are seen here too.
    ''' </summary>
    Private _aliasCache As Dictionary(Of String, String)
    ''' <summary>
    ''' Set by SetValueMap when active is True; like _aliasCache it shares the caller's dictionary
    ''' object rather than a copy.
    ''' </summary>
    Private _activeValues As Dictionary(Of String, String)

    ''' <summary>
    ''' Two-phase lookup: the first query collects the description column for key, then one query
    ''' per description fetches a single value, and the results are returned in the same order as
    ''' the descriptions.
    ''' </summary>
    Public Function GetNamesByKey(ByVal key As String) As String()
        Dim connection As New SQLiteConnection
        connection.ConnectionString = _connectionString
        connection.Open()

        Dim command As SQLiteCommand

        Dim descriptions() As String
        ' descriptions starts with one slot and count starts at -1, so count is always the index
        ' of the last filled slot; with zero rows it stays at -1.
        ReDim descriptions(0)
        Dim count As Integer = -1
        command = connection.CreateCommand
        command.CommandText = ResourceStrings.A(642323120)
        command.Parameters.AddWithValue(ResourceStrings.A(642343285), key)
        command.Parameters.AddWithValue(ResourceStrings.A(642343275), ResourceStrings.A(642322770))
        command.Parameters.AddWithValue(ResourceStrings.A(642343238), ResourceStrings.A(642322778))
        command.Parameters.AddWithValue(ResourceStrings.A(642343052), ResourceStrings.A(642350575))
        Dim reader As SQLiteDataReader
        Try
            reader = command.ExecuteReader()
            While reader.Read()
                count = count + 1
                ' The array grows by exactly one element per row, and ReDim Preserve copies it
                ' each time, so cost rises with the square of the row count.
                ReDim Preserve descriptions(count)
                descriptions(count) = CStr(reader.Item(0))
            End While
            reader.Close()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        Dim results(), current As String
        Dim i As Integer
        ' When count is -1, ReDim results(-1) yields a zero-length array and the loop below never
        ' runs, so a key with no rows returns an empty array, not Nothing.
        ReDim results(count)
        For i = 0 To count
            ' Mid is 1-based, so start 15 drops the first 14 characters: a 20-character
            ' description leaves its last 6, and one shorter than 15 characters leaves an empty
            ' string.
            current = Mid(descriptions(i), 15)
            command.CommandText = ResourceStrings.A(642322764)
            command.Parameters.AddWithValue(ResourceStrings.A(642343285), key)
            command.Parameters.AddWithValue(ResourceStrings.A(642343275), ResourceStrings.A(642322770))
            ' The third parameter of the second query is a fixed prefix joined to the trimmed
            ' description text.
            command.Parameters.AddWithValue(ResourceStrings.A(642343238), ResourceStrings.A(642339995) & current)
            Try
                reader = command.ExecuteReader()
                reader.Read()
                ' When no row matches, results(i) stays Nothing, so the returned array can hold
                ' Nothing entries while staying index-aligned with the descriptions.
                If reader.HasRows Then
                    results(i) = CStr(reader.Item(0))
                End If
                reader.Close()
            Catch ex As SQLiteException
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
            End Try
        Next

        command.Dispose()
        connection.Close()

        Return results
    End Function

    ''' <summary>
    ''' Chooses which field receives the dictionary by the flag alone. Nothing is merged, so the
    ''' previous dictionary in that field is simply replaced.
    ''' </summary>
    Public Sub SetValueMap( _
        ByVal values As Dictionary(Of String, String), _
        ByVal active As Boolean)
        If active Then
            _activeValues = values
        Else
            _aliasCache = values
        End If
    End Sub

    ''' <summary>
    ''' Creates the schema, writes one row for _currentUser and a fixed series of four-parameter
    ''' rows, then stores an encrypted row, shows the expiry date and imports the file in
    ''' _dataFolder.
    ''' </summary>
    Public Sub InitializeDatabase()
        Dim connection As New SQLiteConnection
        connection.ConnectionString = _connectionString
        connection.Open()
        Dim command As SQLiteCommand = connection.CreateCommand

        Dim sql As String
        ' The schema SQL is put together from fifteen fragments, several of them used more than
        ' once, and is run as one command text.
        sql = ResourceStrings.A(642322891)
        sql += ResourceStrings.A(642322917)
        sql += ResourceStrings.A(642322436)
        sql += ResourceStrings.A(642322471)
        sql += ResourceStrings.A(642322503)
        sql += ResourceStrings.A(642322535)
        sql += ResourceStrings.A(642322540)
        sql += ResourceStrings.A(642322572)
        sql += ResourceStrings.A(642322643)
        sql += ResourceStrings.A(642322471)
        sql += ResourceStrings.A(642322503)
        sql += ResourceStrings.A(642322535)
        sql += ResourceStrings.A(642322674)
        sql += ResourceStrings.A(642322669)
        sql += ResourceStrings.A(642322535)
        command.CommandText = sql

        Try
            command.ExecuteNonQuery()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        ' The same command object is reused here with a single parameter bound to _currentUser.
        command.CommandText = ResourceStrings.A(642326324)
        command.Parameters.AddWithValue(ResourceStrings.A(642326350), _currentUser)

        Try
            command.ExecuteNonQuery()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        ' Each block from here on runs the same command text that ImportFile uses, binding True,
        ' an empty string, a fixed name and a value. A failing block shows a message and the next
        ' block still runs.
        command.CommandText = ResourceStrings.A(642326393)

        Try
            command.Parameters.AddWithValue(ResourceStrings.A(642343423), True)
            command.Parameters.AddWithValue(ResourceStrings.A(642343070), String.Empty)
            command.Parameters.AddWithValue(ResourceStrings.A(642343238), ResourceStrings.A(642344038))
            command.Parameters.AddWithValue(ResourceStrings.A(642343052), _password)
            command.ExecuteNonQuery()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        Dim today As DateTime = Now
        ' The expiry is 30 days after the current moment, keeping the time of day: on the 5th of a
        ' 31-day month it falls on the 4th of the next month.
        Dim expiry As DateTime = today.AddDays(30.0)

        ' todayText is formatted once and reused both as a stored value below and inside the
        ' encryption key, so both hold exactly the same string.
        Dim todayText As String = today.ToString(ResourceStrings.A(642342365))
        command.CommandText = ResourceStrings.A(642326393)
        Try
            command.Parameters.AddWithValue(ResourceStrings.A(642343423), True)
            command.Parameters.AddWithValue(ResourceStrings.A(642343070), String.Empty)
            command.Parameters.AddWithValue(ResourceStrings.A(642343238), ResourceStrings.A(642344090))
            command.Parameters.AddWithValue(ResourceStrings.A(642343052), todayText)
            command.ExecuteNonQuery()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        command.CommandText = ResourceStrings.A(642326393)
        Try
            command.Parameters.AddWithValue(ResourceStrings.A(642343423), True)
            command.Parameters.AddWithValue(ResourceStrings.A(642343070), String.Empty)
            command.Parameters.AddWithValue(ResourceStrings.A(642343238), ResourceStrings.A(642344256))
            command.Parameters.AddWithValue(ResourceStrings.A(642343052), ResourceStrings.A(642344305))
            command.ExecuteNonQuery()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        command.CommandText = ResourceStrings.A(642326393)
        Try
            command.Parameters.AddWithValue(ResourceStrings.A(642343423), True)
            command.Parameters.AddWithValue(ResourceStrings.A(642343070), String.Empty)
            command.Parameters.AddWithValue(ResourceStrings.A(642343238), ResourceStrings.A(642343130))
            command.Parameters.AddWithValue(ResourceStrings.A(642343052), String.Empty)
            command.ExecuteNonQuery()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        command.CommandText = ResourceStrings.A(642326393)
        Try
            command.Parameters.AddWithValue(ResourceStrings.A(642343423), True)
            command.Parameters.AddWithValue(ResourceStrings.A(642343070), String.Empty)
            command.Parameters.AddWithValue(ResourceStrings.A(642343238), ResourceStrings.A(642343109))
            command.Parameters.AddWithValue(ResourceStrings.A(642343052), String.Empty)
            command.ExecuteNonQuery()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        command.CommandText = ResourceStrings.A(642326393)
        Try
            command.Parameters.AddWithValue(ResourceStrings.A(642343423), True)
            command.Parameters.AddWithValue(ResourceStrings.A(642343070), String.Empty)
            command.Parameters.AddWithValue(ResourceStrings.A(642343238), ResourceStrings.A(642343156))
            command.Parameters.AddWithValue(ResourceStrings.A(642343052), String.Empty)
            command.ExecuteNonQuery()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        command.CommandText = ResourceStrings.A(642326393)
        Try
            command.Parameters.AddWithValue(ResourceStrings.A(642343423), True)
            command.Parameters.AddWithValue(ResourceStrings.A(642343070), String.Empty)
            command.Parameters.AddWithValue(ResourceStrings.A(642343238), ResourceStrings.A(642343140))
            command.Parameters.AddWithValue(ResourceStrings.A(642343052), String.Empty)
            command.ExecuteNonQuery()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        command.CommandText = ResourceStrings.A(642326393)
        Try
            command.Parameters.AddWithValue(ResourceStrings.A(642343423), True)
            command.Parameters.AddWithValue(ResourceStrings.A(642343070), String.Empty)
            command.Parameters.AddWithValue(ResourceStrings.A(642343238), ResourceStrings.A(642346773))
            command.Parameters.AddWithValue(ResourceStrings.A(642343052), ResourceStrings.A(642346740))
            command.ExecuteNonQuery()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        command.CommandText = ResourceStrings.A(642326393)
        Try
            command.Parameters.AddWithValue(ResourceStrings.A(642343423), True)
            command.Parameters.AddWithValue(ResourceStrings.A(642343070), String.Empty)
            command.Parameters.AddWithValue(ResourceStrings.A(642343238), ResourceStrings.A(642346761))
            command.Parameters.AddWithValue(ResourceStrings.A(642343052), String.Empty)
            command.ExecuteNonQuery()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        command.CommandText = ResourceStrings.A(642326393)
        Try
            command.Parameters.AddWithValue(ResourceStrings.A(642343423), True)
            command.Parameters.AddWithValue(ResourceStrings.A(642343070), String.Empty)
            command.Parameters.AddWithValue(ResourceStrings.A(642343238), ResourceStrings.A(642346813))
            command.Parameters.AddWithValue(ResourceStrings.A(642343052), String.Empty)
            command.ExecuteNonQuery()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        Dim encrypted As String
        With Me
            ' The plaintext joins _currentUser, todayText, the expiry formatted one way and two
            ' EncodeNumber(1) results with fixed separators. The key is a fixed prefix followed by
            ' todayText.
            encrypted = .EncryptText(ResourceStrings.A(642326504) & _currentUser & ResourceStrings.A(642338875) & todayText & ResourceStrings.A(642338875) & expiry.ToString(ResourceStrings.A(642345351)) & ResourceStrings.A(642326039) & Me.EncodeNumber(1) & ResourceStrings.A(642338875) & Me.EncodeNumber(1), ResourceStrings.A(642343913) & todayText)
        End With
        command.CommandText = ResourceStrings.A(642326393)
        Try
            command.Parameters.AddWithValue(ResourceStrings.A(642343423), True)
            command.Parameters.AddWithValue(ResourceStrings.A(642343070), String.Empty)
            command.Parameters.AddWithValue(ResourceStrings.A(642343238), ResourceStrings.A(642343928))
            command.Parameters.AddWithValue(ResourceStrings.A(642343052), encrypted)
            command.ExecuteNonQuery()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try
        command.Dispose()
        connection.Close()

        ' Shown only after the connection is closed; it reports the same expiry value, formatted
        ' differently from the encrypted copy.
        MsgBox(ResourceStrings.A(642326081) & expiry.ToString(ResourceStrings.A(642343570)) & ResourceStrings.A(642341921), MsgBoxStyle.Exclamation, ResourceStrings.A(642326238))

        ' ImportFile opens its own connection, so it runs after this one is closed; passing True
        ' deletes the file once it has been read.
        Me.ImportFile(_dataFolder & ResourceStrings.A(642344048), True)

    End Sub

    ''' <summary>
    ''' Runs one command with name bound to the parameter that other methods use for the key. The
    ''' ExecuteNonQuery count is ignored, so the caller is not told whether any row matched.
    ''' </summary>
    Public Sub DeleteBackup(ByVal name As String)
        Dim connection As New SQLiteConnection
        connection.ConnectionString = _connectionString
        connection.Open()

        Dim command As SQLiteCommand = connection.CreateCommand
        command.CommandText = ResourceStrings.A(642326266)

        Try
            command.Parameters.AddWithValue(ResourceStrings.A(642343070), name)
            command.ExecuteNonQuery()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        command.Dispose()
        connection.Close()
    End Sub

    Public Sub LoadListItems()
        Dim connection As New SQLiteConnection
        connection.ConnectionString = _connectionString
        connection.Open()

        ' The list is cleared before the query runs, so a SQLite error leaves it empty rather than
        ' stale.
        _comboList.Items.Clear()

        Dim command As SQLiteCommand = connection.CreateCommand
        command.CommandText = ResourceStrings.A(642343321)
        ' Binds False to the same flag parameter that InitializeDatabase and ImportFile set to
        ' True when writing.
        command.Parameters.AddWithValue(ResourceStrings.A(642343423), False)

        Try
            Dim reader As SQLiteDataReader = command.ExecuteReader()
            While reader.Read()
                _comboList.Items.Add(reader(0))
            End While
            reader.Close()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        command.Dispose()
        connection.Close()
    End Sub

    ''' <summary>
    ''' Deletes by name through the same parameter that GetNamesByKey and RecordExists use for their
    ''' key. As in DeleteBackup, the affected row count is not checked.
    ''' </summary>
    Public Sub DeleteItem(ByVal name As String)
        Dim connection As New SQLiteConnection
        connection.ConnectionString = _connectionString
        connection.Open()

        Dim command As SQLiteCommand = connection.CreateCommand
        command.CommandText = ResourceStrings.A(642325810)

        Try
            command.Parameters.AddWithValue(ResourceStrings.A(642343285), name)
            command.ExecuteNonQuery()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        command.Dispose()
        connection.Close()
    End Sub

    ''' <summary>
    ''' Checks HasRows without calling Read. A SQLite error leaves exists False, so False means
    ''' either that no row matched or that the query failed.
    ''' </summary>
    Public Function RecordExists(ByVal name As String, ByVal value As String) As Boolean
        Dim connection As New SQLiteConnection
        Dim exists As Boolean = False

        connection.ConnectionString = _connectionString
        connection.Open()

        Dim command As SQLiteCommand = connection.CreateCommand
        command.CommandText = ResourceStrings.A(642325883)

        command.Parameters.AddWithValue(ResourceStrings.A(642343285), name)
        command.Parameters.AddWithValue(ResourceStrings.A(642343275), value)

        Try
            Dim reader As SQLiteDataReader = command.ExecuteReader()
            If reader.HasRows Then
                exists = True
            End If
            reader.Close()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        command.Dispose()
        connection.Close()

        Return exists
    End Function

    Public Sub ReloadCategories()
        Dim connection As New SQLiteConnection
        connection.ConnectionString = _connectionString
        connection.Open()

        ' The selection is captured before Items.Clear, which resets it.
        Dim oldCategory As String = CStr(_comboCategory.SelectedItem)
        _comboCategory.Items.Clear()
        _comboCategoryTarget.Items.Clear()

        Dim command As SQLiteCommand = connection.CreateCommand
        command.CommandText = ResourceStrings.A(642325980)
        Try
            Dim reader As SQLiteDataReader = command.ExecuteReader()
            While reader.Read()
                _comboCategory.Items.Add(reader(0))
                _comboCategoryTarget.Items.Add(reader(0))
            End While
            reader.Close()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        ' The earlier category is set again after refilling; only _comboCategory gets this, not
        ' _comboCategoryTarget.
        _comboCategory.SelectedItem = oldCategory

        command.Dispose()
        connection.Close()
    End Sub

    ''' <summary>
    ''' Runs a different command text from DeleteItem but binds name to the same parameter.
    ''' </summary>
    Public Sub RemoveAllBy(ByVal name As String)
        Dim connection As New SQLiteConnection
        connection.ConnectionString = _connectionString
        connection.Open()

        Dim command As SQLiteCommand = connection.CreateCommand
        command.CommandText = ResourceStrings.A(642325558)

        Try
            command.Parameters.AddWithValue(ResourceStrings.A(642343285), name)
            command.ExecuteNonQuery()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        command.Dispose()
        connection.Close()
    End Sub

    Public Sub ReloadSelectors()
        Dim connection As New SQLiteConnection
        connection.ConnectionString = _connectionString
        connection.Open()

        ' Both selections are read before the three lists are cleared, because clearing drops
        ' them.
        Dim oldFirst As String = CStr(_comboFirst.SelectedItem)
        Dim oldSecond As String = CStr(_comboSecond.SelectedItem)
        _comboSecond.Items.Clear()
        _comboFirst.Items.Clear()
        _profileCombo.Items.Clear()

        Dim command As SQLiteCommand = connection.CreateCommand
        command.CommandText = ResourceStrings.A(642325631)
        Try
            Dim reader As SQLiteDataReader = command.ExecuteReader()
            While reader.Read()
                _comboSecond.Items.Add(reader(0))
                _comboFirst.Items.Add(reader(0))
                _profileCombo.Items.Add(reader(0))
            End While
            reader.Close()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        ' Only the first two combo boxes get their earlier selection back; _profileCombo is left
        ' without one.
        _comboFirst.SelectedItem = oldFirst
        _comboSecond.SelectedItem = oldSecond

        command.Dispose()
        connection.Close()
    End Sub

    ''' <summary>
    ''' Hands the work to QueryFirstValue, passing the flag as False along with key and description
    ''' under the same parameter names that the insert blocks use.
    ''' </summary>
    Public Function GetValue(ByVal key As String, ByVal description As String) As String
        Return QueryFirstValue(ResourceStrings.A(642325713), New SQLiteParameter(ResourceStrings.A(642343423), False), New SQLiteParameter(ResourceStrings.A(642343070), key), New SQLiteParameter(ResourceStrings.A(642343238), description))
    End Function

    Public Sub LoadValueMap(ByVal key As String)
        Dim connection As New SQLiteConnection
        ' InitializeSettings runs before the connection opens and before any row is read into
        ' _pathCache.
        InitializeSettings()
        connection.ConnectionString = _connectionString
        connection.Open()

        Dim command As SQLiteCommand = connection.CreateCommand
        command.CommandText = ResourceStrings.A(642325328)
        command.Parameters.AddWithValue(ResourceStrings.A(642343423), False)
        command.Parameters.AddWithValue(ResourceStrings.A(642343070), key)
        Try
            Dim reader As SQLiteDataReader = command.ExecuteReader()
            While reader.Read()
                ' Existing keys are overwritten instead of added, so duplicate rows do not throw:
                ' rows (a,1) then (a,2) leave a=2. Entries left from earlier calls that are not in
                ' this result stay in place.
                If _pathCache.ContainsKey(CStr(reader.Item(0))) Then
                    _pathCache(CStr(reader.Item(0))) = CStr(reader.Item(1))
                Else
                    _pathCache.Add(CStr(reader.Item(0)), CStr(reader.Item(1)))
                End If
            End While
            reader.Close()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        command.Dispose()
        connection.Close()
    End Sub

    ''' <summary>
    ''' Imports the global settings a local file holds, one "key=value" a line, into the shared
    ''' database through the insert InitializeDatabase uses, then deletes the file when asked. A
    ''' missing file imports nothing. A SQLite error shows a message and the next line is tried.
    ''' </summary>
    Public Sub ImportFile(ByVal fileName As String, ByVal deleteAfter As Boolean)
        ' Returns before any connection is opened, so a missing file costs no database work.
        If Not IO.File.Exists(fileName) Then Return

        Dim connection As New SQLiteConnection
        connection.ConnectionString = _connectionString
        connection.Open()

        Dim command As SQLiteCommand = connection.CreateCommand
        command.CommandText = ResourceStrings.A(642326393)
        For Each line As String In IO.File.ReadAllLines(fileName)
            ' Split with a limit of 2 splits only at the first "=": "a=b=c" gives "a" and "b=c". A
            ' line with no "=" gives one part and is skipped, while "=x" is accepted with an empty
            ' name.
            Dim parts() As String = line.Split(New Char() {"="c}, 2)
            If parts.Length = 2 Then
                ' The command object is reused for every line, so without Clear each line's
                ' parameters would pile up on top of the previous ones.
                command.Parameters.Clear()
                command.Parameters.AddWithValue(ResourceStrings.A(642343423), True)
                command.Parameters.AddWithValue(ResourceStrings.A(642343070), String.Empty)
                command.Parameters.AddWithValue(ResourceStrings.A(642343238), parts(0))
                command.Parameters.AddWithValue(ResourceStrings.A(642343052), parts(1))
                Try
                    command.ExecuteNonQuery()
                Catch ex As SQLiteException
                    MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
                End Try
            End If
        Next

        command.Dispose()
        connection.Close()

        ' The file is deleted after the connection closes, even when some lines failed with SQLite
        ' errors. Any other exception escapes before this line and leaves the file in place.
        If deleteAfter Then IO.File.Delete(fileName)
    End Sub

End Class
