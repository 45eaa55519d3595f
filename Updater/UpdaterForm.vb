Imports System.Data.SQLite
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.IO

Public Class UpdaterForm

    Private myver As String
    Private command As String
    Private tempdir As String
    Private newdb As String
    Private datadir As String
    Private progpath As String

    <DllImport("shell32.dll", EntryPoint:="IsUserAnAdmin")> _
    Public Shared Function IsUserAnAdmin() As Boolean
    End Function

    Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub WaitForOtherInstances()
        Dim seconds As Integer = 0
        Do Until (Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length <= 1) Or seconds >= 30
            Thread.Sleep(1000)
            seconds = seconds + 1
        Loop

        If seconds >= 30 Then
            MsgBox(StringTable.A(-1771464520), MsgBoxStyle.Exclamation, StringTable.A(-1771464326))
            Me.Close()
        End If

    End Sub

    Public Sub WaitForProcessExit(ByVal sProc As String)
        Dim seconds As Integer = 0
        Do Until (Process.GetProcessesByName(sProc).Length <= 0) Or seconds >= 30
            Thread.Sleep(1000)
            seconds = seconds + 1
        Loop

        If seconds >= 30 Then
            MsgBox(StringTable.A(-1771464438) & sProc & StringTable.A(-1771464418), MsgBoxStyle.Exclamation, StringTable.A(-1771464326))
            Me.Close()
        End If
    End Sub

    Public Sub WriteLogEntry(ByVal s As String)
        Dim conn As New SQLiteConnection()
        Dim filedb As String
        Dim cb As SQLiteConnectionStringBuilder
        Dim strconn As String
        Dim cmd As SQLiteCommand
        Dim sqlex As SQLiteException


        filedb = Me.datadir & StringTable.A(-1771464394)
        cb = New SQLiteConnectionStringBuilder
        cb.DataSource = filedb
        cb.FailIfMissing = False
        strconn = cb.ToString

        If Not File.Exists(filedb) Then
            conn.ConnectionString = strconn
            conn.Open()
            cmd = conn.CreateCommand

            With cmd
                Dim sqlstmt As String
                sqlstmt = StringTable.A(-1771464253)
                sqlstmt = sqlstmt + StringTable.A(-1771464210)
                sqlstmt = sqlstmt + StringTable.A(-1771464305)
                sqlstmt = sqlstmt + StringTable.A(-1771464279)
                sqlstmt = sqlstmt + StringTable.A(-1771464268)
                sqlstmt = sqlstmt + StringTable.A(-1771464115)
                sqlstmt = sqlstmt + StringTable.A(-1771464084)
                sqlstmt = sqlstmt + StringTable.A(-1771464268)

                .CommandText = sqlstmt

                Try
                    .ExecuteNonQuery()
                Catch sqlex
                    MsgBox(StringTable.A(-1771464189) + sqlex.Message, MsgBoxStyle.OkOnly, StringTable.A(-1771464151))
                End Try

                .CommandText = StringTable.A(-1771464143)
                .Parameters.AddWithValue(StringTable.A(-1771463961), Me.myver)
                Try
                    .ExecuteNonQuery()
                Catch sqlex
                    MsgBox(StringTable.A(-1771463946) + sqlex.Message, MsgBoxStyle.OkOnly, StringTable.A(-1771464151))
                End Try

            End With
        Else
            conn.ConnectionString = strconn
            conn.Open()
            cmd = conn.CreateCommand

            With cmd
                .CommandText = StringTable.A(-1771464048)
                .Parameters.AddWithValue(StringTable.A(-1771463961), Me.myver)
                Try
                    .ExecuteNonQuery()
                Catch sqlex
                    MsgBox(StringTable.A(-1771463862) + sqlex.Message, MsgBoxStyle.OkOnly, StringTable.A(-1771464151))
                End Try

            End With

        End If
        With cmd

            .CommandText = StringTable.A(-1771463849)
            .Parameters.AddWithValue(StringTable.A(-1771463729), StringTable.A(-1771463716))
            .Parameters.AddWithValue(StringTable.A(-1771463704), s)

            Try
                .ExecuteNonQuery()
            Catch sqlex
                MsgBox(StringTable.A(-1771463705) + sqlex.Message, MsgBoxStyle.OkOnly, StringTable.A(-1771464151))
            End Try

            .Dispose()
            conn.Close()
        End With

    End Sub

    Public Function GetMajorVersion(ByVal myver As String) As Integer
        Dim mverint As Integer
        Dim monstr As String
        Dim pos As Integer
        Dim modstr As String
        monstr = myver & StringTable.A(-1771463797)
        modstr = Mid(monstr, 1, monstr.IndexOf(StringTable.A(-1771463797), monstr.IndexOf(StringTable.A(-1771463797)) + 1))
        pos = modstr.IndexOf(StringTable.A(-1771463797))

        mverint = Int(Mid(modstr, 1, pos))

        Return mverint
    End Function

    Public Function GetMinorVersion(ByVal myver As String) As Integer
        Dim mverint As Integer
        Dim monstr As String
        Dim pos As Integer
        Dim modstr As String
        monstr = myver & StringTable.A(-1771463797)
        modstr = Mid(monstr, 1, monstr.IndexOf(StringTable.A(-1771463797), monstr.IndexOf(StringTable.A(-1771463797)) + 1))
        pos = modstr.IndexOf(StringTable.A(-1771463797))

        mverint = Int(Mid(modstr, pos + 2))

        Return mverint
    End Function

    Public Function IsOlderVersion(ByVal currentversion As String, ByVal compareversion As String) As Boolean
        Dim retval As Boolean = False
        If Me.GetMajorVersion(currentversion) < GetMajorVersion(compareversion) Then
            retval = True
        Else
            If Me.GetMajorVersion(currentversion) = Me.GetMajorVersion(compareversion) Then
                If Me.GetMinorVersion(currentversion) < GetMinorVersion(compareversion) Then
                    retval = True
                End If
            End If
        End If

        Return retval
    End Function

    Public Sub RunUpdate()
        Dim prodver As String
        Dim cb As New SQLiteConnectionStringBuilder
        Dim defaultnagfile As String
        Dim strconn As String

        Try
            If Directory.Exists(Me.tempdir) Then
                If File.Exists(Me.progpath & StringTable.A(-1771463805) & Path.DirectorySeparatorChar & StringTable.A(-1771463790)) Then
                    Me.Lblstatus.Text = StringTable.A(-1771463752)
                    defaultnagfile = Me.tempdir & StringTable.A(-1771463587)

                    prodver = FileVersionInfo.GetVersionInfo(Me.progpath & StringTable.A(-1771463805) & Path.DirectorySeparatorChar & StringTable.A(-1771463790)).FileVersion
                    If Me.IsOlderVersion(prodver, Me.myver) Then
                        Me.Lblstatus.Text = StringTable.A(-1771463584)
                        Exit Sub
                    End If

                    cb.DataSource = defaultnagfile
                    cb.Password = StringTable.A(-1771463635)
                    strconn = cb.ToString

                    Dim cmd As SQLiteCommand
                    Dim sqlex As SQLiteException
                    Dim conn As New SQLiteConnection
                    conn.ConnectionString = strconn
                    conn.Open()
                    cmd = conn.CreateCommand

                    With cmd
                        .CommandText = StringTable.A(-1771464048)
                        .Parameters.AddWithValue(StringTable.A(-1771463961), Me.myver)
                        Try
                            .ExecuteNonQuery()
                        Catch sqlex
                            MsgBox(sqlex.Message, MsgBoxStyle.OkOnly, StringTable.A(-1771464151))
                        End Try

                        If Me.IsOlderVersion(prodver, StringTable.A(-1771463473)) Then
                            .CommandText = StringTable.A(-1771463459)
                            Try
                                .Parameters.AddWithValue(StringTable.A(-1771463316), True)
                                .Parameters.AddWithValue(StringTable.A(-1771463297), String.Empty)
                                .Parameters.AddWithValue(StringTable.A(-1771463423), StringTable.A(-1771463404))
                                .Parameters.AddWithValue(StringTable.A(-1771463387), StringTable.A(-1771463223))
                                .ExecuteNonQuery()
                            Catch sqlex
                                MsgBox(sqlex.Message, MsgBoxStyle.OkOnly, StringTable.A(-1771464151))
                            End Try
                        End If


                        .Dispose()
                        conn.Close()

                        If Me.newdb = StringTable.A(-1771463223) Then
                            Dim fi As FileInfo
                            fi = New FileInfo(Me.progpath & StringTable.A(-1771463805) & Path.DirectorySeparatorChar & StringTable.A(-1771463790))
                            fi.CopyTo(Me.tempdir & StringTable.A(-1771463805) & Path.DirectorySeparatorChar & StringTable.A(-1771463790), True)
                            fi.Delete()
                        End If
                        Process.Start(Me.progpath & StringTable.A(-1771463229))

                    End With

                Else
                    Me.Lblstatus.Text = StringTable.A(-1771463584)
                End If
            Else
                Me.Lblstatus.Text = StringTable.A(-1771463190)
            End If


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, StringTable.A(-1771464326))
            Me.WriteLogEntry(ex.Message)
        End Try
    End Sub

    Public Sub InstallUpdate()
        Dim filedb As String
        Dim prodver As String
        Dim millis As Integer
        Dim dttable As DataTable
        Dim row As DataRow
        Dim cb As SQLiteConnectionStringBuilder
        Dim strconn As String
        Dim cmd As SQLiteCommand
        Dim conn As SQLiteConnection

        cb = New SQLiteConnectionStringBuilder

        Try

            prodver = String.Empty

            If Me.newdb = StringTable.A(-1771463223) Then

                Dim ready As Integer = 0
                While ready = 0
                    If Directory.Exists(Me.tempdir) Then
                        If File.Exists(Me.tempdir & StringTable.A(-1771463805) & Path.DirectorySeparatorChar & StringTable.A(-1771463790)) Then
                            prodver = FileVersionInfo.GetVersionInfo(Me.tempdir & StringTable.A(-1771463805) & Path.DirectorySeparatorChar & StringTable.A(-1771463790)).FileVersion
                            If Me.IsOlderVersion(prodver, Me.myver) Then
                                Me.Lblstatus.Text = StringTable.A(-1771463266)
                            Else
                                ready = -1
                            End If
                        Else
                            Me.Lblstatus.Text = StringTable.A(-1771463266)
                        End If
                    Else
                        Me.Lblstatus.Text = StringTable.A(-1771463091)
                    End If

                    For millis = 1 To 50
                        Thread.Sleep(100)
                        Application.DoEvents()
                        If Not Me.Visible Then Exit Sub
                    Next

                End While

                Me.Lblstatus.Text = StringTable.A(-1771463065)

                Dim fi As FileInfo
                fi = New FileInfo(Me.tempdir & StringTable.A(-1771463805) & Path.DirectorySeparatorChar & StringTable.A(-1771463790))
                fi.CopyTo(Me.progpath & StringTable.A(-1771463790), True)
            Else
                prodver = FileVersionInfo.GetVersionInfo(Me.progpath & StringTable.A(-1771463790)).FileVersion
            End If


            filedb = Me.datadir & StringTable.A(-1771463140)

            If Me.IsOlderVersion(prodver, StringTable.A(-1771463473)) Then

                If Not File.Exists(filedb) Then
                    If File.Exists(Me.progpath & StringTable.A(-1771463140)) Then
                        Dim fi As FileInfo
                        fi = New FileInfo(Me.progpath & StringTable.A(-1771463140))
                        fi.CopyTo(filedb, False)
                        fi.Delete()
                    End If
                End If

                If Not File.Exists(Me.datadir & StringTable.A(-1771464394)) Then
                    If File.Exists(Me.progpath & StringTable.A(-1771464394)) Then
                        Dim fi As FileInfo
                        fi = New FileInfo(Me.progpath & StringTable.A(-1771464394))
                        fi.CopyTo(Me.datadir & StringTable.A(-1771464394), False)
                        fi.Delete()
                    End If
                End If

            End If

            cb.DataSource = filedb
            cb.Password = StringTable.A(-1771463123)
            cb.FailIfMissing = False
            strconn = cb.ToString

            conn = New SQLiteConnection
            conn.ConnectionString = strconn
            conn.Open()
            cmd = conn.CreateCommand

            With cmd
                .CommandText = StringTable.A(-1771464048)
                .Parameters.AddWithValue(StringTable.A(-1771463961), Me.myver)
                Try
                    .ExecuteNonQuery()
                Catch sqlex As SQLiteException
                    MsgBox(sqlex.Message, MsgBoxStyle.OkOnly, StringTable.A(-1771464151))
                End Try
            End With

            If Me.IsOlderVersion(prodver, StringTable.A(-1771462962)) Then
                Dim dbsqliteexp As SQLiteException
                Dim tranexcp As SQLiteException
                Dim cd2ex As SQLiteException

                Dim restrictions(4) As String
                restrictions(2) = StringTable.A(-1771462948)
                Try
                    dttable = conn.GetSchema(StringTable.A(-1771462933), restrictions)
                Catch dbsqliteexp
                    Me.Lblstatus.Text = StringTable.A(-1771462919)
                    Me.WriteLogEntry(StringTable.A(-1771462997))

                    Throw New ApplicationException(StringTable.A(-1771462820) + dbsqliteexp.Message)

                End Try

                Dim columnFound As Integer = 0
                For i As Integer = 0 To dttable.Rows.Count - 1
                    row = dttable.Rows(i)
                    If row(3) = StringTable.A(-1771462813) Then
                        columnFound = -1
                    End If
                Next

                If columnFound = 0 Then
                    Dim tran As SQLiteTransaction
                    tran = conn.BeginTransaction

                    cmd.CommandText = StringTable.A(-1771462799)
                    Try
                        cmd.ExecuteNonQuery()
                    Catch tranexcp
                        tran.Rollback()
                        Me.Lblstatus.Text = StringTable.A(-1771462919)
                        Me.WriteLogEntry(StringTable.A(-1771462856))
                        Throw New ApplicationException(StringTable.A(-1771462820) + tranexcp.Message)
                    End Try

                    cmd.CommandText = StringTable.A(-1771462676)
                    cmd.Parameters.AddWithValue(StringTable.A(-1771462777), False)
                    Try
                        cmd.ExecuteNonQuery()
                    Catch cd2ex
                        tran.Rollback()
                        Me.Lblstatus.Text = StringTable.A(-1771462919)
                        Me.WriteLogEntry(StringTable.A(-1771462762))
                        Throw New ApplicationException(StringTable.A(-1771462820) + cd2ex.Message)
                    End Try

                    tran.Commit()

                End If
            End If


            cmd.Dispose()
            conn.Close()

            Me.WriteLogEntry(StringTable.A(-1771466661))
            Process.Start(Me.progpath & StringTable.A(-1771463790), StringTable.A(-1771466632))

        Catch ex As Exception
            If conn IsNot Nothing Then conn.Close()
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, StringTable.A(-1771464326))
            Me.WriteLogEntry(ex.Message)
        End Try
    End Sub

    Public Sub OnFormShown(ByVal sender As Object, ByVal e As System.EventArgs)
        If My.Application.CommandLineArgs.Count = 3 Then
            Me.command = My.Application.CommandLineArgs(0)
            Me.newdb = My.Application.CommandLineArgs(1)
            Me.tempdir = My.Application.CommandLineArgs(2)

            If Mid(Me.tempdir, Len(Me.tempdir), 1) = StringTable.A(-1771466633) Then
                Me.tempdir = Mid(Me.tempdir, 1, Len(Me.tempdir) - 1)
            End If

            If Mid(Me.tempdir, Len(Me.tempdir), 1) <> Path.DirectorySeparatorChar Then
                Me.tempdir += Path.DirectorySeparatorChar
            End If

            Me.myver = System.Diagnostics.FileVersionInfo.GetVersionInfo(Application.ExecutablePath).FileVersion

            Me.progpath = Reflection.Assembly.GetExecutingAssembly.Location
            Me.progpath = Mid(Me.progpath, 1, (Me.progpath.LastIndexOf(Path.DirectorySeparatorChar)) + 1)
            Me.datadir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & Path.DirectorySeparatorChar & StringTable.A(-1771466737)
            If Mid(Me.datadir, Len(Me.datadir), 1) <> Path.DirectorySeparatorChar Then
                Me.datadir = Me.datadir & Path.DirectorySeparatorChar
            End If

            If Not Directory.Exists(Me.datadir) Then
                Directory.CreateDirectory(Me.datadir)
            End If

            Select Case Me.command
                Case StringTable.A(-1771466737)
                    Me.WaitForProcessExit(StringTable.A(-1771466737))
                    If Not Me.Visible Then Exit Sub
                    Me.InstallUpdate()
                Case StringTable.A(-1771466735)
                    Me.WaitForProcessExit(StringTable.A(-1771466735))
                    If Not Me.Visible Then Exit Sub
                    Me.RunUpdate()
                Case Else
                    Me.Lblstatus.Text = StringTable.A(-1771466716)
            End Select

        Else
            Me.Lblstatus.Text = StringTable.A(-1771466716)
        End If
        Application.DoEvents()
        Thread.Sleep(2000)
        Me.Close()
    End Sub

    Public Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.WaitForOtherInstances()
    End Sub

End Class
