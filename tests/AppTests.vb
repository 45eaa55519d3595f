Imports System.Data.SQLite
Imports System.IO

Public Class AppTests

    Private Shared Function PasswordBox(ByVal form As Form) As TextBox
        Return form.Controls.OfType(Of TextBox)().Single()
    End Function

    <Fact>
    Public Sub PasswordFormsAcceptOnlyTheExpectedPassword()
        Dim plain As New App.PasswordForm()
        plain.SetExpectedPassword("secret")
        PasswordBox(plain).Text = "Secret"
        Assert.False(plain.CheckPassword())
        PasswordBox(plain).Text = "secret"
        Assert.True(plain.CheckPassword())

        Dim prompt As New App.PasswordPromptForm()
        prompt.SetExpectedPassword("secret")
        PasswordBox(prompt).Text = "wrong"
        Assert.False(prompt.IsPasswordMatch())
        PasswordBox(prompt).Text = "secret"
        Assert.True(prompt.IsPasswordMatch())
        ' A new expected password clears what was typed for the old one.
        prompt.SetExpectedPassword("other")
        Assert.False(prompt.IsPasswordMatch())
    End Sub

    <Fact>
    Public Sub LogEntryFormCancelUnconfirmsInBothModes()
        Dim create As New App.LogEntryForm()
        create.SetMode(True, String.Empty, Path.GetTempPath())
        create.Controls("txt_Name").Text = "name"
        Assert.True(create.IsConfirmed())
        create.OnCancelClick(create, EventArgs.Empty)
        Assert.False(create.IsConfirmed())

        Dim update As New App.LogEntryForm()
        update.SetMode(False, "name", Path.GetTempPath())
        Assert.Equal("name", update.Controls("txt_Name").Text)
        Assert.False(update.Controls("txt_Name").Enabled)
        update.OnCancelClick(update, EventArgs.Empty)
        Assert.False(update.IsConfirmed())
    End Sub

    <Fact>
    Public Sub ImportMarkersAreDecodedAndFoundByPosition()
        Dim form As New App.MainForm()
        Dim marker As String = form.UnescapeText("\t<R>")
        Assert.Equal(vbTab & "<R>", marker)
        Assert.Equal(String.Empty, form.UnescapeText(Nothing))
        Assert.Equal(4, form.FindMarker("abc" & vbTab & "<R>x", marker))
        Assert.Equal(0, form.FindMarker("abc<R>x", marker))
        ' Binary compare: letter case counts.
        Assert.Equal(0, form.FindMarker("abc" & vbTab & "<r>", marker))
        ' An empty marker is never found (InStr would give 1).
        Assert.Equal(0, form.FindMarker("abc", String.Empty))
    End Sub

    <Fact>
    Public Sub TimeTemplateShowsThePartsOfTheSpan()
        Dim form As New App.MainForm()
        Dim template As String = String.Join(" ", {ResourceStrings.ReadResourceString(-511273927), ResourceStrings.ReadResourceString(-511273935),
                                                   ResourceStrings.ReadResourceString(-511273015), ResourceStrings.ReadResourceString(-511273023)})
        ' 90061 seconds are 1 day, 1 hour, 1 minute and 1 second.
        Assert.Equal("1 1 1 1", form.FormatTimeTemplate(template, 90061))
    End Sub

    <Fact>
    Public Sub FailedQueriesLeaveNoLockHeld()
        Dim fileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")
        Dim form As New App.MainForm()
        GetType(App.MainForm).GetField("_connectionString", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(form, "Data Source=" & fileName)
        ' Log level 0 keeps the errors out of the log database.
        Dim settings = CType(GetType(App.MainForm).GetField("_settingsCache", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(form), Dictionary(Of String, String))
        settings(ResourceStrings.ReadResourceString(-511273508)) = "0"
        Dim dataLock = CType(GetType(App.MainForm).GetField("_dataLock", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing), Threading.ReaderWriterLock)

        ' The placeholder query texts are no SQL, so each query fails.
        Assert.Throws(Of ApplicationException)(Function() form.LookupValue("group", "section", "key"))
        Assert.False(dataLock.IsReaderLockHeld)
        form.LoadGrid()
        Assert.False(dataLock.IsReaderLockHeld)
        File.Delete(fileName)
    End Sub

    <Fact>
    Public Sub BackupDatabaseWithoutPasswordGetsIt()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(folder)
        Dim fileName As String = folder & ResourceStrings.ReadResourceString(-511274013)
        Dim builder As New SQLiteConnectionStringBuilder()
        builder.DataSource = fileName
        TestDatabase.Execute(builder.ToString(), "CREATE TABLE t (x INTEGER)")

        Dim form As New App.MainForm()
        GetType(App.MainForm).GetField("_backupRoot", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(form, folder)
        Assert.True(form.PwdDatabaseFile())

        builder.Password = ResourceStrings.ReadResourceString(-511273994)
        Assert.Equal(0L, TestDatabase.Scalar(builder.ToString(), "SELECT COUNT(*) FROM t"))
        ' Now it opens with the password, and a file that is no database opens neither way.
        Assert.True(form.PwdDatabaseFile())
        File.WriteAllText(fileName, "no database")
        Assert.False(form.PwdDatabaseFile())
        Directory.Delete(folder, True)
    End Sub

End Class
