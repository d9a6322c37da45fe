''' <summary>
''' Holds one list entry made of a full path, display text and a Spaces string. ToString returns
''' Text, so a combo box holding these items shows only the text.
''' </summary>
Public Class SaveInComboItem
    Private m_FullPath As String = ""
    Private m_Text As String = ""
    ''' <summary>
    ''' Unlike the other two fields, this has no initializer and stays Nothing until set.
    ''' </summary>
    Private m_Spaces As String

    Public Sub New()

    End Sub

    Public Sub New(ByVal FullPath As String, ByVal text As String)
        m_FullPath = FullPath
        m_Text = text
    End Sub

    Public Property FullPath() As String
        Get
            Return m_FullPath
        End Get
        Set(ByVal newVal As String)
            m_FullPath = newVal
        End Set
    End Property

    Public Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal newVal As String)
            m_Text = newVal
        End Set
    End Property

    Public Property Spaces() As String
        Get
            Return m_Spaces
        End Get
        Set(ByVal newVal As String)
            m_Spaces = newVal
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class
