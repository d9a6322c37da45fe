Imports System.Windows.Forms
#Region "Additional Event Args"
''' <summary>
''' Event arguments class that holds the toolbar Dock property value.
''' </summary>
Public Class MIDockStyleEventArgs
    Inherits EventArgs
#Region "Declarations"
    Private m_dockStyle As DockStyle
#End Region '#Region "Declarations"

#Region "Constructors"
    ''' <summary>
    ''' Without an argument, Dock stays DockStyle.None, the enum's zero default, until the property
    ''' is set.
    ''' </summary>
    Sub New()
    End Sub
    ''' <summary>
    ''' Creates the arguments with the given dock style.
    ''' </summary>
    Public Sub New(ByVal ds As DockStyle)
        m_dockStyle = ds
    End Sub
#End Region '#Region "Constructors"

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the toolbar dock style.
    ''' </summary>
    Public Property Dock() As DockStyle
        Get
            Return m_dockStyle
        End Get
        Set(ByVal value As DockStyle)
            ' Unlike the other argument classes here, this value can still be changed after
            ' construction.
            m_dockStyle = value
        End Set
    End Property
#End Region '#Region "Properties"
End Class
''' <summary>
''' Carries the toolbar icon size; True means small icons. The value is fixed at construction.
''' </summary>
Public Class MIToolBarSizeEventArgs
    Inherits EventArgs
#Region "Declarations"
    Private m_isSmallIcons As Boolean
#End Region '#Region "Declarations"

#Region "Constructors"
    Public Sub New(ByVal isSmall As Boolean)
        m_isSmallIcons = isSmall
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property SmallIcons() As Boolean
        Get
            Return m_isSmallIcons
        End Get
    End Property
#End Region
End Class
''' <summary>
''' Carries the visibility being reported; the value is fixed at construction.
''' </summary>
Public Class MIVisibleChangedEventArgs
    Inherits EventArgs
#Region "Declarations"
    Private m_isVisible As Boolean
#End Region '#Region "Declarations"

#Region "Constructors"
    Public Sub New(ByVal isVisible As Boolean)
        m_isVisible = isVisible
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property Visible() As Boolean
        Get
            Return m_isVisible
        End Get
    End Property
#End Region
End Class
''' <summary>
''' Carries whether tooltips are enabled; the value is fixed at construction.
''' </summary>
Public Class MITooltipEnabledChangedEventArgs
    Inherits EventArgs
#Region "Declarations"
    Private m_enabled As Boolean
#End Region '#Region "Declarations"

#Region "Constructors"
    Public Sub New(ByVal isEnabled As Boolean)
        m_enabled = isEnabled
    End Sub
#End Region '#Region "Constructors"

#Region "Properties"
    Public ReadOnly Property Enabled() As Boolean
        Get
            Return m_enabled
        End Get
    End Property
#End Region '#Region "Properties"
End Class
''' <summary>
''' Carries the button under the pointer, or Nothing once the pointer has left the buttons.
''' </summary>
Public Class MIToolBarHoverEventArgs
    Inherits EventArgs
#Region "Declarations"
    Private m_button As MIToolBarButton
#End Region '#Region "Declarations"

#Region "Constructors"
    Public Sub New(ByVal btn As MIToolBarButton)
        m_button = btn
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property Button() As MIToolBarButton
        Get
            Return m_button
        End Get
    End Property
#End Region
End Class
#End Region 'Additional Event Args
