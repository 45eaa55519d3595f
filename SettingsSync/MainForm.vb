Imports System.Data.SQLite
Imports System.Globalization
Imports System.Security.Cryptography

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form


#Region " Parameters "

    Private _mainTabs As TabControl
    Private _detailTabs As TabControl

    Private _appName As String
    Private _currentUser As String
    Private _password As String

    Private _nameCache As Dictionary(Of String, String)
    Private _profileValues As Dictionary(Of String, String)

    Private _currentPath As String
    Private _connectionString As String ' Connection string to the database

    Private _canContinue As Boolean

    Private _dataFolder As String
    Private _appDirectory As String

    Private _advancedTab As TabPage
    Private _diagnosticsTab As TabPage
    Private _extraTabsVisible As Boolean
    Private _retryAttempts As Integer

#End Region

#Region " Form procedures "

#Region " Declarations "

    Public Declare Function IsUserAnAdmin Lib "shell32.dll" () As Boolean

    Public Function HasCommandLineArg(ByVal arg As String) As Boolean
        Dim i As Integer
        Dim bResult As Boolean = False

        arg = ResourceStrings.GetString(642349476) & UCase(arg)

        For i = 1 To My.Application.CommandLineArgs.Count Step 1
            If UCase(My.Application.CommandLineArgs.Item(i - 1)) = arg Then bResult = True
        Next

        Return bResult
    End Function

    Public Sub RunStartupCheck()
        Dim sharedpathconfigfilename As String
        Dim sDBfilename As String
        Dim sDatabaseVersion As String
        Dim cnstrbuilder As SQLiteConnectionStringBuilder = New SQLiteConnectionStringBuilder
        Dim dValidityDate As DateTime
        Dim sNewSharedPath As String


        _password = String.Empty


        _currentUser = FileVersionInfo.GetVersionInfo(Application.ExecutablePath).FileVersion
        _appName = ResourceStrings.GetString(642349484)
        _canContinue = True
        _retryAttempts = 0


        _appDirectory = System.Reflection.Assembly.GetExecutingAssembly.Location()
        _appDirectory = Mid(_appDirectory, 1, _appDirectory.LastIndexOf(System.IO.Path.DirectorySeparatorChar) + 1)

        _dataFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & System.IO.Path.DirectorySeparatorChar & ResourceStrings.GetString(642349513) & System.IO.Path.DirectorySeparatorChar

        If Mid(_dataFolder, Len(_dataFolder), 1) <> System.IO.Path.DirectorySeparatorChar Then
            _dataFolder &= System.IO.Path.DirectorySeparatorChar
        End If

        If Not System.IO.Directory.Exists(_dataFolder) Then
            System.IO.Directory.CreateDirectory(_dataFolder)
        End If

        sharedpathconfigfilename = _dataFolder & ResourceStrings.GetString(642349567)

        If Not System.IO.File.Exists(sharedpathconfigfilename) Then

            If Mid(_appDirectory, Len(_appDirectory), 1) <> System.IO.Path.DirectorySeparatorChar Then
                If System.IO.File.Exists(_appDirectory & System.IO.Path.DirectorySeparatorChar & ResourceStrings.GetString(642349078)) Then
                    My.Forms.ConnectionSettingsForm.Path = _dataFolder
                End If
            Else
                If System.IO.File.Exists(_appDirectory & ResourceStrings.GetString(642349078)) Then
                    My.Forms.ConnectionSettingsForm.Path = _dataFolder
                End If
            End If

            My.Forms.ConnectionSettingsForm.ApplyOptions(False, True)
            My.Forms.ConnectionSettingsForm.ShowDialog()

            If My.Forms.ConnectionSettingsForm.IsAccepted() Then
                _currentPath = My.Forms.ConnectionSettingsForm.Path

                If System.IO.Directory.Exists(_currentPath) Then
                    Dim sharedpathconfigfile As System.IO.StreamWriter = New System.IO.StreamWriter(sharedpathconfigfilename)
                    sharedpathconfigfile.WriteLine(_currentPath)
                    sharedpathconfigfile.Close()
                End If
            Else
                MsgBox(ResourceStrings.GetString(642349064), MsgBoxStyle.Exclamation, ResourceStrings.GetString(642349140))
                _canContinue = False
                Close()
                Return
            End If
        Else
            Dim sharedpathconfigfile As System.IO.StreamReader = System.IO.File.OpenText(sharedpathconfigfilename)
            _currentPath = sharedpathconfigfile.ReadLine
            sharedpathconfigfile.Close()
            Dim bShiftKeyDown As Boolean = (Control.ModifierKeys And Keys.Shift) <> 0
            Dim bAltGrKeyDown As Boolean = (Control.ModifierKeys And Keys.Alt) <> 0
            Dim bControlKeyDown As Boolean = (Control.ModifierKeys And Keys.Control) <> 0

            If Me.HasCommandLineArg(ResourceStrings.GetString(642349170)) Or (bShiftKeyDown And bAltGrKeyDown And bControlKeyDown) Then
                My.Forms.ConnectionSettingsForm.ApplyOptions(True, True)
                My.Forms.ConnectionSettingsForm.Path = _currentPath
                My.Forms.ConnectionSettingsForm.ShowDialog()

                If My.Forms.ConnectionSettingsForm.IsAccepted() Then
                    sNewSharedPath = My.Forms.ConnectionSettingsForm.Path

                    If System.IO.Directory.Exists(sNewSharedPath) Then
                        _currentPath = sNewSharedPath
                        Dim sharedpathconfigwriter As System.IO.StreamWriter = New System.IO.StreamWriter(sharedpathconfigfilename)
                        sharedpathconfigwriter.WriteLine(_currentPath)
                        sharedpathconfigwriter.Close()
                    End If
                End If
            End If
        End If

        If System.IO.Directory.Exists(_currentPath) Then
            If Mid(_currentPath, Len(_currentPath), 1) <> System.IO.Path.DirectorySeparatorChar Then
                _currentPath &= System.IO.Path.DirectorySeparatorChar
            End If
            sDBfilename = _currentPath & ResourceStrings.GetString(642349181)

            cnstrbuilder.DataSource = sDBfilename
            cnstrbuilder.Password = ResourceStrings.GetString(642349200)
            _connectionString = cnstrbuilder.ToString
        Else
            sDBfilename = String.Empty
            _connectionString = String.Empty
            MsgBox(ResourceStrings.GetString(642349238), MsgBoxStyle.Exclamation, ResourceStrings.GetString(642349285))
            _canContinue = False
            Close()
            Return
        End If

        If _canContinue Then
            If Not System.IO.File.Exists(sDBfilename) Then
                InitializeDatabase()
            Else
                sDatabaseVersion = ReadDatabaseVersion()
                ' Add version number comparison between User config and shared version
                If Mid(sDatabaseVersion, 1, sDatabaseVersion.IndexOf(ResourceStrings.GetString(642340500), sDatabaseVersion.IndexOf(ResourceStrings.GetString(642340500)) + 1)) <> Mid(_currentUser, 1, _currentUser.IndexOf(ResourceStrings.GetString(642340500), _currentUser.IndexOf(ResourceStrings.GetString(642340500)) + 1)) Then

                    ' Check if Main database needs update (by its version number, current major and minor versions)
                    If IsOlderVersion(_currentUser, sDatabaseVersion) Then
                        MsgBox(ResourceStrings.GetString(642344719), MsgBoxStyle.Exclamation, ResourceStrings.GetString(642344823))
                    Else
                        Dim sLocalAppVersion As String
                        Dim bUpgradeSharedVersion As Boolean

                        If System.IO.File.Exists(_appDirectory & ResourceStrings.GetString(642344863)) Then
                            sLocalAppVersion = FileVersionInfo.GetVersionInfo(_appDirectory & ResourceStrings.GetString(642344863)).FileVersion
                            bUpgradeSharedVersion = True

                            If IsOlderVersion(sLocalAppVersion, _currentUser) Then
                                MsgBox(ResourceStrings.GetString(642344845), MsgBoxStyle.Exclamation, ResourceStrings.GetString(642344823))
                            Else
                                ' Check local application version number against the version number limit (from Admin config)
                                If IsOlderVersion(Me.GetRemoteVersion(), sLocalAppVersion) Then
                                    Select Case MsgBox(ResourceStrings.GetString(642344485), MsgBoxStyle.YesNo, ResourceStrings.GetString(642344232))
                                        Case MsgBoxResult.Yes
                                            bUpgradeSharedVersion = False
                                        Case MsgBoxResult.No
                                            bUpgradeSharedVersion = True
                                    End Select
                                End If

                                Dim oldInstFolder As String

                                oldInstFolder = ReadValue(ResourceStrings.GetString(642344256))
                                If oldInstFolder = String.Empty Then oldInstFolder = ResourceStrings.GetString(642344305)

                                If bUpgradeSharedVersion Then
                                    If oldInstFolder = ResourceStrings.GetString(642344305) Then
                                        Call New App.MainForm().LaunchElevated(ResourceStrings.GetString(642344319), ResourceStrings.GetString(642344338), {oldInstFolder, _currentPath})
                                    Else
                                        Call New App.MainForm().LaunchElevated(ResourceStrings.GetString(642344319), ResourceStrings.GetString(642344321), {oldInstFolder, _currentPath})
                                    End If
                                End If
                            End If
                        Else
                            MsgBox(ResourceStrings.GetString(642344382), MsgBoxStyle.Exclamation, ResourceStrings.GetString(642344823))
                        End If
                    End If

                    _canContinue = False
                    Close()
                    Return
                Else
                    ImportFile(_dataFolder & ResourceStrings.GetString(642344048), True)
                    _password = ReadValue(ResourceStrings.GetString(642344038))
                    If _password <> String.Empty Then
                        My.Forms.PasswordPromptForm.SetExpectedPassword(_password)
                        My.Forms.PasswordPromptForm.ShowDialog()
                        If Not My.Forms.PasswordPromptForm.IsPasswordMatch() Then
                            _canContinue = False
                            Close()
                        End If
                    End If

                    Dim sExpirationDate As String

                    sExpirationDate = Me.ReadValue(ResourceStrings.GetString(642344090))

                    If DateTime.TryParseExact(sExpirationDate, ResourceStrings.GetString(642342365), Nothing, DateTimeStyles.AdjustToUniversal, dValidityDate) Then
                        If Date.Compare(Now(), dValidityDate) < 0 Then
                            MsgBox(ResourceStrings.GetString(642344072), MsgBoxStyle.Exclamation, ResourceStrings.GetString(642344189))
                            _canContinue = False
                            Close()
                        End If
                    End If

                End If
            End If

            If _canContinue Then
                If Not ValidateLicense(True) Then
                    MsgBox(ResourceStrings.GetString(642343710), MsgBoxStyle.Exclamation, ResourceStrings.GetString(642343874))
                    _detailTabs.Enabled = False
                End If

                SaveOptions()
                LoadListItems()
                ReloadCategories()
                ReloadSelectors()
                InitializeSettings()
                InitLabelDefaults(_nameCache)
                InitSecondaryDefaults(_profileValues)


                ' OK, here's a hack for you. Disable all the tabs which involve an action on the Evaluations table
                _mainTabs.TabPages(3).Enabled = False
                _mainTabs.TabPages(5).Enabled = False

                _advancedTab = _detailTabs.TabPages(1)
                _diagnosticsTab = _detailTabs.TabPages(2)

                _detailTabs.Controls.RemoveAt(1)
                _detailTabs.Controls.RemoveAt(1)

                _extraTabsVisible = False

                ExpandListView()
                DesignListView()
                ActivateForm()
            End If
        End If
    End Sub

    ' Used for relaxed VersionNumber comparison
    Public Function GetMajorVersion(ByVal version As String) As Integer
        Dim i As Integer
        Dim s As String
        Dim sArray As String

        s = version & ResourceStrings.GetString(642340500)
        s = Mid(s, 1, s.IndexOf(ResourceStrings.GetString(642340500), s.IndexOf(ResourceStrings.GetString(642340500)) + 1))

        i = s.IndexOf(ResourceStrings.GetString(642340500))
        sArray = Mid(s, 1, i)
        GetMajorVersion = Int(sArray)

        Return GetMajorVersion
    End Function

    ' Used for relaxed VersionNumber comparison
    Public Function GetMinorVersion(ByVal version As String) As Integer
        Dim i As Integer
        Dim s As String
        Dim sArray As String

        s = version & ResourceStrings.GetString(642340500)
        s = Mid(s, 1, s.IndexOf(ResourceStrings.GetString(642340500), s.IndexOf(ResourceStrings.GetString(642340500)) + 1))

        i = s.IndexOf(ResourceStrings.GetString(642340500))
        sArray = Mid(s, i + 2)
        GetMinorVersion = Int(sArray)

        Return GetMinorVersion
    End Function

    Public Function IsOlderVersion(ByVal version As String, ByVal otherVersion As String) As Boolean
        Dim bResult As Boolean = False

        If GetMajorVersion(version) < GetMajorVersion(otherVersion) Then
            bResult = True
        Else
            If GetMajorVersion(version) = GetMajorVersion(otherVersion) Then
                If GetMinorVersion(version) < GetMinorVersion(otherVersion) Then bResult = True
            End If
        End If

        Return bResult
    End Function

    Public Function GetRemoteVersion() As String
        Dim cfgfileinfo() As String

        Try
            cfgfileinfo = Me.SplitDecryptedFields(Me.ReadValue(ResourceStrings.GetString(642343928)), ResourceStrings.GetString(642343913) & Me.ReadValue(ResourceStrings.GetString(642344090)))
            GetRemoteVersion = cfgfileinfo(1)
        Catch
            GetRemoteVersion = String.Empty
            Throw New ApplicationException(ResourceStrings.GetString(642343462))
        End Try

        Return GetRemoteVersion
    End Function

    Public Function ValidateLicense(Optional ByVal warnExpired As Boolean = False) As Boolean
        Dim bResult As Boolean = True
        Dim cfgfileinfo() As String
        Dim dCfgfileExpirationDate As DateTime

        Try
            cfgfileinfo = Me.SplitDecryptedFields(Me.ReadValue(ResourceStrings.GetString(642343928)), ResourceStrings.GetString(642343913) & Me.ReadValue(ResourceStrings.GetString(642344090)))

            If UBound(cfgfileinfo) <> 11 Then
                bResult = False
            Else
                ' Check program versions and expiration dates
                If DateTime.TryParseExact(cfgfileinfo(3), ResourceStrings.GetString(642342365), Nothing, DateTimeStyles.AdjustToUniversal, dCfgfileExpirationDate) Then
                    If Date.Compare(dCfgfileExpirationDate, Now()) < 0 Then bResult = False
                Else
                    bResult = False
                End If

                If warnExpired Then
                    If Date.Compare(dCfgfileExpirationDate, Now()) > 0 And Date.Compare(dCfgfileExpirationDate.AddDays(-20), Now()) < 0 Then MsgBox(ResourceStrings.GetString(642343503) & dCfgfileExpirationDate.ToString(ResourceStrings.GetString(642343570)), MsgBoxStyle.Exclamation, ResourceStrings.GetString(642343557))
                End If

                If Me.IsOlderVersion(_currentUser, cfgfileinfo(0)) Or Me.IsOlderVersion(cfgfileinfo(1), _currentUser) Then
                    bResult = False
                End If
            End If
        Catch
            Throw New ApplicationException(ResourceStrings.GetString(642343586))
        End Try

        Return bResult
    End Function

    Public Function ComputeKeyHash(ByVal key As String, ByVal length As Integer) As Byte()
        Dim sha1 As New SHA1CryptoServiceProvider
        Dim keyBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(key)
        Dim hash() As Byte = sha1.ComputeHash(keyBytes)

        ReDim Preserve hash(length - 1)

        Return hash
    End Function

    Public Function EncryptText(ByVal plainText As String, ByVal key As String) As String
        Dim sResult As String
        Dim des As New TripleDESCryptoServiceProvider
        Dim cs As CryptoStream
        Dim b() As Byte
        Dim ms As IO.MemoryStream

        ' Set the secret key for the tripleDES algorithm
        des.Key = Me.ComputeKeyHash(key, des.KeySize \ 8)

        ' Set the initialization vector for the tripleDES algorithm
        des.IV = Me.ComputeKeyHash(String.Empty, des.BlockSize \ 8)

        ' Get the bytes of the string
        b = System.Text.Encoding.Unicode.GetBytes(plainText)

        ' Create the stream
        ms = New IO.MemoryStream

        ' Create an encrytor
        cs = New CryptoStream(ms, des.CreateEncryptor, CryptoStreamMode.Write)

        ' Write the encrypted information to the stream
        cs.Write(b, 0, b.Length)
        cs.FlushFinalBlock()

        ' Convert to a base64 string so that we can embed it in the secured asset
        sResult = Convert.ToBase64String(ms.ToArray)

        ' Return the encrypted/encoded string
        Return sResult
    End Function

    Private Function DecryptText(ByVal encryptedText As String, ByVal key As String) As String
        Dim sResult As String
        Dim des As TripleDESCryptoServiceProvider
        Dim b() As Byte
        Dim cs As CryptoStream
        Dim ms As IO.MemoryStream

        Try

            ' Convert from Base64 to binary
            b = Convert.FromBase64String(encryptedText)

            des = New TripleDESCryptoServiceProvider

            ' Set the secret key for the tripleDES algorithm
            des.Key = Me.ComputeKeyHash(key, des.KeySize \ 8)

            ' Set the initialization vector for the tripleDES algorithm
            des.IV = Me.ComputeKeyHash(String.Empty, des.BlockSize \ 8)

            ' Create the stream
            ms = New IO.MemoryStream

            ' Create the decrytor
            cs = New CryptoStream(ms, des.CreateDecryptor, CryptoStreamMode.Write)

            ' Read from the stream
            cs.Write(b, 0, b.Length)
            cs.FlushFinalBlock()

            ' Convert from binary to unicode string
            sResult = System.Text.Encoding.Unicode.GetString(ms.ToArray)

        Catch
            sResult = String.Empty
        End Try

        ' Return the unencrypted string
        Return sResult
    End Function


    ' From Decimal to Base253: EncodeNumber returns a String and DecodeNumber returns an unsigned Long
    Public Function EncodeNumber(ByVal number As ULong) As String
        Dim CompString As String = String.Empty
        Dim Exp, I As Integer
        Dim Remainder As ULong
        Dim Fact As ULong

        Remainder = number
        Exp = 0
        Do While number >= (253 ^ Exp)
            Exp = Exp + 1
        Loop

        For I = Exp - 1 To 0 Step -1
            Fact = Fix(Remainder / (253 ^ I))
            Remainder = Remainder - (Fact * (253 ^ I))
            CompString = CompString & System.Convert.ToChar(Fact + 1UL)
        Next
        Return CompString
    End Function

    Public Function DecodeNumber(ByVal encoded As String) As ULong
        Dim X As ULong = 0
        Dim I As Integer
        Dim Temp As Char

        For I = 1 To Len(encoded)
            Temp = Mid(encoded, I, 1)
            X = X + ((System.Convert.ToInt16(Temp) - 1) * (253 ^ (Len(encoded) - I)))
        Next

        Return X
    End Function

    Public Function SplitDecryptedFields(ByVal encryptedText As String, ByVal key As String) As String()
        Dim cfgfileinfo() As String
        Dim cfgcontents As String

        cfgcontents = DecryptText(encryptedText, key)
        If cfgcontents = String.Empty Then
            ReDim cfgfileinfo(1)
        Else
            cfgfileinfo = cfgcontents.Split(Convert.ToChar(0))
        End If

        Return cfgfileinfo
    End Function

#Region " Database operations "

    Public Function QueryScalar(ByVal user As String, ByVal section As String, ByVal key As String) As String
        Dim sdbConnection As SQLiteConnection = New SQLiteConnection
        Dim sdbCommand As SQLiteCommand
        Dim sdbDataReader As SQLiteDataReader
        Dim sResult As String

        sdbConnection.ConnectionString = _connectionString

        sdbConnection.Open()

        sResult = String.Empty
        sdbCommand = sdbConnection.CreateCommand

        sdbCommand.CommandText = ResourceStrings.GetString(642343627)

        sdbCommand.Parameters.AddWithValue(ResourceStrings.GetString(642343238), key)
        sdbCommand.Parameters.AddWithValue(ResourceStrings.GetString(642343285), user)
        sdbCommand.Parameters.AddWithValue(ResourceStrings.GetString(642343275), section)

        Try
            sdbDataReader = sdbCommand.ExecuteReader
            sdbDataReader.Read()
            If sdbDataReader.HasRows Then sResult = sdbDataReader.Item(0)
            sdbDataReader.Close()
        Catch sdbException As SQLiteException
            MsgBox(sdbException.Message, MsgBoxStyle.OkOnly, ResourceStrings.GetString(642341798))
        End Try

        sdbCommand.Dispose()

        sdbConnection.Close()

        Return sResult
    End Function

    ''' <summary>
    ''' Reads a global row, the kind InitializeDatabase writes (flag True, empty name), with the
    ''' statement GetValue uses for a user's rows. No row gives an empty string.
    ''' </summary>
    Public Function ReadValue(ByVal key As String) As String
        Return QueryFirstValue(ResourceStrings.A(642325713), New SQLiteParameter(ResourceStrings.A(642343423), True), New SQLiteParameter(ResourceStrings.A(642343070), String.Empty), New SQLiteParameter(ResourceStrings.A(642343238), key))
    End Function

    ''' <summary>
    ''' The version of the shared database: the row InitializeDatabase stores and the updater
    ''' rewrites. No row gives an empty string.
    ''' </summary>
    Public Function ReadDatabaseVersion() As String
        Return QueryFirstValue("SELECT Version FROM Version")
    End Function

    ''' <summary>
    ''' The first column of the first row, or an empty string. A SQLite error shows a message.
    ''' </summary>
    Private Function QueryFirstValue(ByVal sql As String, ByVal ParamArray parameters() As SQLiteParameter) As String
        Dim connection As New SQLiteConnection
        Dim result As String = String.Empty

        connection.ConnectionString = _connectionString
        connection.Open()

        Dim command As SQLiteCommand = connection.CreateCommand
        command.CommandText = sql
        command.Parameters.AddRange(parameters)

        Try
            Dim reader As SQLiteDataReader = command.ExecuteReader()
            If reader.Read() Then
                result = CStr(reader.Item(0))
            End If
            reader.Close()
        Catch ex As SQLiteException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourceStrings.A(642341798))
        End Try

        command.Dispose()
        connection.Close()

        Return result
    End Function

    Public Sub SaveOptions()
        Dim sdbConnection As SQLiteConnection = New SQLiteConnection
        Dim sdbCommand As SQLiteCommand
        Dim sdbDataReader As SQLiteDataReader
        Dim UserKeyCount As Integer = -1
        Dim UserKeyList(0) As String
        Dim sExpirationDate, sSerializedArray As String

        sdbConnection.ConnectionString = _connectionString
        sExpirationDate = Me.ReadValue(ResourceStrings.GetString(642344090))
        sSerializedArray = Me.DecryptText(Me.ReadValue(ResourceStrings.GetString(642343928)), ResourceStrings.GetString(642343913) & sExpirationDate)

        sdbConnection.Open()

        sdbCommand = sdbConnection.CreateCommand
        sdbCommand = sdbConnection.CreateCommand

        sdbCommand.CommandText = ResourceStrings.GetString(642343321)

        sdbCommand.Parameters.AddWithValue(ResourceStrings.GetString(642343423), False)

        Try
            sdbDataReader = sdbCommand.ExecuteReader
            Do While sdbDataReader.Read
                UserKeyCount += 1
                ReDim Preserve UserKeyList(UserKeyCount)
                UserKeyList(UserKeyCount) = sdbDataReader.Item(0)
            Loop
            sdbDataReader.Close()
        Catch sdbException As SQLiteException
            MsgBox(sdbException.Message, MsgBoxStyle.OkOnly, ResourceStrings.GetString(642341798))
        End Try

        For Each UserKey As String In UserKeyList
            sdbCommand.CommandText = ResourceStrings.GetString(642342930)

            sdbCommand.Parameters.AddWithValue(ResourceStrings.GetString(642343423), False)
            sdbCommand.Parameters.AddWithValue(ResourceStrings.GetString(642343070), UserKey)
            sdbCommand.Parameters.AddWithValue(ResourceStrings.GetString(642343238), ResourceStrings.GetString(642343928))
            sdbCommand.Parameters.AddWithValue(ResourceStrings.GetString(642343052), Me.EncryptText(sSerializedArray, UserKey & ResourceStrings.GetString(642343072) & sExpirationDate))

            Try
                sdbCommand.ExecuteNonQuery()
            Catch sdbException As SQLiteException
                MsgBox(sdbException.Message, MsgBoxStyle.OkOnly, ResourceStrings.GetString(642341798))
            End Try

            sdbCommand.CommandText = ResourceStrings.GetString(642342930)

            sdbCommand.Parameters.AddWithValue(ResourceStrings.GetString(642343423), False)
            sdbCommand.Parameters.AddWithValue(ResourceStrings.GetString(642343070), UserKey)
            sdbCommand.Parameters.AddWithValue(ResourceStrings.GetString(642343238), ResourceStrings.GetString(642343080))
            sdbCommand.Parameters.AddWithValue(ResourceStrings.GetString(642343052), Now.ToString(ResourceStrings.GetString(642342365)))

            Try
                sdbCommand.ExecuteNonQuery()
            Catch sdbException As SQLiteException
                MsgBox(sdbException.Message, MsgBoxStyle.OkOnly, ResourceStrings.GetString(642341798))
            End Try

        Next

        sdbCommand.Dispose()

        sdbConnection.Close()

    End Sub

#End Region

#End Region

#End Region

End Class
