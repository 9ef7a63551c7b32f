Imports System.Data.SqlClient

''' <summary>
''' Opens SQL Server connections from one connection string, for the repositories of this
''' library.
''' </summary>
Public Class ConnectionFactory
    Private ReadOnly _connectionString As String

    Public Sub New(connectionString As String)
        _connectionString = connectionString
    End Sub

    ''' <summary>
    ''' The caller disposes the connection. A failed Open (wrong server, login or database)
    ''' throws the SqlException as it is, so forms can show its message.
    ''' </summary>
    Public Function OpenConnection() As SqlConnection
        Dim connection As New SqlConnection(_connectionString)
        Try
            connection.Open()
        Catch
            connection.Dispose()
            Throw
        End Try
        Return connection
    End Function
End Class
