''' <summary>
''' Tool bar button that carries what the customize dialog and the host show for it: its
''' category and list text, the status bar text and the menu item it stands for.
''' </summary>
Public Class MIToolBarButton
    Inherits ToolBarButton

#Region "Declarations"
    Private m_categoryName As String = String.Empty
    Private m_displayText As String = String.Empty
    Private m_statusText As String = String.Empty
    Private m_MITag As Object
    Private m_identifier As Object
    Private m_isDefault As Boolean
#End Region

#Region "Properties"
    ''' <summary>
    ''' The customize dialog lists the buttons by this category.
    ''' </summary>
    Public Property CategoryName() As String
        Get
            Return m_categoryName
        End Get
        Set(ByVal value As String)
            m_categoryName = value
        End Set
    End Property

    ''' <summary>
    ''' The text of the button in the customize dialog's list.
    ''' </summary>
    Public Property DisplayText() As String
        Get
            Return m_displayText
        End Get
        Set(ByVal value As String)
            m_displayText = value
        End Set
    End Property

    ''' <summary>
    ''' The text the host shows in its status bar while the pointer is over the button.
    ''' </summary>
    Public Property StatusText() As String
        Get
            Return m_statusText
        End Get
        Set(ByVal value As String)
            m_statusText = value
        End Set
    End Property

    ''' <summary>
    ''' The object the button stands for, usually the MenuItem it repeats.
    ''' </summary>
    Public Property MITag() As Object
        Get
            Return m_MITag
        End Get
        Set(ByVal value As Object)
            m_MITag = value
        End Set
    End Property

    ''' <summary>
    ''' The host's own key for the button; copies of a button keep it.
    ''' </summary>
    Public Property Identifier() As Object
        Get
            Return m_identifier
        End Get
        Set(ByVal value As Object)
            m_identifier = value
        End Set
    End Property

    ''' <summary>
    ''' Default buttons are the ones the customize dialog's Reset puts back on the bar.
    ''' </summary>
    Public Property IsDefault() As Boolean
        Get
            Return m_isDefault
        End Get
        Set(ByVal value As Boolean)
            m_isDefault = value
        End Set
    End Property
#End Region
End Class
