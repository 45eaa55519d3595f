' Stand-in for the program's hidden-string classes StringTable and ResourceStrings.
' The real classes turn an id into the program's text; this one decodes nothing and
' holds no text of the program's: every call returns the id's own decimal text.
Friend Class StringTable

    Public Shared Function A(ByVal id As Integer) As String
        Return id.ToString()
    End Function

End Class

Friend Class ResourceStrings

    Public Shared Function A(ByVal id As Integer) As String
        Return id.ToString()
    End Function

    Public Shared Function GetString(ByVal id As Integer) As String
        Return id.ToString()
    End Function

    Public Shared Function ReadResourceString(ByVal id As Integer) As String
        Return id.ToString()
    End Function

End Class
