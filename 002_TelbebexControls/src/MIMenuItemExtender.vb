''' <summary>
''' A design-time extender provider that adds MenuName and MenuType properties to every MenuItem on
''' a form, including MIMenuItem and MIMenuTopItem. The designer finds the pair through the
''' ProvideProperty attributes and the Get/Set method naming, and CanExtend limits it to MenuItem
''' instances. Values live in two Hashtables keyed by the MenuItem reference. Each Get adds an entry
''' holding Nothing the first time an item is asked for, and each Set replaces any earlier entry.
''' Entries are removed only to be replaced, so they stay as long as this component lives.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.ContextMenu)), _
System.ComponentModel.Description("Telbebex MenuItem Extender"), _
System.ComponentModel.ProvideProperty("MenuName", GetType(System.Windows.Forms.MenuItem)), _
System.ComponentModel.ProvideProperty("MenuType", GetType(System.Windows.Forms.MenuItem))> _
Public Class MIMenuItemExtender
    Inherits System.ComponentModel.Component
    Implements System.ComponentModel.IExtenderProvider

    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Keyed by MenuItem reference; Types works the same way for MenuType.
    ''' </summary>
    Private Names As New System.Collections.Hashtable
    Private Types As New System.Collections.Hashtable

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Chains to the parameterless constructor, then registers with the container so that
        ' disposing the container also disposes this component.
        Me.New()

        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If (disposing AndAlso Not (components) Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    ''' <summary>
    ''' Any MenuItem or subclass is accepted, and every other type is refused.
    ''' </summary>
    Public Function CanExtend(ByVal extendee As Object) As Boolean Implements System.ComponentModel.IExtenderProvider.CanExtend
        If TypeOf extendee Is System.Windows.Forms.MenuItem Then
            Return True
        Else
            Return False
        End If
    End Function

    <System.ComponentModel.DefaultValue(GetType(Object), Nothing), _
    System.ComponentModel.Description("User defined data for MenuName associated with the MenuItem."), _
    System.ComponentModel.Category("Telbebex"), _
    System.ComponentModel.TypeConverter(GetType(System.ComponentModel.StringConverter)), _
    System.ComponentModel.ExtenderProvidedProperty()> _
    Public Function GetMenuName(ByVal target As System.Windows.Forms.MenuItem) As Object
        If Names.Contains(target) Then
            Return Names(target)
        Else
            ' Storing Nothing makes Contains true on later calls, so the item gets an entry even
            ' if no value is ever set.
            Names.Add(target, Nothing)
            Return Nothing
        End If
    End Function

    Public Sub SetMenuName(ByVal target As System.Windows.Forms.MenuItem, ByVal value As Object)
        If Names.Contains(target) Then
            ' Remove then Add, because Hashtable.Add throws when the key is already present.
            Names.Remove(target)
        End If

        Names.Add(target, value)
    End Sub

    <System.ComponentModel.DefaultValue(GetType(Object), Nothing), _
    System.ComponentModel.Description("User defined data for MenuType associated with the MenuItem."), _
    System.ComponentModel.Category("Telbebex"), _
    System.ComponentModel.TypeConverter(GetType(System.ComponentModel.StringConverter)), _
    System.ComponentModel.ExtenderProvidedProperty()> _
    Public Function GetMenuType(ByVal target As System.Windows.Forms.MenuItem) As Object
        If Types.Contains(target) Then
            Return Types(target)
        Else
            Types.Add(target, Nothing)
            Return Nothing
        End If
    End Function

    Public Sub SetMenuType(ByVal target As System.Windows.Forms.MenuItem, ByVal value As Object)
        ' Same remove-then-add replacement as SetMenuName.
        If Types.Contains(target) Then
            Types.Remove(target)
        End If

        Types.Add(target, value)
    End Sub
End Class
