Imports System.IO
Imports System.Net

''' <summary>
''' Client of the ClubTelbebex server: posts PostByteArray to the end point of RequestType. The
''' server's address is the setting ClubTelbebexUrl. A request the server does not answer with
''' success throws a WebException.
''' </summary>
Public Class ClubTelbebexClient
    Implements IDisposable

    Public Enum TEndPoints
        ErrorReporting
    End Enum

    Private m_Request As HttpWebRequest

    Public Property RequestType() As TEndPoints
    Public Property PostByteArray() As Byte()

    ''' <summary>
    ''' Sends the request and returns the server's answer; an asynchronous send returns at once
    ''' with an empty answer.
    ''' </summary>
    Public Function Send(Optional ByVal cryptedstring As String = "", Optional ByVal async As Boolean = False) As String
        m_Request = CType(WebRequest.Create(New Uri(New Uri(My.Settings.ClubTelbebexUrl), RequestType.ToString())), HttpWebRequest)
        m_Request.Method = "POST"
        m_Request.ContentType = "application/xml"
        m_Request.Timeout = 5000
        Dim body As Byte() = If(PostByteArray, New Byte() {})
        m_Request.ContentLength = body.Length
        Using stream As Stream = m_Request.GetRequestStream()
            stream.Write(body, 0, body.Length)
        End Using

        If async Then
            m_Request.BeginGetResponse(Sub(result) m_Request.EndGetResponse(result).Close(), Nothing)
            Return String.Empty
        End If
        Using response As WebResponse = m_Request.GetResponse()
            Using reader As New StreamReader(response.GetResponseStream())
                Return reader.ReadToEnd()
            End Using
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Request = Nothing
    End Sub
End Class
