''' <summary>
''' Password prompt: SetExpectedPassword stores the expected text and clears the entry box. OK hides
''' the form only when the box equals that text, and otherwise shows an error. Cancel hides the form
''' and clears the box. Before any expected text is set, an empty box matches, because VB compares
''' Nothing as an empty string.
''' </summary>
Public Class PasswordForm

  Private mPass As String

  Public Sub New()

    InitializeComponent()

  End Sub

  Public Sub SetExpectedPassword(value As String)

    mPass = value

    Me.TextBoxPassword.Text = String.Empty

  End Sub

  Public Function CheckPassword() As Boolean

    Dim bGood As Boolean = False

    If mPass = Me.TextBoxPassword.Text Then

      bGood = True

    Else

      bGood = False

    End If

    Return bGood

  End Function

  Public Sub OkButton_Click(sender As Object,  _
                            e As EventArgs)

    If CheckPassword() Then

      Me.Hide()

    Else

      MsgBox("Incorrect Password.  Try again.",  _
        MsgBoxStyle.OkOnly, "Access Denied")

    End If

  End Sub

  Public Sub PasswordForm_Load(sender As Object,  _
                               e As EventArgs)

    Me.TextBoxPassword.Focus()

  End Sub

  Public Sub CancelButton_Click(sender As Object,  _
                                e As EventArgs)

    Me.Hide()

    Me.TextBoxPassword.Text = String.Empty

  End Sub

End Class
