Imports System.ComponentModel
Imports System.Drawing.Drawing2D

''' <summary>
''' Tool bar that draws its buttons in its own colours and can be customized. ButtonsList is the
''' catalogue of every button the customize dialog offers; MIButtons are the buttons on the bar.
''' While the dialog is open, a button from its list can be dropped on the bar, and a bar button
''' dragged off the bar is removed.
''' </summary>
Public Class MIToolBar
    Inherits ToolBar

#Region "Declarations"
    Private m_buttonsList As New List(Of MIToolBarButton)
    Private m_parentControlDock As DockStyle = DockStyle.Top
    Private m_customizeModeEnabled As Boolean
    Private m_highlightBorderColor As Color = SystemColors.ControlDark
    Private m_gradientBorderFromColor As Color = SystemColors.ControlLight
    Private m_gradientBorderToColor As Color = SystemColors.ControlLightLight
    Private m_separatorColor As Color = SystemColors.ControlDark
    Protected selectedButtonBorderColor As Color = Color.Black
    Protected dropDownArrowColor As Color = Color.Black
    ''' <summary>
    ''' Set only while small icons are shown: the list that was on the bar before.
    ''' </summary>
    Private m_largeImageList As ImageList
    Private m_hoverButton As MIToolBarButton
    Private m_dragButton As ToolBarButton
    Private WithEvents m_customizeForm As CustomizeButtonsForm
    Friend WithEvents cmCustomize As ContextMenu
    Private WithEvents mnuCustomize As MenuItem
#End Region

#Region "Events"
    Public Event ButtonHover As ButtonHoverEventHandler
    Public Event ButtonDeleted As EventHandler
    Public Event ToolBarReset As EventHandler
    Public Event DockStyleChangedFromCustomize As DockStyleChangedFromCustomizeEventHandler
    Public Event VisibleChangedFromCustomize As VisibleChangedFromCustomizeEventHandler
    Public Event SizeChangedFromCustomize As SizeChangedFromCustomizeEventHandler
    Public Event TooltipEnableChangedFromCustomize As TooltipEnableChangedFromCustomizeEventHandler
#End Region

#Region "Ctors"
    Public Sub New()
        MyBase.New()
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.UserPaint _
            Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
        MyBase.Divider = False
        MyBase.Appearance = ToolBarAppearance.Flat
        ShowToolTips = True

        cmCustomize = New ContextMenu
        mnuCustomize = New MenuItem(Telbebex.Resources.Dictionary.GetResource("strCustomize"))
        cmCustomize.MenuItems.Add(mnuCustomize)
        CustomizeModeEnabled = True
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If m_customizeForm IsNot Nothing Then m_customizeForm.Close()
            cmCustomize.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Every button the customize dialog offers, whether it is on the bar or not.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property ButtonsList() As List(Of MIToolBarButton)
        Get
            Return m_buttonsList
        End Get
    End Property

    ''' <summary>
    ''' The buttons on the bar, in their order; adding a button shows it.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property MIButtons() As ToolBarButtonCollection
        Get
            Return Buttons
        End Get
    End Property

    ''' <summary>
    ''' Dock of the control that holds the bar, shown as the position in the customize dialog.
    ''' </summary>
    <Browsable(False)> _
    Public Property ParentControlDock() As DockStyle
        Get
            Return m_parentControlDock
        End Get
        Set(ByVal value As DockStyle)
            m_parentControlDock = value
        End Set
    End Property

    ''' <summary>
    ''' When True, a right click on the bar offers the customize menu.
    ''' </summary>
    <DefaultValue(True)> _
    Public Property CustomizeModeEnabled() As Boolean
        Get
            Return m_customizeModeEnabled
        End Get
        Set(ByVal value As Boolean)
            m_customizeModeEnabled = value
            If value Then
                ContextMenu = cmCustomize
            Else
                ContextMenu = Nothing
            End If
        End Set
    End Property

    Public Property HighlightBorderColor() As Color
        Get
            Return m_highlightBorderColor
        End Get
        Set(ByVal value As Color)
            m_highlightBorderColor = value
            Invalidate()
        End Set
    End Property

    Public Property GradientBorderFromColor() As Color
        Get
            Return m_gradientBorderFromColor
        End Get
        Set(ByVal value As Color)
            m_gradientBorderFromColor = value
            Invalidate()
        End Set
    End Property

    Public Property GradientBorderToColor() As Color
        Get
            Return m_gradientBorderToColor
        End Get
        Set(ByVal value As Color)
            m_gradientBorderToColor = value
            Invalidate()
        End Set
    End Property

    Public Property SeparatorColor() As Color
        Get
            Return m_separatorColor
        End Get
        Set(ByVal value As Color)
            m_separatorColor = value
            Invalidate()
        End Set
    End Property
#End Region

#Region "Customize"
    ''' <summary>
    ''' Opens the customize dialog without blocking the bar, so that buttons can be dragged
    ''' between the two. The dialog's changes are handed on as this bar's events.
    ''' </summary>
    Public Sub mnuCustomize_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuCustomize.Click
        If m_customizeForm IsNot Nothing Then
            m_customizeForm.Activate()
            Return
        End If
        m_customizeForm = New CustomizeButtonsForm(m_buttonsList, ImageList, m_parentControlDock)
        m_customizeForm.ToolBarVisible = Visible
        m_customizeForm.UseSmallIcons = m_largeImageList IsNot Nothing
        m_customizeForm.ShowToolTip = ShowToolTips
        m_customizeForm.Show(FindForm())
    End Sub

    Private Sub m_customizeForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles m_customizeForm.FormClosed
        m_customizeForm = Nothing
        AllowDrop = False
    End Sub

    Private Sub m_customizeForm_ButtonDragStarted(ByVal sender As Object, ByVal e As EventArgs) Handles m_customizeForm.ButtonDragStarted
        ' The drag from the dialog's list may end on the bar.
        AllowDrop = True
    End Sub

    Private Sub m_customizeForm_DockStyleChangedFromCustomize(ByVal sender As Object, ByVal e As MIDockStyleEventArgs) Handles m_customizeForm.DockStyleChangedFromCustomize
        RaiseEvent DockStyleChangedFromCustomize(Me, e)
    End Sub

    Private Sub m_customizeForm_VisibleChangedFromCustomize(ByVal sender As Object, ByVal e As MIVisibleChangedEventArgs) Handles m_customizeForm.VisibleChangedFromCustomize
        RaiseEvent VisibleChangedFromCustomize(Me, e)
    End Sub

    ''' <summary>
    ''' Small icons are 16 px. The images are copied into a new list, because resizing a list
    ''' drops its images; the large list is put back when small icons are turned off.
    ''' </summary>
    Private Sub m_customizeForm_SizeChangedFromCustomize(ByVal sender As Object, ByVal e As MIToolBarSizeEventArgs) Handles m_customizeForm.SizeChangedFromCustomize
        If e.SmallIcons AndAlso m_largeImageList Is Nothing AndAlso ImageList IsNot Nothing Then
            m_largeImageList = ImageList
            Dim smallList As New ImageList
            smallList.ColorDepth = m_largeImageList.ColorDepth
            smallList.ImageSize = New Size(16, 16)
            For Each img As Image In m_largeImageList.Images
                smallList.Images.Add(img)
            Next
            ImageList = smallList
        ElseIf Not e.SmallIcons AndAlso m_largeImageList IsNot Nothing Then
            ImageList = m_largeImageList
            m_largeImageList = Nothing
        End If
        RaiseEvent SizeChangedFromCustomize(Me, e)
    End Sub

    Private Sub m_customizeForm_TooltipEnableChangedFromCustomize(ByVal sender As Object, ByVal e As MITooltipEnabledChangedEventArgs) Handles m_customizeForm.TooltipEnableChangedFromCustomize
        ShowToolTips = e.Enabled
        RaiseEvent TooltipEnableChangedFromCustomize(Me, e)
    End Sub

    ''' <summary>
    ''' Reset puts back the catalogue's default buttons, in catalogue order.
    ''' </summary>
    Private Sub m_customizeForm_ResetButtonClickedFromCustomize(ByVal sender As Object, ByVal e As EventArgs) Handles m_customizeForm.ResetButtonClickedFromCustomize
        Buttons.Clear()
        For Each btn As MIToolBarButton In m_buttonsList
            If btn.IsDefault Then Buttons.Add(btn)
        Next
        RaiseEvent ToolBarReset(Me, e)
    End Sub

    Protected Overrides Sub OnDragOver(ByVal drgevent As DragEventArgs)
        If drgevent.Data.GetDataPresent(GetType(MIToolBarButton)) Then
            drgevent.Effect = DragDropEffects.Move
        End If
        MyBase.OnDragOver(drgevent)
    End Sub

    ''' <summary>
    ''' A button dropped from the customize dialog goes before the button under the pointer, or
    ''' at the end. A button already on the bar, or one of the same name, is not added twice.
    ''' </summary>
    Protected Overrides Sub OnDragDrop(ByVal drgevent As DragEventArgs)
        Dim btn As MIToolBarButton = TryCast(drgevent.Data.GetData(GetType(MIToolBarButton)), MIToolBarButton)
        If btn IsNot Nothing AndAlso Not Buttons.Contains(btn) AndAlso Not Buttons.ContainsKey(btn.Name) Then
            Dim target As ToolBarButton = ButtonAt(PointToClient(New Point(drgevent.X, drgevent.Y)))
            If target Is Nothing Then
                Buttons.Add(btn)
            Else
                Buttons.Insert(Buttons.IndexOf(target), btn)
            End If
        End If
        MyBase.OnDragDrop(drgevent)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        ' While the customize dialog is open, a button pressed here and released off the bar is
        ' removed.
        If m_customizeForm IsNot Nothing AndAlso e.Button = MouseButtons.Left Then
            m_dragButton = ButtonAt(e.Location)
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        If m_dragButton IsNot Nothing AndAlso Not ClientRectangle.Contains(e.Location) Then
            Buttons.Remove(m_dragButton)
            RaiseEvent ButtonDeleted(Me, EventArgs.Empty)
        End If
        m_dragButton = Nothing
    End Sub
#End Region

#Region "Hover and painting"
    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        SetHoverButton(TryCast(ButtonAt(e.Location), MIToolBarButton))
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        MyBase.OnMouseLeave(e)
        SetHoverButton(Nothing)
    End Sub

    ''' <summary>
    ''' ButtonHover is raised once per change of the button under the pointer.
    ''' </summary>
    Private Sub SetHoverButton(ByVal btn As MIToolBarButton)
        If btn IsNot m_hoverButton Then
            m_hoverButton = btn
            Invalidate()
            RaiseEvent ButtonHover(Me, New MIToolBarHoverEventArgs(btn))
        End If
    End Sub

    Private Function ButtonAt(ByVal pt As Point) As ToolBarButton
        For Each tbb As ToolBarButton In Buttons
            If tbb.Visible AndAlso tbb.Rectangle.Contains(pt) Then Return tbb
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Drawn as MIFileDialogToolBar draws with a skin, in this bar's colours: the hovered or
    ''' pushed button gets the gradient and a frame, the frame of a pushed or pressed one in the
    ''' selected colour. The background is the control's own.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim pt As Point = PointToClient(Control.MousePosition)
        Dim blnLeftButton As Boolean = Control.MouseButtons = MouseButtons.Left
        For Each tbb As ToolBarButton In Buttons
            Dim rc As Rectangle = tbb.Rectangle
            If Not tbb.Visible OrElse Not e.ClipRectangle.IntersectsWith(rc) Then Continue For
            If tbb.Style = ToolBarButtonStyle.Separator Then
                Using pen As New Pen(m_separatorColor)
                    g.DrawLine(pen, rc.X + (rc.Width - 1) \ 2, rc.Y + 1, rc.X + (rc.Width - 1) \ 2, rc.Bottom - 3)
                End Using
                Continue For
            End If
            Dim blnPushed As Boolean = tbb.Style = ToolBarButtonStyle.ToggleButton AndAlso tbb.Pushed
            Dim blnHighLight As Boolean = tbb.Enabled AndAlso rc.Contains(pt)
            If blnHighLight OrElse blnPushed Then
                Using brush As New LinearGradientBrush(rc, m_gradientBorderFromColor, m_gradientBorderToColor, LinearGradientMode.Vertical)
                    g.FillRectangle(brush, rc)
                End Using
                Using pen As New Pen(If(blnPushed OrElse blnLeftButton, selectedButtonBorderColor, m_highlightBorderColor))
                    g.DrawRectangle(pen, rc.X, rc.Y, rc.Width - 1, rc.Height - 1)
                End Using
            End If

            ' w is the width left for the image and caption beside the 15 px arrow area.
            Dim w As Integer = rc.Width
            If tbb.Style = ToolBarButtonStyle.DropDownButton AndAlso DropDownArrows Then
                w -= 15
                Dim ax As Integer = rc.Right - 11
                Dim ay As Integer = rc.Y + (rc.Height - 4) \ 2
                Using brush As New SolidBrush(dropDownArrowColor)
                    g.FillPolygon(brush, New Point() {New Point(ax, ay), New Point(ax + 7, ay), New Point(ax + 3, ay + 4)})
                End Using
            End If

            Dim ix As Integer = rc.X + (w - ImageSize.Width) \ 2
            Dim iy As Integer = rc.Y + (rc.Height - ImageSize.Height) \ 2
            If tbb.Text <> String.Empty Then
                Dim textRect As Rectangle
                If TextAlign = ToolBarTextAlign.Right Then
                    ix = rc.X + 3
                    textRect = New Rectangle(ix + ImageSize.Width + 2, rc.Y, w - ImageSize.Width - 5, rc.Height)
                Else
                    iy = rc.Y + 3
                    textRect = New Rectangle(rc.X, iy + ImageSize.Height, w, rc.Bottom - iy - ImageSize.Height)
                End If
                Using sf As New StringFormat, brush As New SolidBrush(If(tbb.Enabled, ForeColor, SystemColors.GrayText))
                    sf.Alignment = StringAlignment.Center
                    sf.LineAlignment = StringAlignment.Center
                    g.DrawString(tbb.Text, Font, brush, textRect, sf)
                End Using
            End If
            If ImageList IsNot Nothing AndAlso tbb.ImageIndex >= 0 AndAlso tbb.ImageIndex < ImageList.Images.Count Then
                If tbb.Enabled Then
                    ImageList.Draw(g, ix, iy, tbb.ImageIndex)
                Else
                    ControlPaint.DrawImageDisabled(g, ImageList.Images(tbb.ImageIndex), ix, iy, Color.Transparent)
                End If
            End If
        Next
        MyBase.OnPaint(e)
    End Sub
#End Region
End Class
