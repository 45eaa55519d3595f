''' <summary>
''' Form whose description label text callers replace through SetMessage.
''' </summary>
Public Class SplashForm

  Public Sub New()

    Me.InitializeComponent()

  End Sub

  Public Sub SetMessage(sMessage As String)

    Me.LabelDesc.Text = sMessage

  End Sub

End Class
