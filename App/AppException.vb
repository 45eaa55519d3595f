''' <summary>
''' Exception that carries only a message; sealed and visible only within its assembly.
''' </summary>
Friend NotInheritable Class AppException

  Inherits Exception

  Public Sub New(message As String)

    MyBase.New(message)

  End Sub

End Class
