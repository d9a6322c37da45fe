Imports MySqlConnector

Namespace Data

    ''' <summary>
    ''' Access to the application's MySQL database. Commands take their values as "?"
    ''' placeholders, filled in the order the values are given.
    ''' </summary>
    Public Class Database
        Public Enum DatabaseTypes
            MySQL
        End Enum

        Private m_ConnectionString As String

        Public Sub New(ByVal connectionString As String)
            m_ConnectionString = connectionString
        End Sub

        Public ReadOnly Property DatabaseType() As DatabaseTypes
            Get
                Return DatabaseTypes.MySQL
            End Get
        End Property

        ''' <summary>
        ''' The reader keeps its own connection open; closing the reader closes it.
        ''' </summary>
        Public Function ExecuteReader(ByVal sql As String, ByVal ParamArray values() As Object) As IDataReader
            Dim command As MySqlCommand = CreateCommand(sql, values)
            Return command.ExecuteReader(CommandBehavior.CloseConnection)
        End Function

        Public Function ExecuteScalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
            Using command As MySqlCommand = CreateCommand(sql, values)
                Using command.Connection
                    Return command.ExecuteScalar()
                End Using
            End Using
        End Function

        Private Function CreateCommand(ByVal sql As String, ByVal values() As Object) As MySqlCommand
            Dim connection As New MySqlConnection(m_ConnectionString)
            connection.Open()
            Dim command As New MySqlCommand(sql, connection)
            For Each value As Object In values
                command.Parameters.Add(New MySqlParameter() With {.Value = value})
            Next
            Return command
        End Function
    End Class

End Namespace
