Imports System.Drawing.Printing
Imports System.Data
Imports System.Data.SQLite
Imports System.Timers


Partial Public Class DatabaseWatchForm
    Inherits System.Windows.Forms.Form

    Private originalFileName As String
    Private mainTimer As System.Timers.Timer
    Private refreshMilliseconds As Integer = 5000
    Private lastUpdateString As String

    ' Check-in rows: first name, second name, participant number, checkout time and survey
    ' completed. The admin view also lists the rows marked deleted.
    Private Const CheckInColumns As String = "SELECT FirstName, SecondName, ParticipantNum, CheckoutTime, SurveyCompleted FROM CheckIn"
    Private Const CountSQL As String = "SELECT COUNT(*) FROM CheckIn"
    Private Const CountSQLNonAdmin As String = "SELECT COUNT(*) FROM CheckIn WHERE GhostDeleted = $ghoatdeleted"
    Private Const SelectSQL As String = CheckInColumns & " ORDER BY FirstName, SecondName"
    Private Const SelectSQLNonAdmin As String = CheckInColumns & " WHERE GhostDeleted = $ghoatdeleted ORDER BY FirstName, SecondName"
    Private Const DateStringFormat As String = "yyyy-MM-dd HH:mm:ss"

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    Public Sub StartTimer()
        ' The interval is copied when the timer is created, so SetRefreshInterval only takes
        ' effect if it is called before OnShown.
        mainTimer = New System.Timers.Timer
        mainTimer.Interval = refreshMilliseconds
        ' Raises Elapsed on this form's UI thread, so LoadRows can update controls directly from a
        ' timer tick.
        mainTimer.SynchronizingObject = Me
        AddHandler mainTimer.Elapsed, AddressOf Me.OnTimerElapsed
        ' The timer starts disabled and runs only while the Auto-Refresh box is checked.
        mainTimer.Enabled = False
    End Sub

    Public Sub OnTimerElapsed(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)

        If Me.HasFileChanged() Then

            Me.LoadRows()
        End If

    End Sub

    Public Sub SetDatabasePath(ByVal fileName As String)
        originalFileName = fileName
    End Sub

    Public Sub SetStatus(ByVal file As String)
        FileTextBox.Text = file
    End Sub

    Public Sub SetRefreshInterval(ByVal interval As Integer)
        ' Uses half the given interval in seconds, with banker's rounding. For example, 7 gives
        ' 4000 ms, 5 gives 2000 ms, and 1 rounds to 0, which is raised to 1000 ms.
        refreshMilliseconds = CInt(Math.Round(interval / 2) * 1000)
        If refreshMilliseconds < 1000 Then
            refreshMilliseconds = 1000
        End If
    End Sub

    Public Function HasFileChanged() As Boolean

        Dim Creation As DateTime
        Dim lastCreateWrite As String

        Creation = IO.File.GetCreationTime(originalFileName)
        lastCreateWrite = Creation.ToString(DateStringFormat)
        Creation = IO.File.GetLastWriteTime(originalFileName)
        ' The snapshot always contains ", ", so it never equals the empty value set in OnShown,
        ' and the first check after showing reports a change.
        lastCreateWrite += ", " & Creation.ToString(DateStringFormat)


        If lastCreateWrite = lastUpdateString Then
            HasFileChanged = False
        Else
            HasFileChanged = True
        End If

        ' The snapshot is stored on every call, so each change is reported only once.
        lastUpdateString = lastCreateWrite
    End Function

    Public Sub LoadRows()


        Dim myConnection As New SQLiteConnection()
        Dim myTable As New DataTable("Пользователи")
        Dim myConnectionBuilder As SQLiteConnectionStringBuilder
        Dim myRow As DataRow
        Dim myConnectionString As String
        Dim i As Double
        Dim recordCount As Double = 0

        Me.Text = "Check In/Out - " & IO.File.GetLastWriteTime(originalFileName) & " - Updating..."

        myConnectionBuilder = New SQLiteConnectionStringBuilder
        myConnectionBuilder.DataSource = originalFileName
        myConnectionBuilder.Password = "YOUR_DATABASE_PASSWORD"
        ' A missing file fails at Open instead of creating an empty database, and that failure
        ' leaves this method.
        myConnectionBuilder.FailIfMissing = True
        myConnectionString = myConnectionBuilder.ToString()

        Application.DoEvents()

        myConnection.ConnectionString = myConnectionString
        myConnection.Open()

        ' Get the number of rows to process for the progress bar
        Dim myCommand As SQLiteCommand = myConnection.CreateCommand()
        If RunAsAdminCheckBox.Checked Then
            myCommand.CommandText = CountSQL
        Else
            myCommand.CommandText = CountSQLNonAdmin
        End If
        myCommand.Parameters.AddWithValue("$ghoatdeleted", False)
        Try
            Dim dr As SQLiteDataReader = myCommand.ExecuteReader()
            If dr.Read() Then
                i = dr(0)
            End If
            dr.Close()
        Catch sqlException As SQLiteException
            MsgBox(sqlException.Message, MsgBoxStyle.OkOnly, "SQLite Error")
        End Try

        InitProgressBar.Maximum = i
        InitProgressBar.Value = 0
        InitProgressBar.Visible = True

        ' Disposes the table from the previous load before a new one is bound.
        If Not CheckInDataGridView.DataSource Is Nothing Then
            CheckInDataGridView.DataSource.Dispose()
        End If

        Try
            ' Column names must match the grid's DataPropertyName values, and their order fixes
            ' the indexes used below.
            myTable.Clear()

            ' create datatable columns
            myTable.Columns.Add("FirstName", GetType(System.String))
            myTable.Columns.Add("SecondName", GetType(System.String))
            myTable.Columns.Add("ParticipantNum", GetType(System.String))
            myTable.Columns.Add("Approved", GetType(System.Boolean))
            myTable.Columns.Add("CheckoutTime", GetType(System.DateTime))
            myTable.Columns.Add("SurveyCompleted", GetType(System.DateTime))

            myCommand = myConnection.CreateCommand()

            If RunAsAdminCheckBox.Checked Then
                myCommand.CommandText = SelectSQL
            Else
                myCommand.CommandText = SelectSQLNonAdmin
            End If

            myCommand.Parameters.AddWithValue("$ghoatdeleted", False)

            Dim myReader As SQLiteDataReader = Nothing
            Try
                myReader = myCommand.ExecuteReader()

                While myReader.Read()

                    recordCount += 1
                    InitProgressBar.Value = recordCount
                    Application.DoEvents()


                    ' Reader columns 3 and 4 go to table columns 4 and 5, because column 3 holds
                    ' the derived Approved flag.
                    myRow = myTable.NewRow
                    myRow.Item(0) = myReader(0)
                    myRow.Item(1) = myReader(1)
                    myRow.Item(2) = myReader(2)
                    myRow.Item(4) = myReader(3) ' checkout


                    myRow.Item(5) = myReader(4) ' surveycompleted
                    If Not myRow.Item(4) Is System.DBNull.Value And myRow.Item(5) Is System.DBNull.Value Then
                        myRow.Item(3) = True
                    Else
                        myRow.Item(3) = False
                    End If

                    myTable.Rows.Add(myRow)
                End While

            Catch ex As Exception
                MsgBox("Select Exception: " & ex.Message)
                Throw New ApplicationException("SQL Select exception: " & ex.Message)
            Finally
                myReader.Close()
            End Try

            InitProgressBar.Visible = False
            myCommand.Dispose()

            myConnection.Close()

            CheckInDataGridView.DataSource = myTable

        Catch ex As Exception

        End Try

    End Sub

    Public Sub OnCloseClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Stops the timer before closing, so no tick runs against a closing form.
        mainTimer.Enabled = False
        Me.Close()
    End Sub

    Public Overloads Sub OnShown(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Clears the change snapshot so the next timer tick reloads.
        lastUpdateString = String.Empty
        Me.LoadRows()


        ' The timer is created after the first load, so no tick can overlap it.
        StartTimer()

        If AutoRefreshCheckbox.Checked Then
            mainTimer.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Switching the admin filter reloads even when the file is unchanged.
    ''' </summary>
    Public Sub OnFilterChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' force an update
        Me.LoadRows()
    End Sub

    Public Overloads Sub OnFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        If Not CheckInDataGridView.DataSource Is Nothing Then
            CheckInDataGridView.DataSource.Dispose()
        End If
        InitProgressBar.Value = 0
        InitProgressBar.Visible = True
        mainTimer.Enabled = False
        mainTimer = Nothing
    End Sub

    Public Sub OnAutoRefreshChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If AutoRefreshCheckbox.Checked Then
            mainTimer.Enabled = True
        Else
            mainTimer.Enabled = False
        End If
    End Sub
End Class
