<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogEntryForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lbl_Name = New System.Windows.Forms.Label()
        Me.txt_Name = New System.Windows.Forms.TextBox()
        Me.lbl_Path = New System.Windows.Forms.Label()
        Me.txt_Path = New System.Windows.Forms.TextBox()
        Me.btn_Browse = New System.Windows.Forms.Button()
        Me.btn_OK = New System.Windows.Forms.Button()
        Me.fdlg_FolderBrowse = New System.Windows.Forms.FolderBrowserDialog()
        Me.btn_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lbl_Name
        '
        Me.lbl_Name.Location = New System.Drawing.Point(23, 20)
        Me.lbl_Name.Name = "lbl_Name"
        Me.lbl_Name.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lbl_Name.Size = New System.Drawing.Size(62, 23)
        Me.lbl_Name.TabIndex = 0
        Me.lbl_Name.Text = "שם:"
        '
        'txt_Name
        '
        Me.txt_Name.Location = New System.Drawing.Point(91, 17)
        Me.txt_Name.Name = "txt_Name"
        Me.txt_Name.Size = New System.Drawing.Size(187, 20)
        Me.txt_Name.TabIndex = 1
        '
        'lbl_Path
        '
        Me.lbl_Path.Location = New System.Drawing.Point(12, 54)
        Me.lbl_Path.Name = "lbl_Path"
        Me.lbl_Path.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lbl_Path.Size = New System.Drawing.Size(73, 23)
        Me.lbl_Path.TabIndex = 2
        Me.lbl_Path.Text = "כתובת:"
        '
        'txt_Path
        '
        Me.txt_Path.Location = New System.Drawing.Point(91, 51)
        Me.txt_Path.Name = "txt_Path"
        Me.txt_Path.Size = New System.Drawing.Size(147, 20)
        Me.txt_Path.TabIndex = 3
        '
        'btn_Browse
        '
        Me.btn_Browse.Location = New System.Drawing.Point(244, 49)
        Me.btn_Browse.Name = "btn_Browse"
        Me.btn_Browse.Size = New System.Drawing.Size(36, 23)
        Me.btn_Browse.TabIndex = 4
        Me.btn_Browse.Text = "..."
        Me.btn_Browse.UseVisualStyleBackColor = True
        AddHandler Me.btn_Browse.Click, AddressOf Me.OnBrowseClick
        '
        'btn_OK
        '
        Me.btn_OK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_OK.Location = New System.Drawing.Point(33, 85)
        Me.btn_OK.Name = "btn_OK"
        Me.btn_OK.Size = New System.Drawing.Size(75, 23)
        Me.btn_OK.TabIndex = 5
        Me.btn_OK.Text = "אישור"
        Me.btn_OK.UseVisualStyleBackColor = True
        AddHandler Me.btn_OK.Click, AddressOf Me.OnSaveClick
        '
        'btn_Cancel
        '
        Me.btn_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_Cancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Cancel.Location = New System.Drawing.Point(174, 85)
        Me.btn_Cancel.Name = "btn_Cancel"
        Me.btn_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.btn_Cancel.TabIndex = 6
        Me.btn_Cancel.Text = "ביטול"
        Me.btn_Cancel.UseVisualStyleBackColor = True
        AddHandler Me.btn_Cancel.Click, AddressOf Me.OnCancelClick
        '
        'FilePaths
        '
        Me.AcceptButton = Me.btn_OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btn_Cancel
        Me.ClientSize = New System.Drawing.Size(290, 118)
        Me.ControlBox = False
        Me.Controls.Add(Me.btn_Cancel)
        Me.Controls.Add(Me.btn_OK)
        Me.Controls.Add(Me.btn_Browse)
        Me.Controls.Add(Me.txt_Path)
        Me.Controls.Add(Me.lbl_Path)
        Me.Controls.Add(Me.txt_Name)
        Me.Controls.Add(Me.lbl_Name)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FilePaths"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "הוספת נתיב"
        AddHandler Me.FormClosing, AddressOf Me.OnFormClosing
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private lbl_Name As System.Windows.Forms.Label
    Private txt_Name As System.Windows.Forms.TextBox
    Private lbl_Path As System.Windows.Forms.Label
    Private txt_Path As System.Windows.Forms.TextBox
    Private btn_Browse As System.Windows.Forms.Button
    Private btn_OK As System.Windows.Forms.Button
    Private fdlg_FolderBrowse As System.Windows.Forms.FolderBrowserDialog
    Private btn_Cancel As System.Windows.Forms.Button

End Class
