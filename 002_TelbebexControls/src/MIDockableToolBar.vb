' Hosts a skinned toolbar that fills the docking container and keeps the host's height in step
' with the toolbar and its dock state. Clicks, hovers and customize-menu changes from the inner
' toolbar are raised again on this control with the same sender and arguments, so callers
' subscribe here. Customize actions that change the button set, size or dock run the size-adjust
' handler, which recomputes height and repaints the side borders.
Imports Telbebex.Common
Imports System.ComponentModel

Public Class MIDockableToolBar
    Inherits MIDockingControl

#Region " My variables "


    ''' <summary>
    ''' Declared WithEvents so every "Handles myToolBar" handler below is wired; it is assigned
    ''' once, in the constructor.
    ''' </summary>
    Private WithEvents myToolBar As MISkinnedToolBar
#End Region
    Public Sub New()
        ' Must run first, because ilToolbar and DockingContainer have to exist before the toolbar
        ' is attached to them.
        Me.InitializeComponent()
        Me.myToolBar = New MISkinnedToolBar
        Me.myToolBar.ImageList = Me.ilToolbar
        Me.myToolBar.Dock = Windows.Forms.DockStyle.Fill
        Me.DockingContainer.Controls.Add(Me.myToolBar)
    End Sub
    Public ReadOnly Property AllButtons() As List(Of MIToolBarButton)

        Get
            ' Returns the inner toolbar's ButtonsList itself, and AddButton searches this list for
            ' the button to copy.
            Return myToolBar.ButtonsList
        End Get

    End Property

#Region " Properties "

    Public Property ImageList() As ImageList
        Get
            Return Me.myToolBar.ImageList
        End Get
        Set(ByVal value As ImageList)
            Me.myToolBar.ImageList = value
            ' Only a docked bar resizes to the image height plus 8 pixels of padding (16-pixel
            ' images give a DockSize of 24); a floating bar keeps its size.
            If Not Dock = DockStyle.None Then
                Me.DockSize = value.ImageSize.Height + 8
            End If
        End Set
    End Property

    Overrides Public Property BackgroundImage() As Image
        Get
            Return Me.ContainerBackgroundImage
        End Get
        Set(ByVal value As Image)
            ' The container copy is cast to Bitmap, so the image assigned must be a Bitmap.
            Me.ContainerBackgroundImage = CType(value, Bitmap)
            Me.myToolBar.BackgroundImage = value
        End Set
    End Property

    Public ReadOnly Property ToolBar() As MIToolBar
        Get
            Return Me.myToolBar
        End Get
    End Property
#End Region

    Private Sub DockableToolBar_AdjustSize() Handles Me.AdjustSize
        ' A floating bar adds the header and both borders on each side: toolbar 30, header 20,
        ' border 2, inner border 1 gives 30+20+4+2 = 56. A docked bar is exactly the toolbar's
        ' height.
        If Me.Dock = DockStyle.None Then
            Me.Height = Me.myToolBar.Height + Me.HeaderHeight + (Me.BorderWidth * 2) + _
             (Me.InnerBorderWidth * 2)
        Else
            Me.Height = Me.myToolBar.Height
        End If
        ' Repaints only the left and right border strips, each BorderWidth+InnerBorderWidth wide
        ' and full height, without child controls.
        Me.Invalidate(New Rectangle(0, 0, Me.BorderWidth + Me.InnerBorderWidth, Me.Height), False)
        Me.Invalidate(New Rectangle(Me.Width - (Me.BorderWidth + Me.InnerBorderWidth), _
          0, Me.BorderWidth + Me.InnerBorderWidth, Me.Height), False)
    End Sub
    Private Sub MIDockableToolBar_DockChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DockChanged
        Me.myToolBar.ParentControlDock = Me.Dock
    End Sub

    Private Sub MIDockableToolBar_OptionsButtonClick() Handles Me.OptionsButtonClick
        ' Opens the customize menu just under the options button, aligned to its left edge, in
        ' this control's coordinates.
        Me.myToolBar.cmCustomize.Show(Me, New System.Drawing.Point(Me.pbOptionsButton.Left, _
        Me.pbOptionsButton.Bottom))
    End Sub

#Region " My Events "
    Public Event ButtonHover As ButtonHoverEventHandler
    Public Event ButtonClick As ButtonClickEventHandler
    Public Event SizeChangedFromCustomize As SizeChangedFromCustomizeEventHandler
    Public Event VisibleChangedFromCustomize As VisibleChangedFromCustomizeEventHandler
    Public Event ToolTipEnableChangedFromCustomize As TooltipEnableChangedFromCustomizeEventHandler
    Public Event ToolBarReset As EventHandler
#End Region
    Private Sub myToolBar_ButtonClick(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs) _
       Handles myToolBar.ButtonClick
        RaiseEvent ButtonClick(sender, e)
    End Sub
    Private Sub myToolbar_ButtonHover(ByVal sender As Object, ByVal e As MIToolBarHoverEventArgs) Handles myToolBar.ButtonHover
        RaiseEvent ButtonHover(sender, e)
    End Sub

    Private Sub myToolbar_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles myToolBar.DragDrop
        DockableToolBar_AdjustSize()
    End Sub

    ''' <summary>
    ''' ButtonDeleted and ToolBarReset both end up as this control's ToolBarReset, so subscribers
    ''' cannot tell which one occurred.
    ''' </summary>
    Private Sub myToolBar_ButtonCollectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles myToolBar.ButtonDeleted, myToolBar.ToolBarReset
        DockableToolBar_AdjustSize()
        RaiseEvent ToolBarReset(sender, e)
    End Sub

    Private Sub myToolBar_DockStyleChangedFromCustomize(ByVal sender As Object, ByVal e As MIDockStyleEventArgs) Handles myToolBar.DockStyleChangedFromCustomize
        Me.Dock = e.Dock
        ' The size is reset after the dock change; the adjust call then overwrites Height, so only
        ' the width of DefaultFloatingSize remains.
        Me.Size = DefaultFloatingSize
        DockableToolBar_AdjustSize()
    End Sub

    Private Sub myToolBar_VisibleChangedFromCustomize(ByVal sender As Object, ByVal e As MIVisibleChangedEventArgs) Handles myToolBar.VisibleChangedFromCustomize
        RaiseEvent VisibleChangedFromCustomize(sender, e)
    End Sub

    Private Sub myToolBar_ToolBarSizeChangedFromCustomize(ByVal sender As Object, ByVal e As MIToolBarSizeEventArgs) Handles myToolBar.SizeChangedFromCustomize
        ' Raised before DockSize changes, so handlers still see the old dock size.
        RaiseEvent SizeChangedFromCustomize(sender, e)
        Me.DockSize = myToolBar.ImageSize.Height + 8
        DockableToolBar_AdjustSize()
    End Sub

    Private Sub myToolBar_TooltipEnableChangedFromCustomize(ByVal sender As Object, ByVal e As MITooltipEnabledChangedEventArgs) Handles myToolBar.TooltipEnableChangedFromCustomize
        RaiseEvent ToolTipEnableChangedFromCustomize(sender, e)
    End Sub

    ''' <summary>
    ''' Copies the first button whose Name matches into a new button on MIButtons; an unknown name
    ''' adds nothing. The copy shares the same MITag object.
    ''' </summary>
    Public Sub AddButton(ByVal btnName As String)
        For Each item As MIToolBarButton In Me.AllButtons()
            If item.Name = btnName Then
                Dim btn As New MIToolBarButton
                btn.MITag = item.MITag
                btn.Name = item.Name
                btn.CategoryName = item.CategoryName
                btn.DisplayText = item.DisplayText
                btn.ToolTipText = item.ToolTipText
                btn.StatusText = item.StatusText
                btn.ImageIndex = item.ImageIndex
                btn.Identifier = item.Identifier
                If TypeOf (item.MITag) Is MenuItem Then
                    ' For menu-backed buttons, Tag records the menu item's Visible flag at the
                    ' time of copying.
                    btn.Tag = DirectCast(item.MITag, MenuItem).Visible
                End If
                Me.myToolBar.MIButtons.Add(btn)
                Exit For
            End If

        Next
    End Sub

    Public Delegate Sub ButtonHoverEventHandler(ByVal sender As Object, ByVal e As MIToolBarHoverEventArgs)
    Public Delegate Sub ButtonClickEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
    Public Sub ShowCustomizeForm()

        ' Runs the toolbar's customize-menu handler directly, with a new placeholder sender and
        ' empty arguments.
        myToolBar.mnuCustomize_Click(New Object, EventArgs.Empty)
    End Sub

End Class
