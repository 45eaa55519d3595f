Imports System.Data.SQLite

Friend Module TestDatabase

    ''' <summary>
    ''' Runs the statements on the database, which is created when it does not exist.
    ''' </summary>
    Public Sub Execute(ByVal connectionString As String, ByVal sql As String)
        Using connection As New SQLiteConnection(connectionString)
            connection.Open()
            Using command As SQLiteCommand = connection.CreateCommand()
                command.CommandText = sql
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The first value that the query gives.
    ''' </summary>
    Public Function Scalar(ByVal connectionString As String, ByVal sql As String) As Object
        Using connection As New SQLiteConnection(connectionString)
            connection.Open()
            Using command As SQLiteCommand = connection.CreateCommand()
                command.CommandText = sql
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function

End Module
