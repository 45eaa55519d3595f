Imports System.Data.SQLite
Imports System.IO
Imports System.Reflection

Public Class SettingsSyncTests

    <Fact>
    Public Sub LicenceTextDecryptsIntoItsFieldsOnlyWithItsKey()
        Dim form As New SettingsSync.MainForm()
        Dim encrypted As String = form.EncryptText("1.0" & Chr(0) & "2026-12-15" & Chr(0) & form.EncodeNumber(1), "key2026-12-15")
        Assert.Equal({"1.0", "2026-12-15", ChrW(2).ToString()}, form.SplitDecryptedFields(encrypted, "key2026-12-15"))
        ' A wrong key decrypts nothing and gives two empty fields, which ValidateLicense rejects.
        Dim fields() As String = form.SplitDecryptedFields(encrypted, "other")
        Assert.Equal(1, UBound(fields))
        Assert.Null(fields(0))
    End Sub

    <Fact>
    Public Sub NumbersRoundTripThroughBase253()
        Dim form As New SettingsSync.MainForm()
        ' 253 ^ 2 + 5 needs three digits: 1, 0 and 5, each stored one higher.
        Dim encoded As String = form.EncodeNumber(64014)
        Assert.Equal(New String({ChrW(2), ChrW(1), ChrW(6)}), encoded)
        Assert.Equal(64014UL, form.DecodeNumber(encoded))
    End Sub

    Private Shared Function ColumnsGrid(ByVal form As SettingsSync.MainForm) As DataGridView
        Return CType(GetType(SettingsSync.MainForm).GetField("_columnsGrid", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), DataGridView)
    End Function

    <Fact>
    Public Sub PrimaryGridRulesNeedAcceptAndDenyOrRejectUnderTheirOwnNames()
        Dim form As New SettingsSync.MainForm()
        Dim grid As DataGridView = ColumnsGrid(form)
        grid.Rows.Add("web", "10.0.0.1", "", "Accept")
        grid.Rows.Add("lan", "", "", "")
        Dim messages() As String = Split(form.ValidatePrimaryGrid(), vbCrLf)
        ' The Accept row is renamed, the unnamed values and missing action of "lan" are reported,
        ' and a Deny or Reject rule is missing.
        Assert.Equal("Accept", grid.Rows(0).Cells(0).Value)
        Assert.Equal(4, messages.Length)

        grid.Rows(1).Cells(0).Value = "Deny"
        grid.Rows(1).Cells(1).Value = "10.0.0.2"
        grid.Rows(1).Cells(3).Value = "Deny"
        Assert.Equal(String.Empty, form.ValidatePrimaryGrid())
    End Sub

    Private Shared Function Cache(ByVal form As SettingsSync.MainForm, ByVal fieldName As String) As Dictionary(Of String, String)
        Return CType(GetType(SettingsSync.MainForm).GetField(fieldName, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), Dictionary(Of String, String))
    End Function

    <Fact>
    Public Sub SettingsSaveStoresTheSettingsAndNotTheValueMap()
        Dim fileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")
        TestDatabase.Execute("Data Source=" & fileName, "CREATE TABLE Setting ([Section] TEXT, [Key] TEXT, Value TEXT, [Description] TEXT)")
        Dim form As New SettingsSync.MainForm()
        GetType(SettingsSync.MainForm).GetField("_connectionString", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(form, "Data Source=" & fileName)
        form.InitializeSettings()
        Cache(form, "_pathCache")("map") = "M"
        form.LoadSettings(String.Empty)
        Cache(form, "_nameCache")("printer") = "P1"

        form.OnSaveSettingsClick(Nothing, EventArgs.Empty)
        form.LoadSettings(String.Empty)
        Assert.Equal("P1", Cache(form, "_nameCache")("printer"))
        Assert.False(Cache(form, "_nameCache").ContainsKey("map"))
        File.Delete(fileName)
    End Sub

    <Fact>
    Public Sub ValueMapSaveUpdatesTheRowThatExists()
        Dim connectionString As String = "Data Source=" & Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")
        TestDatabase.Execute(connectionString, "CREATE TABLE Setting ([Section] TEXT, [Key] TEXT, Value TEXT, [Description] TEXT);" &
            "INSERT INTO Setting VALUES ('', 'map', 'old', 'kept')")
        Dim form As New SettingsSync.MainForm()
        GetType(SettingsSync.MainForm).GetField("_connectionString", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(form, connectionString)
        form.InitializeSettings()
        Cache(form, "_pathCache")("map") = "M"

        form.OnSaveValueMapClick(Nothing, EventArgs.Empty)
        form.OnSaveValueMapClick(Nothing, EventArgs.Empty)
        Assert.Equal("1 M kept", TestDatabase.Scalar(connectionString, "SELECT COUNT(*) || ' ' || Value || ' ' || [Description] FROM Setting WHERE [Key] = 'map'"))
        File.Delete(New SQLiteConnectionStringBuilder(connectionString).DataSource)
    End Sub

    <Fact>
    Public Sub ConnectionSettingsAcceptAnExistingFolderAndCheckMailAddresses()
        ' Closed from the title bar, without OK, the dialog is not accepted.
        Dim settings As New SettingsSync.ConnectionSettingsForm()
        settings.ApplyOptions(True, True)
        settings.Show()
        settings.Close()
        Assert.False(settings.IsAccepted())
        settings = New SettingsSync.ConnectionSettingsForm()
        settings.ApplyOptions(True, True)
        settings.Path = Path.GetTempPath()
        settings.OnOkClick(Nothing, EventArgs.Empty)
        Assert.True(settings.IsAccepted())
        Assert.True(settings.IsValidEmail("station.one@example-mail.com"))
        Assert.False(settings.IsValidEmail("station@localhost"))
        Assert.False(settings.IsValidEmail("station one@example.com"))
    End Sub

    <Fact>
    Public Sub PasswordPromptMatchesOnlyTheExpectedPassword()
        Dim prompt As New SettingsSync.PasswordPromptForm()
        Dim box As TextBox = prompt.Controls.OfType(Of TextBox)().Single()
        prompt.SetExpectedPassword("code")
        box.Text = "Code"
        Assert.False(prompt.IsPasswordMatch())
        box.Text = "code"
        Assert.True(prompt.IsPasswordMatch())
    End Sub

    <Fact>
    Public Sub WatchFormListsTheCheckInRowsOfItsDatabase()
        Dim fileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")
        Dim builder As New SQLiteConnectionStringBuilder()
        builder.DataSource = fileName
        builder.Password = "YOUR_DATABASE_PASSWORD"
        TestDatabase.Execute(builder.ToString(), "CREATE TABLE CheckIn (FirstName TEXT, SecondName TEXT, ParticipantNum TEXT, CheckoutTime DATETIME, SurveyCompleted DATETIME, GhostDeleted BOOLEAN);" &
            "INSERT INTO CheckIn VALUES ('Ann', 'Lee', '7', '2026-12-15 10:00:00', NULL, 0);" &
            "INSERT INTO CheckIn VALUES ('Bob', 'Ray', '8', NULL, NULL, 0);" &
            "INSERT INTO CheckIn VALUES ('Cid', 'Fox', '9', NULL, NULL, 1);")

        Using watch As New SettingsSync.DatabaseWatchForm()
            watch.SetDatabasePath(fileName)
            watch.LoadRows()
            Dim grid As DataGridView = CType(watch.Controls("CheckInDataGridView"), DataGridView)
            Dim rows As DataTable = CType(grid.DataSource, DataTable)
            ' The admin view lists the deleted row too.
            Assert.Equal(3, rows.Rows.Count)
            ' Checked out without a survey counts as approved.
            Assert.Equal({True, False, False}, rows.Rows.Cast(Of DataRow)().Select(Function(row) CBool(row("Approved"))).ToArray())

            CType(watch.Controls("RunAsAdminCheckBox"), CheckBox).Checked = False
            rows = CType(grid.DataSource, DataTable)
            Assert.Equal({"Ann", "Bob"}, rows.Rows.Cast(Of DataRow)().Select(Function(row) CStr(row("FirstName"))).ToArray())
        End Using
        File.Delete(fileName)
    End Sub

End Class
