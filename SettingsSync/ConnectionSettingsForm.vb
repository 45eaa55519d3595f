Imports System.Text.RegularExpressions

Partial Public Class ConnectionSettingsForm
    Public Property Path() As String
        Get
            Return textFolder.Text
        End Get
        Set(ByVal value As String)
            textFolder.Text = value
        End Set
    End Property

    Public Property CreateDirectory() As Boolean
        Get
            Return checkHideExplorer.Checked
        End Get
        Set(ByVal value As Boolean)
            checkHideExplorer.Checked = value
        End Set
    End Property

    Public Property RequireAuthToken() As Boolean
        Get
            Return checkSmtpPass.Checked
        End Get
        Set(ByVal value As Boolean)
            checkSmtpPass.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' The port is kept in textSenderMail, which holds at most 5 characters. Empty text, or text
    ''' that IsNumeric rejects, reads as 0.
    ''' </summary>
    Public Property Port() As Integer
        Get
            If IsNumeric(textSenderMail.Text) Then
                ' Int floors the parsed number before it is converted to Integer, so "25.7" reads
                ' as 25.
                Return Int(textSenderMail.Text)
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            ' 0 shows as an empty box, so an empty box and 0 round-trip to each other.
            If value = 0 Then
                textSenderMail.Text = String.Empty
            Else
                textSenderMail.Text = value
            End If
        End Set
    End Property

    Public Property AuthToken() As String
        Get
            Return textID.Text
        End Get
        Set(ByVal value As String)
            textID.Text = value
        End Set
    End Property

    ''' <summary>
    ''' パスワード
    ''' </summary>
    Public Property Password() As String
        Get
            Return textPWD.Text
        End Get
        Set(ByVal value As String)
            textPWD.Text = value
        End Set
    End Property

    Public Property SenderEmail() As String
        Get
            Return textSmtpPoint.Text
        End Get
        Set(ByVal value As String)
            textSmtpPoint.Text = value
        End Set
    End Property

    Public Property RecipientEmail() As String
        Get
            Return textSmtpserver.Text
        End Get
        Set(ByVal value As String)
            textSmtpserver.Text = value
        End Set
    End Property

    Public Property Host() As String
        Get
            Return textHeader.Text
        End Get
        Set(ByVal value As String)
            textHeader.Text = value
        End Set
    End Property

    ''' <summary>
    ''' ApplyOptions sets this False; only OnOkClick, once Validate passes, sets it True, so
    ''' Cancel, Escape and the title bar's close button leave it False.
    ''' </summary>
    Private accepted As Boolean
    Public Function IsAccepted() As Boolean
        Return accepted
    End Function
    Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    Public Sub ApplyOptions(ByVal canControlBox As Boolean, ByVal isCheckinServer As Boolean)
        Me.textFolder.Focus()
        accepted = False
        If canControlBox Then
            Me.ControlBox = True '閉じる(x)ボタンと最大・最小化ボタン表示
        Else
            Me.ControlBox = False '閉じる(x)ボタンと最大・最小化ボタン非表示
        End If
        ' With isCheckinServer True, the list offers only the general page, so the mail page can't
        ' be reached. The strings added here must match the ones tested in OnModeChanged.
        If isCheckinServer Then
            Me.itemlist.Items.Clear()
            Me.itemlist.Items.Add("全般")
            Me.checkHideExplorer.Visible = False
        Else
            Me.itemlist.Items.Clear()
            Me.itemlist.Items.Add("全般")
            Me.itemlist.Items.Add("メール送信")
            Me.checkHideExplorer.Visible = True
        End If
    End Sub

    Public Function IsValidEmail(ByVal MailAddress As String) As Boolean
        Dim AddressMatch As Match
        AddressMatch = Regex.Match(MailAddress, "^[\w/\.-]+@[\w-]+\.[\w-.]+$")
        '正規表現と一致するか調べる
        If AddressMatch.Success Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Every failed check adds a line to one message, joined by CrLf and shown once. All fields are
    ''' checked, whether or not their page is visible.
    ''' </summary>
    Public Shadows Function Validate() As Boolean
        Dim alertString As String = String.Empty
        If Me.textFolder.Text <> String.Empty Then
            If Not System.IO.Directory.Exists(Me.textFolder.Text) Then
                If alertString <> String.Empty Then alertString = alertString & ControlChars.CrLf
                alertString = alertString & My.Resources.FOLDER_ERROR
            End If
        Else
            If alertString <> String.Empty Then alertString = alertString & ControlChars.CrLf
            alertString = alertString & My.Resources.PLZ_SET_FOLDER
        End If
        ' Setting a host makes both addresses required. Without a host they are optional, but
        ' non-empty ones are still format-checked below.
        If Me.textHeader.Text <> String.Empty Then
            If Me.textSmtpPoint.Text = String.Empty Then
                If alertString <> String.Empty Then alertString = alertString & ControlChars.CrLf
                alertString = alertString & My.Resources.PLZ_SET_MAILADRESS
            End If
            If Me.textSmtpserver.Text = String.Empty Then
                If alertString <> String.Empty Then alertString = alertString & ControlChars.CrLf
                alertString = alertString & My.Resources.PLZ_SET_MAILHEADER
            End If
        End If

        If Me.textSmtpPoint.Text <> String.Empty Then
            If Not IsValidEmail(Me.textSmtpPoint.Text) Then
                If alertString <> String.Empty Then
                    alertString = alertString & ControlChars.CrLf
                End If
                alertString = alertString & My.Resources.MAIL_ADDRESS_ERROR
            End If
        End If

        If Me.textSmtpserver.Text <> String.Empty Then
            If Not IsValidEmail(Me.textSmtpserver.Text) Then
                If alertString <> String.Empty Then
                    alertString = alertString & ControlChars.CrLf
                End If
                alertString = alertString & My.Resources.MAIL_HEADER_ERROR
            End If
        End If

        If Me.checkSmtpPass.Checked Then
            If Me.textID.Text = String.Empty Then
                If alertString <> String.Empty Then alertString = alertString & ControlChars.CrLf
                alertString = alertString & My.Resources.PLZ_SET_USERID
            End If
        End If
        ' A non-empty port must pass IsNumeric, the same test the Port getter uses.
        If Me.textSenderMail.Text <> String.Empty Then
            If Not IsNumeric(textSenderMail.Text) Then
                If alertString <> String.Empty Then alertString = alertString & ControlChars.CrLf
                alertString = alertString & My.Resources.PLZ_SET_INTERVAL
            End If
        End If
        If alertString <> String.Empty Then
            MsgBox(alertString, MsgBoxStyle.Exclamation, My.Resources.NOTINPUT)
            Return False
        Else
            Return True
        End If
    End Function
    Public Sub BrowseForFolder(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles buttonBrowse.Click
        folderBrowser.ShowNewFolderButton = True
        folderBrowser.RootFolder = Environment.SpecialFolder.MyComputer
        folderBrowser.Description = My.Resources.PLZ_SET_FOLDER
        Dim dialog As DialogResult = folderBrowser.ShowDialog()
        ' DialogResult.ToString gives the member name, such as "Cancel", so the chosen path is
        ' kept whenever that name differs from the CANCEL resource.
        If dialog.ToString = My.Resources.CANCEL Then
        Else
            Me.textFolder.Text = folderBrowser.SelectedPath '選択したフォルダパスをテキストへ
        End If
    End Sub

    Public Sub OnOkClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOK.Click
        ' If a check fails, the dialog stays open and accepted is left unchanged.
        If Validate() Then
            accepted = True
            Me.Close()
        End If
    End Sub

    Public Sub OnCancelClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles buttonCancel.Click
        accepted = False
        Me.Close()
    End Sub

    Public Sub OnModeChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles itemlist.SelectedIndexChanged
        Dim itemstr As String = itemlist.Text
        If itemstr = "全般" Then
            Me.panelGeneral.Visible = True
            Me.panelGeneral.Enabled = True
            Me.panelSendmail.Visible = False
            Me.panelSendmail.Enabled = False
        ElseIf itemstr = "メール送信" Then
            Me.panelGeneral.Visible = False
            Me.panelGeneral.Enabled = False
            Me.panelSendmail.Visible = True
            Me.panelSendmail.Enabled = True
        End If
    End Sub

    Public Sub OnShown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Setting the selection raises SelectedIndexChanged, which shows the general panel; both
        ' panels share the same area.
        Me.itemlist.SelectedItem = "全般"
    End Sub
End Class
