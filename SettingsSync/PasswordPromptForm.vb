Partial Public Class PasswordPromptForm

    'パスワードを保持
    Private pwd As String
    ''' <param name="pass">パスワード</param>
    Public Sub SetExpectedPassword(ByVal pass As String)
        pwd = pass
    End Sub

    'パスワードをチェック
    Public Function IsPasswordMatch() As Boolean
        ' The typed text is compared as entered against the value given to SetExpectedPassword.
        If pwd = textPass.Text Then
            Return True
        Else
            Return False
        End If
    End Function

    'OKボタンで入力したパスワードが一致しているかどうかを判別
    Public Sub OnOkClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOK.Click
        If IsPasswordMatch() Then
            Me.Close()
        Else
            ' A mismatch keeps the dialog open for another try.
            MsgBox(My.Resources.PASSWORD_MISS, MsgBoxStyle.Exclamation, My.Resources.PLZ_INPUT_PASSWORD)
        End If
    End Sub
    Public Sub OnCancelClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles buttonCancel.Click
        ' After this, a later IsPasswordMatch call no longer sees the text typed before
        ' cancelling.
        textPass.Text = String.Empty
        Me.Close()
    End Sub
End Class
