Partial Class UpdaterForm
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Private Lblstatus As System.Windows.Forms.Label

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UpdaterForm))
        Lblstatus = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Lblstatus
        '
        Lblstatus.Font = New System.Drawing.Font(StringTable.A(-1771464646), 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Lblstatus.Location = New System.Drawing.Point(22, 35)
        Lblstatus.Name = StringTable.A(-1771464507)
        Lblstatus.Size = New System.Drawing.Size(464, 34)
        Lblstatus.TabIndex = 0
        Lblstatus.Text = StringTable.A(-1771464494)
        '
        'UpdaterForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(511, 98)
        Me.Controls.Add(Lblstatus)
        Me.Icon = CType(resources.GetObject(StringTable.A(-1771464452)), System.Drawing.Icon)
        Me.Name = StringTable.A(-1771464563)
        Me.Text = StringTable.A(-1771464547)
        AddHandler Shown, AddressOf OnFormShown
        AddHandler Load, AddressOf OnFormLoad

        Me.ResumeLayout(False)

    End Sub

End Class
