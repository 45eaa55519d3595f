Partial Public Class PasswordPromptForm
    Private mPassword As String

#Region " Ctors & Dtors "
    Public Sub New()
        ' initialize components
        InitializeComponent()

    End Sub
#End Region

#Region " Events "
    ''' <summary>
    ''' On a match the form is hidden rather than closed and the field is cleared, so the same
    ''' instance can be shown again.
    ''' </summary>
    Public Sub OnOkClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' validate password
        If Me.IsPasswordMatch = True Then
            ' hide form
            Me.Hide()

            ' clear password
            Me.txt_Password.Text = String.Empty
        Else
            ' set that the password is invalid.
            MsgBox("סיסמא שגויה.", , "שגיאה")
        End If
    End Sub

    Public Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' set focus
        Me.txt_Password.Focus()
    End Sub
#End Region

#Region " Public Member Functions "
    ''' <summary>
    ''' Clears any earlier entry so each new prompt starts empty.
    ''' </summary>
    Public Sub SetExpectedPassword(ByVal pwd As String)
        ' reset last entries
        txt_Password.Text = String.Empty

        ' store password
        mPassword = pwd
    End Sub

    Public Function IsPasswordMatch() As Boolean
        ' ret. val
        Dim validated As Boolean = False

        ' check if password is valid
        If mPassword = txt_Password.Text Then
            validated = True
        Else
            validated = False
        End If
        ' return prop
        Return validated
    End Function
#End Region

End Class
