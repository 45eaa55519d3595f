Partial Public Class AboutForm
    Inherits System.Windows.Forms.Form

    Public Sub OnOkClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Public Sub ShowVersionInfo(ByVal message As String)
        Dim pos As Integer

        Dim versionString As String = System.Diagnostics.FileVersionInfo.GetVersionInfo(Application.ExecutablePath()).FileVersion

        ' keep only the major and minor parts of the version
        pos = InStr(versionString, ".", CompareMethod.Binary)
        pos = InStr(pos + 1, versionString, ".", CompareMethod.Binary)
        versionString = Mid(versionString, 1, pos - 1)

        VersionLabel.Text = "Version: " & versionString
        ErrorLabel.Text = message

    End Sub

End Class
