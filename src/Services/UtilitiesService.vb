Imports Npgsql

Namespace Services
    ''' <summary>
    ''' Queries of the PostgreSQL database server behind the connection string.
    ''' </summary>
    Public Class UtilitiesService
        Private ReadOnly _connectionString As String

        Public Sub New(connectionString As String)
            _connectionString = connectionString
        End Sub

        ''' <summary>
        ''' The server's current local date and time.
        ''' </summary>
        Public Function GetServerDateAndTime() As DateTime
            Using connection As New NpgsqlConnection(_connectionString)
                connection.Open()
                Using command As New NpgsqlCommand("SELECT LOCALTIMESTAMP", connection)
                    Return CDate(command.ExecuteScalar())
                End Using
            End Using
        End Function
    End Class
End Namespace
