''' <summary>
''' Measures text as Graphics.MeasureString does, for code that has no Graphics of its own at hand.
''' </summary>
Public Module GraphicsHelper

    ''' <summary>
    ''' One Graphics made from a 1x1 bitmap serves every overload below, so the measuring needs no
    ''' window or printer, and all callers share this one object.
    ''' </summary>
    Private ReadOnly m_Graphics As Graphics = Graphics.FromImage(New Bitmap(1, 1))

    Public Function MeasureString(ByVal text As String, ByVal font As Font) As SizeF
        ' Graphics objects are not thread-safe, so each overload locks the shared object for the
        ' whole call.
        SyncLock m_Graphics
            Return m_Graphics.MeasureString(text, font)
        End SyncLock
    End Function

    ''' <summary>
    ''' The width is the wrap width, so long text breaks into lines and the returned height grows
    ''' with them.
    ''' </summary>
    Public Function MeasureString(ByVal text As String, ByVal font As Font, ByVal width As Integer) As SizeF
        SyncLock m_Graphics
            Return m_Graphics.MeasureString(text, font, width)
        End SyncLock
    End Function

    Public Function MeasureString(ByVal text As String, ByVal font As Font, ByVal width As Integer, ByVal format As StringFormat) As SizeF
        SyncLock m_Graphics
            Return m_Graphics.MeasureString(text, font, width, format)
        End SyncLock
    End Function

    Public Function MeasureString(ByVal text As String, ByVal font As Font, ByVal origin As PointF, ByVal format As StringFormat) As SizeF
        SyncLock m_Graphics
            Return m_Graphics.MeasureString(text, font, origin, format)
        End SyncLock
    End Function

    ''' <summary>
    ''' charactersFitted and linesFilled are written by the call inside the lock and come back to
    ''' the caller by reference.
    ''' </summary>
    Public Function MeasureString(ByVal text As String, ByVal font As Font, ByVal layoutArea As SizeF, ByVal format As StringFormat, ByRef charactersFitted As Integer, ByRef linesFilled As Integer) As SizeF
        SyncLock m_Graphics
            Return m_Graphics.MeasureString(text, font, layoutArea, format, charactersFitted, linesFilled)
        End SyncLock
    End Function

End Module
