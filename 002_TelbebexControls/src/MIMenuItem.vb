''' <summary>
''' An owner-drawn classic menu item that hands both measuring and drawing to its own SkinManager,
''' together with an optional icon. It also carries a SecurityType tag. Its Name property is
''' serialized by the designer but ignores assignments in design mode. Dispose releases both the
''' SkinManager and the icon.
''' </summary>
Public Class MIMenuItem
    Inherits System.Windows.Forms.MenuItem

    ''' <summary>
    ''' A public field that also backs MenuIcon. Setting it directly skips the SkinManager until the
    ''' next draw, when OnDrawItem copies it over.
    ''' </summary>
    Public m_menuIcon As System.Drawing.Image

    Private mySkin As SkinManager
    Private m_securityType As SecurityTypes

    Public Enum SecurityTypes
        None = 0
        Partners = 1
        Goods = 2
        Users = 3
        Objects = 4
        Currencies = 5
        VATGroups = 6
        Cashbook = 7
        Payments = 8
        Sale = 9
    End Enum

    Public Property MenuIcon() As System.Drawing.Image
        Get
            Return m_menuIcon
        End Get
        Set(ByVal value As System.Drawing.Image)
            m_menuIcon = value
            ' Hands the icon to the SkinManager as soon as it is set.
            mySkin.MenuItemIcon = m_menuIcon
        End Set
    End Property


    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Overloads Property Name() As System.String
        Get
            Return MyBase.Name
        End Get
        Set(ByVal Value As System.String)
            ' Assignments in design mode are dropped, and at run time the name is stored on the
            ' base item.
            If Not Me.DesignMode Then
                MyBase.Name = Value
            End If
        End Set
    End Property

    <System.ComponentModel.DefaultValue(SecurityTypes.None), System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible), System.ComponentModel.Browsable(True)> _
    Public Property SecurityType() As SecurityTypes
        Get
            Return m_securityType
        End Get

        Set(ByVal value As SecurityTypes)
            m_securityType = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        mySkin = New SkinManager(Me)
        ' OwnerDraw makes the framework call OnMeasureItem and OnDrawItem below instead of drawing
        ' the item itself.
        Me.OwnerDraw = True
    End Sub

    Public Sub New(ByVal mnuText As String, ByVal e As System.EventHandler)
        MyBase.New(mnuText, e)
        mySkin = New SkinManager(Me)
        Me.OwnerDraw = True
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If mySkin IsNot Nothing Then
                mySkin.Dispose()
                mySkin = Nothing
            End If
            ' The item disposes the image it was given, so the same Image should not be shared
            ' with items that still use it.
            If m_menuIcon IsNot Nothing Then
                m_menuIcon.Dispose()
                m_menuIcon = Nothing
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Overrides Sub OnMeasureItem(ByVal e As System.Windows.Forms.MeasureItemEventArgs)
        mySkin.MeasureMenuItem(e)
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        ' Re-synced on every draw in case m_menuIcon was set through the public field.
        mySkin.MenuItemIcon = m_menuIcon
        mySkin.DrawMenuItem(e)
    End Sub


End Class
