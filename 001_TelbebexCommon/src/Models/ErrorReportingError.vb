Namespace Models

    ''' <summary>
    ''' An error report or proposal as it is posted to the ClubTelbebex server.
    ''' </summary>
    Public Class ErrorReportingError
        Public Property Name() As String
        Public Property Phone() As String
        Public Property Email() As String
        Public Property Description() As String
        Public Property Culture() As String
        Public Property ProductId() As Integer
        Public Property Screenshot() As Byte()
        Public Property ErrorLog() As String
    End Class

End Namespace
