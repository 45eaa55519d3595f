Imports System.Data.SQLite
Imports System.IO

Partial Public Class LogEntryForm
    ' An instance of SQLite connection.
    Private mConn As New SQLiteConnection
    ' A flag that indicates if we are in create or update mode.
    Private mCreateMode As Boolean = True
    ' default name prior to updating it(Used to retrieve record incase of an update).
    Private mCurrent As String
    ' A flag that indicates if user clicked "ok" or "cancel".
    Private mOKClicked As Boolean

#Region " Ctors & Dtors "
    Public Sub New()
        ' initialize components
        InitializeComponent()
    End Sub
#End Region

#Region " Private Member Functions "
#Region " SaveEntry "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Save the record.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub SaveEntry()
        ' Open connection to the database
        mConn.ConnectionString = My.Forms.MainForm.GetConnectionString()
        ' The same connection object serves every save and is closed at the end, so the next call
        ' can reopen it with a freshly read connection string.
        mConn.Open()

        ' Create and define command object (holds SQL statment)
        Dim cmd As SQLiteCommand = mConn.CreateCommand()
        ' One exception variable is shared by all three Catch clauses below; each Catch assigns to
        ' it rather than declaring a new one.
        Dim ex As SQLiteException

        ' Create mode runs one extra statement before the steps both modes share.
        If mCreateMode = True Then
            ' We are adding a new record
            cmd.CommandText = "&H53454C454354202A2046524F4D20706174682057484552452049443D40736F757263655F696E736572745F6964"
            cmd.Parameters.AddWithValue("&H40736F757263655F696E736572745F6964", True)
            cmd.Parameters.AddWithValue("&H40636F6C756D6E", "&H4944")
            cmd.Parameters.AddWithValue("&H40636F6D656E7473", txt_Name.Text)
            Try
                cmd.ExecuteNonQuery()
            Catch ex
                ' A failure is reported and unconfirms the form, and the method carries on to the
                ' next statement.
                mOKClicked = False
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, "&H42454644454641554C54")
            End Try
        Else
            ' Update mode only swaps the command text here. The executions below run whatever text
            ' is set, so in create mode they reuse the statement above.
            cmd.CommandText = "&H55504441544520706174682053455420434F4D454E54533D405F7469746C652C2050415448203D40706174682057484552452049443D40736F757263655F696E736572745F6964"
        End If

        ' These steps run in both modes.
        cmd.Parameters.AddWithValue("&H40736F757263655F696E736572745F6964", True)
        cmd.Parameters.AddWithValue("&H40636F6C756D6E", "&H5F7469746C65")
        cmd.Parameters.AddWithValue("&H40636F6D656E7473", txt_Path.Text)
        Try
            cmd.ExecuteNonQuery()
        Catch ex
            mOKClicked = False
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "&H42454644454641554C54")
        End Try

        cmd.Parameters.AddWithValue("&H40736F757263655F696E736572745F6964", False)
        cmd.Parameters.AddWithValue("&H40636F6C756D6E", "&H766572736F6E")
        ' Now.ToString() follows the current culture, so the stored text varies with the machine's
        ' regional settings.
        cmd.Parameters.AddWithValue("&H40636F6D656E7473", Now.ToString())
        Try
            cmd.ExecuteNonQuery()
        Catch ex
            mOKClicked = False
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "&H42454644454641554C54")
        End Try

        ' Release object
        cmd.Dispose()
        mConn.Close()
    End Sub
#End Region
#End Region

#Region " Public Member Functions "
    ''' <summary>
    ''' False until SetMode is called, then True. A Cancel click or a failed save statement sets it
    ''' back to False; Save sets it True before it saves.
    ''' </summary>
    Public Function IsConfirmed() As Boolean
        ' return prop.
        Return mOKClicked
    End Function

    Public Function GetPath() As String
        ' return the path.
        Return txt_Path.Text
    End Function

    Public Sub SetPath(ByVal value As String)
        ' set the path.
        txt_Path.Text = value
    End Sub
#End Region

#Region " Public Subs "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Initiate the form to create a new record or update an existing one.
    ''' </summary>
    ''' <param name="createMode">True - create new record,  False - update record.</param>
    ''' <param name="name">Current name of record.</param>
    ''' <param name="path">Current path of record.</param>
    ''' -----------------------------------------------------------------------------
    Public Sub SetMode(ByVal createMode As Boolean, Optional ByVal name As String = "", Optional ByVal path As String = "")
        ' init
        mCreateMode = createMode

        ' store varibales
        mCurrent = name

        ' assume ok until the user cancels.
        mOKClicked = True
        ' set path content
        txt_Path.Text = path

        ' set focus on name
        txt_Name.Focus()

        ' In update mode the name is fixed to the passed value and disabled, and only then is the
        ' control box shown.
        If mCreateMode = False Then
            ' show control box
            Me.ControlBox = True
            ' disable the name (not editable in update).
            txt_Name.Text = mCurrent
            txt_Name.Enabled = False
        End If
    End Sub
#End Region

#Region " Events "

    Public Sub OnBrowseClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' set properties
        fdlg_FolderBrowse.ShowNewFolderButton = True
        ' Rooting at MyComputer starts the folder tree at the drives.
        fdlg_FolderBrowse.RootFolder = Environment.SpecialFolder.MyComputer
        fdlg_FolderBrowse.Description = "אנא בחרו את תיקיית הגיבוי"

        ' Any result other than Cancel takes the selected path.
        If Not fdlg_FolderBrowse.ShowDialog.ToString = _
                DialogResult.Cancel.ToString Then
            ' set path
            txt_Path.Text = fdlg_FolderBrowse.SelectedPath
        End If
    End Sub


    ''' <summary>
    ''' And evaluates both sides. Directory.Exists returns False for an empty or malformed path
    ''' instead of throwing, so this also covers a blank path field. Saving happens only when the
    ''' name is not empty and the folder exists.
    ''' </summary>
    Public Sub OnSaveClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' validate control.
        If txt_Name.Text <> String.Empty And _
            Directory.Exists(txt_Path.Text) = True Then
            ' save record
            mOKClicked = True
            SaveEntry()

            ' close the form incase args are good.
            Me.Close()
        Else
            ' The message text depends on the mode.
            If mCreateMode = True Then
                MsgBox("אסור להשאיר את השדות ריקים.")
            Else
                MsgBox("אסור להשאיר את השדות ריקים וכתובת אינה קיימת במערכת.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on every close, including the one after a successful save, when the fields are valid
    ''' and no prompt appears.
    ''' </summary>
    Public Sub OnFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ' confirms leaving form if create mode is called.
        If mCreateMode = True Then
            If txt_Name.Text = String.Empty Or _
                Directory.Exists(txt_Path.Text) = False Then
                Dim result As MsgBoxResult = MsgBox("שדות חייבים להתמלאו, האם אתה בטוח שאתה מעוניין לעזוב את הטופס?", MsgBoxStyle.YesNo, "שGPS")
                If result = MsgBoxResult.No Then
                    ' Answering No keeps the form open.
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    Public Sub OnCancelClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' set that the user clicked the cancel button.
        mOKClicked = False
        ' Close raises FormClosing, which may ask for confirmation in create mode.
        Me.Close()
    End Sub
#End Region


End Class
