Partial Class ConnectionSettingsForm
	Inherits System.Windows.Forms.Form

	'Form は Dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Windows フォーム デザイナーで必要です。
	Private components As System.ComponentModel.IContainer

	'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
	'Windows フォーム デザイナーを使用して変更できます。  
	'コード エディターを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.textFolder = New System.Windows.Forms.TextBox()
        Me.labelFolder = New System.Windows.Forms.Label()
        Me.buttonBrowse = New System.Windows.Forms.Button()
        Me.folderBrowser = New System.Windows.Forms.FolderBrowserDialog()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.checkHideExplorer = New System.Windows.Forms.CheckBox()
        Me.panelGeneral = New System.Windows.Forms.Panel()
        Me.itemlist = New System.Windows.Forms.ListBox()
        Me.panelSendmail = New System.Windows.Forms.Panel()
        Me.labelPWD = New System.Windows.Forms.Label()
        Me.textPWD = New System.Windows.Forms.TextBox()
        Me.labelID = New System.Windows.Forms.Label()
        Me.textID = New System.Windows.Forms.TextBox()
        Me.checkSmtpPass = New System.Windows.Forms.CheckBox()
        Me.labelSmtpServer = New System.Windows.Forms.Label()
        Me.textSmtpserver = New System.Windows.Forms.TextBox()
        Me.labelSmtpPoint = New System.Windows.Forms.Label()
        Me.textSmtpPoint = New System.Windows.Forms.TextBox()
        Me.labelFrom = New System.Windows.Forms.Label()
        Me.textSenderMail = New System.Windows.Forms.TextBox()
        Me.labelHeader = New System.Windows.Forms.Label()
        Me.textHeader = New System.Windows.Forms.TextBox()
        Me.panelGeneral.SuspendLayout()
        Me.panelSendmail.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(129, 217)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 7
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'textFolder
        '
        Me.textFolder.Location = New System.Drawing.Point(113, 14)
        Me.textFolder.Name = "textFolder"
        Me.textFolder.Size = New System.Drawing.Size(195, 20)
        Me.textFolder.TabIndex = 1
        '
        'labelFolder
        '
        Me.labelFolder.Location = New System.Drawing.Point(28, 17)
        Me.labelFolder.Name = "labelFolder"
        Me.labelFolder.Size = New System.Drawing.Size(79, 23)
        Me.labelFolder.TabIndex = 2
        Me.labelFolder.Text = "選択フォルダ"
        Me.labelFolder.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'buttonBrowse
        '
        Me.buttonBrowse.Location = New System.Drawing.Point(314, 11)
        Me.buttonBrowse.Name = "buttonBrowse"
        Me.buttonBrowse.Size = New System.Drawing.Size(36, 23)
        Me.buttonBrowse.TabIndex = 3
        Me.buttonBrowse.Text = "参照"
        Me.buttonBrowse.UseVisualStyleBackColor = True
        '
        'buttonCancel
        '
        Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancel.Location = New System.Drawing.Point(272, 217)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(75, 23)
        Me.buttonCancel.TabIndex = 9
        Me.buttonCancel.Text = "キャンセル"
        Me.buttonCancel.UseVisualStyleBackColor = True
        '
        'checkHideExplorer
        '
        Me.checkHideExplorer.Location = New System.Drawing.Point(24, 43)
        Me.checkHideExplorer.Name = "checkHideExplorer"
        Me.checkHideExplorer.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.checkHideExplorer.Size = New System.Drawing.Size(104, 24)
        Me.checkHideExplorer.TabIndex = 5
        Me.checkHideExplorer.Text = "操作可能にする"
        Me.checkHideExplorer.UseVisualStyleBackColor = True
        '
        'panelGeneral
        '
        Me.panelGeneral.Controls.Add(Me.checkHideExplorer)
        Me.panelGeneral.Controls.Add(Me.labelFolder)
        Me.panelGeneral.Controls.Add(Me.textFolder)
        Me.panelGeneral.Controls.Add(Me.buttonBrowse)
        Me.panelGeneral.Location = New System.Drawing.Point(122, 1)
        Me.panelGeneral.Name = "panelGeneral"
        Me.panelGeneral.Size = New System.Drawing.Size(383, 199)
        Me.panelGeneral.TabIndex = 3
        '
        'itemlist
        '
        Me.itemlist.FormattingEnabled = True
        Me.itemlist.Items.AddRange(New Object() {"全般", "メール送信"})
        Me.itemlist.Location = New System.Drawing.Point(1, 1)
        Me.itemlist.Name = "itemlist"
        Me.itemlist.Size = New System.Drawing.Size(120, 199)
        Me.itemlist.TabIndex = 1
        '
        'panelSendmail
        '
        Me.panelSendmail.Controls.Add(Me.labelPWD)
        Me.panelSendmail.Controls.Add(Me.textPWD)
        Me.panelSendmail.Controls.Add(Me.labelID)
        Me.panelSendmail.Controls.Add(Me.textID)
        Me.panelSendmail.Controls.Add(Me.checkSmtpPass)
        Me.panelSendmail.Controls.Add(Me.labelSmtpServer)
        Me.panelSendmail.Controls.Add(Me.textSmtpserver)
        Me.panelSendmail.Controls.Add(Me.labelSmtpPoint)
        Me.panelSendmail.Controls.Add(Me.textSmtpPoint)
        Me.panelSendmail.Controls.Add(Me.labelFrom)
        Me.panelSendmail.Controls.Add(Me.textSenderMail)
        Me.panelSendmail.Controls.Add(Me.labelHeader)
        Me.panelSendmail.Controls.Add(Me.textHeader)
        Me.panelSendmail.Enabled = False
        Me.panelSendmail.Location = New System.Drawing.Point(122, 1)
        Me.panelSendmail.Name = "panelSendmail"
        Me.panelSendmail.Size = New System.Drawing.Size(383, 199)
        Me.panelSendmail.TabIndex = 2
        Me.panelSendmail.Visible = False
        '
        'labelPWD
        '
        Me.labelPWD.Location = New System.Drawing.Point(51, 170)
        Me.labelPWD.Name = "labelPWD"
        Me.labelPWD.Size = New System.Drawing.Size(79, 23)
        Me.labelPWD.TabIndex = 15
        Me.labelPWD.Text = "パスワード"
        Me.labelPWD.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'textPWD
        '
        Me.textPWD.Location = New System.Drawing.Point(136, 167)
        Me.textPWD.Name = "textPWD"
        Me.textPWD.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.textPWD.Size = New System.Drawing.Size(155, 20)
        Me.textPWD.TabIndex = 15
        '
        'labelID
        '
        Me.labelID.Location = New System.Drawing.Point(51, 144)
        Me.labelID.Name = "labelID"
        Me.labelID.Size = New System.Drawing.Size(79, 23)
        Me.labelID.TabIndex = 13
        Me.labelID.Text = "ユーザーID"
        Me.labelID.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'textID
        '
        Me.textID.Location = New System.Drawing.Point(136, 141)
        Me.textID.Name = "textID"
        Me.textID.Size = New System.Drawing.Size(155, 20)
        Me.textID.TabIndex = 14
        '
        'checkSmtpPass
        '
        Me.checkSmtpPass.Location = New System.Drawing.Point(42, 117)
        Me.checkSmtpPass.Name = "checkSmtpPass"
        Me.checkSmtpPass.Size = New System.Drawing.Size(141, 24)
        Me.checkSmtpPass.TabIndex = 13
        Me.checkSmtpPass.Text = "認証を使用する"
        Me.checkSmtpPass.UseVisualStyleBackColor = True
        '
        'labelSmtpServer
        '
        Me.labelSmtpServer.Location = New System.Drawing.Point(11, 39)
        Me.labelSmtpServer.Name = "labelSmtpServer"
        Me.labelSmtpServer.Size = New System.Drawing.Size(79, 23)
        Me.labelSmtpServer.TabIndex = 10
        Me.labelSmtpServer.Text = "宛先メールアドレス"
        Me.labelSmtpServer.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'textSmtpserver
        '
        Me.textSmtpserver.Location = New System.Drawing.Point(96, 36)
        Me.textSmtpserver.Name = "textSmtpserver"
        Me.textSmtpserver.Size = New System.Drawing.Size(195, 20)
        Me.textSmtpserver.TabIndex = 9
        '
        'labelSmtpPoint
        '
        Me.labelSmtpPoint.Location = New System.Drawing.Point(12, 12)
        Me.labelSmtpPoint.Name = "labelSmtpPoint"
        Me.labelSmtpPoint.Size = New System.Drawing.Size(79, 23)
        Me.labelSmtpPoint.TabIndex = 8
        Me.labelSmtpPoint.Text = "送信先メールアドレス"
        Me.labelSmtpPoint.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'textSmtpPoint
        '
        Me.textSmtpPoint.Location = New System.Drawing.Point(97, 9)
        Me.textSmtpPoint.Name = "textSmtpPoint"
        Me.textSmtpPoint.Size = New System.Drawing.Size(195, 20)
        Me.textSmtpPoint.TabIndex = 7
        '
        'labelFrom
        '
        Me.labelFrom.Location = New System.Drawing.Point(11, 91)
        Me.labelFrom.Name = "labelFrom"
        Me.labelFrom.Size = New System.Drawing.Size(79, 23)
        Me.labelFrom.TabIndex = 6
        Me.labelFrom.Text = "送信元"
        Me.labelFrom.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'textSenderMail
        '
        Me.textSenderMail.Location = New System.Drawing.Point(96, 88)
        Me.textSenderMail.MaxLength = 5
        Me.textSenderMail.Name = "textSenderMail"
        Me.textSenderMail.Size = New System.Drawing.Size(46, 20)
        Me.textSenderMail.TabIndex = 12
        '
        'labelHeader
        '
        Me.labelHeader.Location = New System.Drawing.Point(11, 65)
        Me.labelHeader.Name = "labelHeader"
        Me.labelHeader.Size = New System.Drawing.Size(79, 23)
        Me.labelHeader.TabIndex = 4
        Me.labelHeader.Text = "件名"
        Me.labelHeader.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'textHeader
        '
        Me.textHeader.Location = New System.Drawing.Point(96, 62)
        Me.textHeader.Name = "textHeader"
        Me.textHeader.Size = New System.Drawing.Size(195, 20)
        Me.textHeader.TabIndex = 10
        '
        'CheckinAdmin
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.buttonCancel
        Me.ClientSize = New System.Drawing.Size(478, 252)
        Me.ControlBox = False
        Me.Controls.Add(Me.panelSendmail)
        Me.Controls.Add(Me.itemlist)
        Me.Controls.Add(Me.panelGeneral)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CheckinAdmin"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "管理パスワード設定"
        Me.panelGeneral.ResumeLayout(False)
        Me.panelGeneral.PerformLayout()
        Me.panelSendmail.ResumeLayout(False)
        Me.panelSendmail.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents btnOK As System.Windows.Forms.Button
    Private WithEvents textFolder As System.Windows.Forms.TextBox
    Private WithEvents labelFolder As System.Windows.Forms.Label
    Private WithEvents buttonBrowse As System.Windows.Forms.Button
    Private folderBrowser As System.Windows.Forms.FolderBrowserDialog
    Private WithEvents buttonCancel As System.Windows.Forms.Button
    Private WithEvents checkHideExplorer As System.Windows.Forms.CheckBox
    Private WithEvents panelGeneral As System.Windows.Forms.Panel
    Private WithEvents itemlist As System.Windows.Forms.ListBox
    Private WithEvents panelSendmail As System.Windows.Forms.Panel
    Private WithEvents labelPWD As System.Windows.Forms.Label
    Private WithEvents textPWD As System.Windows.Forms.TextBox
    Private WithEvents labelID As System.Windows.Forms.Label
    Private WithEvents textID As System.Windows.Forms.TextBox
    Private WithEvents checkSmtpPass As System.Windows.Forms.CheckBox
    Private WithEvents labelSmtpServer As System.Windows.Forms.Label
    Private WithEvents textSmtpserver As System.Windows.Forms.TextBox
    Private WithEvents labelSmtpPoint As System.Windows.Forms.Label
    Private WithEvents textSmtpPoint As System.Windows.Forms.TextBox
    Private WithEvents labelFrom As System.Windows.Forms.Label
    Private WithEvents textSenderMail As System.Windows.Forms.TextBox
    Private WithEvents labelHeader As System.Windows.Forms.Label
    Private WithEvents textHeader As System.Windows.Forms.TextBox
End Class
