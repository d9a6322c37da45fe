' Hosts content in a panel that can float with a drawn frame, header, close and options buttons,
' or dock to any edge of its parent. Each gesture follows the same order: a mouse down on the
' header or handle strip records the grab point and enters a drag mode, each mouse move moves or
' re-docks the control, and mouse up commits the final Dock value. The private mode field is the
' state shared by every path: painting, child layout, cursor choice and the mouse-up commit all
' branch on it. A separate resize mode lets a floating control be widened or narrowed by dragging
' its side borders. InitializeComponent supplies the DockingContainer and the two button picture
' boxes, which the constructor then adds as children.
<System.ComponentModel.Description("Telbebex Dockable Control"), System.Drawing.ToolboxBitmapAttribute(GetType(System.Windows.Forms.ToolStrip))> _
Partial Public Class MIDockingControl
    Inherits Panel

#Region "Constants"
    ''' <summary>
    ''' While floating, a pointer this many pixels or fewer from a parent edge switches the control
    ''' into that edge's move mode (see GetCurrentDockMode).
    ''' </summary>
    Private Const DefaultDockFromPixels As Integer = 44
    ''' <summary>
    ''' A docked or moving control becomes floating again only when the pointer is more than this
    ''' many pixels from all four parent edges. Because it is larger than the dock threshold, the 44
    ''' to 70 pixel band keeps whatever mode is current, so the control does not flip back and forth
    ''' at an edge.
    ''' </summary>
    Private Const DefaultUndockFromPixels As Integer = 70
    Private Const DefaultHeaderHeight As Integer = 15
    Private Const DefaultBorderWidth As Integer = 2
    Private Const DefaultInnerBorderWidth As Integer = 1
    ''' <summary>
    ''' Thickness of the docked control: its height when docked top or bottom, its width when docked
    ''' left or right.
    ''' </summary>
    Private Const DefaultDockSize As Integer = 40
    ''' <summary>
    ''' A resize drag applies nothing until the pointer has moved more than this many pixels from
    ''' the grab point.
    ''' </summary>
    Private Const DefaultResizeStep As Integer = 40
    Private Const DefaultMinSize As Integer = 200
#End Region

#Region "Data Members"
    ''' <summary>
    ''' Central state. OnPaint, the container Paint handler, SetContainerSize, SetMouseCursor and
    ''' SetDockingOnMouseUp all branch on it. The *Move values mean a handle drag is in progress,
    ''' and Floating means a header drag is in progress.
    ''' </summary>
    Private mode As DockingMode
    ''' <summary>
    ''' Set by SetResizeOnMouseDown when a side border is grabbed and cleared on mouse up.
    ''' OnMouseMove calls ResizeMe only while it is not None.
    ''' </summary>
    Private rmode As ResizeMode
    ''' <summary>
    ''' Cursor restored when the pointer is outside every hot zone. It is captured on mouse down and
    ''' reset to the arrow on mouse up.
    ''' </summary>
    Private currentCursor As Cursor = Cursors.Default

    ''' <summary>
    ''' Grab point in local coordinates of the control that raised the mouse down. Dragging and
    ''' resizing compute their offsets against it.
    ''' </summary>
    Private mouseDownLocation As Point

    Private m_dockFromPixels As Integer
    Private m_undockFromPixels As Integer
    Private m_borderWidth As Integer
    Private m_borderColor As Color
    Private m_innerBorderColor As Color
    Private m_innerBorderWidth As Integer
    Private m_headerHeight As Integer
    Private m_headerBackColor As Color

    ''' <summary>
    ''' Size restored when the control undocks or changes parent. ResizeMe writes the current size
    ''' back here, so a resized floating width survives a dock and undock cycle.
    ''' </summary>
    Private m_defaultFloatingSize As Size

    Private m_handleImage As Bitmap
    ''' <summary>
    ''' Rotated copy of the handle image, used when docked left or right. Its Height is the grab
    ''' strip at the top of the container.
    ''' </summary>
    Private m_handleImageVertical As Bitmap

    Private m_containerBackgroundColor As Color
    Private m_containerBackgroundGradientFromColor As Color
    Private m_containerBackgroundGradientToColor As Color
    Private m_containerBackgroundImage As Bitmap
    ''' <summary>
    ''' Rotated copy of the container background, shown while docked left or right.
    ''' </summary>
    Private m_containerBackgroundImageVerticale As Bitmap

    Private m_closeButtonImage As Bitmap
    Private m_closeButtonHoverImage As Bitmap
    Private m_optionsButtonImage As Bitmap
    Private m_optionsButtonHoverImage As Bitmap

    Private m_dockSize As Integer
    Private m_resizeStep As Integer
    Private m_minSize As Integer

    ''' <summary>
    ''' Raised when the parent changes, on every floating drag step, and on mouse moves while mode
    ''' is None.
    ''' </summary>
    Public Event AdjustSize()
    Public Event CloseButtonClick()
    Public Event OptionsButtonClick()
#End Region

#Region "Dockable Control Properties"
    ''' <summary>
    ''' Read on each mouse move by GetCurrentDockMode. There is no validation, so a value at or
    ''' above UndockFromPixels removes the hysteresis band.
    ''' </summary>
    Public Property DockFromPixels() As Integer
        Get
            Return m_dockFromPixels
        End Get
        Set(ByVal Value As Integer)
            m_dockFromPixels = Value
        End Set
    End Property

    Public Property UndockFromPixels() As Integer
        Get
            Return m_undockFromPixels
        End Get
        Set(ByVal Value As Integer)
            m_undockFromPixels = Value
        End Set
    End Property

    ''' <summary>
    ''' The floating layout insets the container by this width, so the container is re-laid out
    ''' before the repaint.
    ''' </summary>
    Public Property BorderWidth() As Integer
        Get
            Return m_borderWidth
        End Get
        Set(ByVal Value As Integer)
            m_borderWidth = Value
            SetContainerSize()
            Invalidate()
        End Set
    End Property

    Public Property BorderColor() As Color
        Get
            Return m_borderColor
        End Get
        Set(ByVal Value As Color)
            m_borderColor = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The floating container is inset by this width as well, so it is re-laid out the same way as
    ''' BorderWidth.
    ''' </summary>
    Public Property InnerBorderWidth() As Integer
        Get
            Return m_innerBorderWidth
        End Get
        Set(ByVal value As Integer)
            m_innerBorderWidth = value
            SetContainerSize()
            Invalidate()
        End Set
    End Property

    Public Property InnerBorderColor() As Color
        Get
            Return m_innerBorderColor
        End Get
        Set(ByVal value As Color)
            m_innerBorderColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The floating container starts below the header, so changing the header height moves and
    ''' shrinks the container.
    ''' </summary>
    Public Property HeaderHeight() As Integer
        Get
            Return m_headerHeight
        End Get
        Set(ByVal Value As Integer)
            m_headerHeight = Value
            SetContainerSize()
            Invalidate()
        End Set
    End Property

    Public Property HeaderBackColor() As Color
        Get
            Return m_headerBackColor
        End Get
        Set(ByVal Value As Color)
            m_headerBackColor = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The setter also resizes the control at once. If the control is docked, OnResize then forces
    ''' the docked dimension back to the dock size.
    ''' </summary>
    Public Property DefaultFloatingSize() As Size
        Get
            Return m_defaultFloatingSize
        End Get
        Set(ByVal Value As Size)
            m_defaultFloatingSize = Value
            Size = m_defaultFloatingSize
        End Set
    End Property


    ''' <summary>
    ''' Assigning Nothing falls back to the embedded HandleImage.png, so after this setter the
    ''' handle image is never Nothing. The rotated copy is rebuilt on every assignment so both
    ''' orientations match.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property HandleImage() As Bitmap
        Get
            Return m_handleImage
        End Get
        Set(ByVal Value As Bitmap)
            If Value IsNot Nothing Then
                m_handleImage = Value
                m_handleImageVertical = New Bitmap(m_handleImage)
                m_handleImageVertical.RotateFlip(RotateFlipType.Rotate90FlipNone)
            Else
                m_handleImage = New Bitmap(GetType(MIDockingControl), "HandleImage.png")
                m_handleImageVertical = New Bitmap(m_handleImage)
                m_handleImageVertical.RotateFlip(RotateFlipType.Rotate90FlipNone)
            End If
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Overwrites both gradient ends with this colour, which makes the painted gradient a flat
    ''' fill. Set the gradient colours after this property if a gradient is wanted.
    ''' </summary>
    Public Property ContainerBackgroundColor() As Color
        Get
            Return m_containerBackgroundColor
        End Get
        Set(ByVal Value As Color)
            m_containerBackgroundColor = Value
            m_containerBackgroundGradientToColor = Value
            m_containerBackgroundGradientFromColor = Value
            Invalidate()
        End Set
    End Property

    Public Property ContainerBackgroundGradientFromColor() As Color
        Get
            Return m_containerBackgroundGradientFromColor
        End Get
        Set(ByVal Value As Color)
            m_containerBackgroundGradientFromColor = Value
            Invalidate()
        End Set
    End Property

    Public Property ContainerBackgroundGradientToColor() As Color
        Get
            Return m_containerBackgroundGradientToColor
        End Get
        Set(ByVal Value As Color)
            m_containerBackgroundGradientToColor = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' A non-Nothing image replaces the gradient. The container's tiled BackgroundImage is used
    ''' instead, and the Paint handler skips the gradient fill.
    ''' </summary>
    Public Property ContainerBackgroundImage() As Bitmap
        Get
            Return m_containerBackgroundImage
        End Get
        Set(ByVal Value As Bitmap)
            m_containerBackgroundImage = Value
            If m_containerBackgroundImage IsNot Nothing Then
                m_containerBackgroundImageVerticale = New Bitmap(m_containerBackgroundImage)
                m_containerBackgroundImageVerticale.RotateFlip(RotateFlipType.Rotate90FlipNone)
                DockingContainer.BackgroundImageLayout = ImageLayout.Tile

                ' Horizontal layouts (top, bottom, floating, idle) take the image as given. Left
                ' and right layouts take the rotated copy.
                Select Case mode
                    Case DockingMode.TopMove, DockingMode.BottomMove, DockingMode.Top, DockingMode.Bottom, DockingMode.Floating, DockingMode.None
                        DockingContainer.BackgroundImage = m_containerBackgroundImage
                    Case Else
                        DockingContainer.BackgroundImage = m_containerBackgroundImageVerticale
                End Select
            Else
                DockingContainer.BackgroundImage = Nothing
            End If
            Invalidate()
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible) _
    , System.ComponentModel.Browsable(True)> _
    Public Property CloseButtonImage() As Bitmap
        Get
            Return m_closeButtonImage
        End Get
        Set(ByVal Value As Bitmap)
            m_closeButtonImage = Value
            Invalidate()
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property CloseButtonHoverImage() As Bitmap
        Get
            Return m_closeButtonHoverImage
        End Get
        Set(ByVal Value As Bitmap)
            m_closeButtonHoverImage = Value
            Invalidate()
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property OptionsButtonImage() As Bitmap
        Get
            Return m_optionsButtonImage
        End Get
        Set(ByVal Value As Bitmap)
            m_optionsButtonImage = Value
            Invalidate()
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property OptionsButtonHoverImage() As Bitmap
        Get
            Return m_optionsButtonHoverImage
        End Get
        Set(ByVal Value As Bitmap)
            m_optionsButtonHoverImage = Value
            Invalidate()
        End Set
    End Property


    ''' <summary>
    ''' Height is assigned directly. When docked left or right, OnResize applies the dock size to
    ''' Width whenever a resize occurs.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property DockSize() As Integer
        Get
            Return m_dockSize
        End Get
        Set(ByVal Value As Integer)
            m_dockSize = Value
            Height = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Made browsable so the caption can be set in the designer. OnPaint draws it in the header
    ''' while the control is not docked.
    ''' </summary>
    <System.ComponentModel.Browsable(True)> _
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ResizeStep() As Integer
        Get
            Return m_resizeStep
        End Get
        Set(ByVal Value As Integer)
            m_resizeStep = Value
        End Set
    End Property

    ''' <summary>
    ''' The control is widened at once if it is narrower than the new minimum. ResizeMe refuses any
    ''' step that would go below it.
    ''' </summary>
    Public Property MinSize() As Integer
        Get
            Return m_minSize
        End Get
        Set(ByVal Value As Integer)
            m_minSize = Value
            If Width < Value Then
                Width = Value
            End If
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Turns on user painting with double buffering before building the children.
    ''' InitializeComponent has to run first because the button boxes and DockingContainer are used
    ''' below.
    ''' </summary>
    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or _
                 ControlStyles.UserPaint Or _
                 ControlStyles.OptimizedDoubleBuffer, True)
        InitializeComponent()

        m_dockFromPixels = DefaultDockFromPixels
        m_undockFromPixels = DefaultUndockFromPixels
        m_borderColor = Color.FromArgb(&HFF, &H6D, &H6D, &H6D)
        m_innerBorderColor = Color.FromArgb(&HFF, &HDB, &HD8, &HD1)
        m_headerBackColor = SystemColors.AppWorkspace
        m_containerBackgroundGradientFromColor = Color.FromArgb(&HFF, &HF5, &HF4, &HF2)
        m_containerBackgroundGradientToColor = Color.FromArgb(&HFF, &HD5, &HD2, &HCA)
        ForeColor = SystemColors.ActiveCaptionText
        m_containerBackgroundColor = New Color
        m_headerHeight = DefaultHeaderHeight
        m_borderWidth = DefaultBorderWidth
        m_innerBorderWidth = DefaultInnerBorderWidth
        ' Goes through the property, so the control is also sized to 200 by 60 here.
        DefaultFloatingSize = New Size(DefaultMinSize, 60)
        m_dockSize = DefaultDockSize
        m_resizeStep = DefaultResizeStep
        m_minSize = DefaultMinSize

        m_handleImage = New Bitmap(GetType(MIDockingControl), "HandleImage.png")
        m_handleImageVertical = New Bitmap(m_handleImage)
        m_handleImageVertical.RotateFlip(RotateFlipType.Rotate90FlipNone)

        m_closeButtonImage = New Bitmap(GetType(MIDockingControl), "CloseButton.png")
        m_closeButtonHoverImage = New Bitmap(GetType(MIDockingControl), "CloseButtonHover.png")
        m_optionsButtonImage = New Bitmap(GetType(MIDockingControl), "OptionsButton.png")
        m_optionsButtonHoverImage = New Bitmap(GetType(MIDockingControl), "OptionsButtonHover.png")
        pbCloseButton.Image = m_closeButtonImage
        pbCloseButton.Size = m_closeButtonImage.Size
        ' The close button is right-aligned inside both borders with a 2 pixel gap. With width
        ' 200, border 2 and inner border 1, a button w pixels wide gets Left = 195 - w.
        pbCloseButton.Left = Width - m_borderWidth - m_innerBorderWidth - pbCloseButton.Width - 2
        pbCloseButton.Top = Me.Top + m_borderWidth + m_innerBorderWidth + 3
        pbOptionsButton.Image = m_optionsButtonImage
        pbOptionsButton.Size = m_optionsButtonImage.Size
        ' The options button sits left of the close button with a 4 pixel margin, leaving a 2
        ' pixel gap between the two buttons.
        pbOptionsButton.Left = Width - m_borderWidth - m_innerBorderWidth - pbCloseButton.Width - pbOptionsButton.Width - 4
        pbOptionsButton.Top = Me.Top + m_borderWidth + m_innerBorderWidth + 3

        ' Starts undocked and idle, so SetContainerSize and OnPaint use the framed floating
        ' layout.
        mode = DockingMode.None

        Controls.Add(DockingContainer)
        Controls.Add(pbCloseButton)
        Controls.Add(pbOptionsButton)

    End Sub

#Region "Event Handlers"
    ''' <summary>
    ''' When docked, the container covers the whole control, so the handle strip is only reachable
    ''' through the container's events. A container click while floating (mode None) does not start
    ''' a move, because the header belongs to the control itself.
    ''' </summary>
    Private Sub DockingContainer_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles DockingContainer.MouseDown
        If mode <> DockingMode.None Then
            SetDockingOnMouseDown(e)
        End If
        ' Passing False lets SetMouseCursor evaluate the docked handle zones, which expect the
        ' container's coordinates.
        SetMouseCursor(e, False)
        currentCursor = Cursor.Current
    End Sub

    Private Sub DockingContainer_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles DockingContainer.MouseMove
        MouseMoveBehavior(e, False)
        SetMouseCursor(e, False)
    End Sub

    Private Sub DockingContainer_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles DockingContainer.MouseUp
        ' Commits the drag in the same way as OnMouseUp on the control itself.
        SetDockingOnMouseUp()
        Cursor.Current = Cursors.Arrow
        currentCursor = Cursor.Current
    End Sub

    ''' <summary>
    ''' Paints the container background and, when docked or moving, the handle image. The brush is
    ''' created only in the gradient branches and disposed once at the end.
    ''' </summary>
    Private Sub DockingContainer_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles DockingContainer.Paint
        Dim brush As Brush = Nothing

        Select Case mode
            ' Horizontal strip: the gradient runs top to bottom and the handle is stretched down
            ' the left side, across the full control height.
            Case DockingMode.TopMove, DockingMode.BottomMove, DockingMode.Top, DockingMode.Bottom
                If (m_containerBackgroundImage Is Nothing) Then
                    ' Draw the Background Gradient
                    brush = New Drawing2D.LinearGradientBrush( _
                    New Rectangle(0, 0, DockingContainer.Size.Width, DockingContainer.Size.Height), m_containerBackgroundGradientFromColor, m_containerBackgroundGradientToColor, Drawing2D.LinearGradientMode.Vertical)
                    e.Graphics.FillRectangle(brush, 0, 0, DockingContainer.Width, DockingContainer.Height)
                End If
                ' Draw the Handle Image
                If (m_handleImage IsNot Nothing) Then
                    e.Graphics.DrawImage(m_handleImage, 0, 0, m_handleImage.Width, Height)
                End If
            ' Side strip: the gradient runs left to right with the colours reversed, and the
            ' rotated handle is stretched across the top.
            Case DockingMode.LeftMove, DockingMode.RightMove, DockingMode.Left, DockingMode.Right
                If (m_containerBackgroundImageVerticale Is Nothing) Then
                    ' Draw the Background Gradient
                    brush = New Drawing2D.LinearGradientBrush( _
                    New Rectangle(0, 0, DockingContainer.Size.Width, DockingContainer.Size.Height), m_containerBackgroundGradientToColor, m_containerBackgroundGradientFromColor, Drawing2D.LinearGradientMode.Horizontal)
                    e.Graphics.FillRectangle(brush, 0, 0, DockingContainer.Width, DockingContainer.Height)
                End If
                If (m_handleImageVertical IsNot Nothing) Then
                    e.Graphics.DrawImage(m_handleImageVertical, 0, 0, Width, m_handleImageVertical.Height)
                End If
            ' No handle is drawn here, because floating moves are started from the header drawn by
            ' OnPaint.
            Case DockingMode.None, DockingMode.Floating
                If (m_containerBackgroundImage Is Nothing) Then
                    ' Draw the Background Gradient
                    brush = New Drawing2D.LinearGradientBrush( _
                    New Rectangle(0, 0, DockingContainer.Size.Width, DockingContainer.Size.Height), m_containerBackgroundGradientFromColor, m_containerBackgroundGradientToColor, Drawing2D.LinearGradientMode.Vertical)
                    e.Graphics.FillRectangle(brush, 0, 0, DockingContainer.Width, DockingContainer.Height)
                End If
        End Select

        If (brush IsNot Nothing) Then
            brush.Dispose()
        End If
    End Sub
#End Region

#Region "Overriden Members"
    ''' <summary>
    ''' Pins the docked dimension to the dock size, so parent layout cannot change the strip
    ''' thickness, and then re-fits the container.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal eventargs As EventArgs)
        MyBase.OnResize(eventargs)
        Select Case Dock
            Case DockStyle.Top
                Height = m_dockSize
            Case DockStyle.Left
                Width = m_dockSize
            Case DockStyle.Right
                Width = m_dockSize
            Case DockStyle.Bottom
                Height = m_dockSize
        End Select
        SetContainerSize()
    End Sub

    ''' <summary>
    ''' Draws the frame only when not docked, because a docked container covers the whole control.
    ''' Each fill is inset over the previous one. With size 200x60, border 2, inner border 1 and
    ''' header 15: outer 0,0,200,60; inner 2,2,196,56; header 3,3,194,15. SetContainerSize then
    ''' places the container at 3,18 with size 194x39.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)

        If mode = DockingMode.None Or mode = DockingMode.Floating Then
            Dim borderBrush As New SolidBrush(m_borderColor)
            Dim innerBorderBrush As New SolidBrush(m_innerBorderColor)
            Dim headerBrush As New SolidBrush(m_headerBackColor)
            ' Draw the border
            e.Graphics.FillRectangle(borderBrush, 0, 0, Width, Height)
            ' Draw the inner border
            e.Graphics.FillRectangle(innerBorderBrush, _
            m_borderWidth, _
            m_borderWidth, _
            Width - (2 * m_borderWidth), _
            Height - (2 * m_borderWidth))
            ' Draw the header background
            e.Graphics.FillRectangle(headerBrush, m_borderWidth + m_innerBorderWidth, _
            m_borderWidth + m_innerBorderWidth, _
            Width - (2 * m_borderWidth) - (2 * m_innerBorderWidth), _
            m_headerHeight)
            ' Draw the header text
            Dim textBrush As New SolidBrush(Me.ForeColor)
            ' The caption is drawn at the header's top-left corner, inside both borders.
            e.Graphics.DrawString(Me.Text, _
            Me.Font, _
            textBrush, _
            m_borderWidth + m_innerBorderWidth, _
             m_borderWidth + m_innerBorderWidth)

            ' Release unmanaged brush resouces
            textBrush.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Runs whenever Dock changes, including the changes made during drags. It settles mode, sets
    ''' the strip thickness, and pads the container so hosted controls do not cover the handle
    ''' strip. A drag that is still moving keeps its *Move mode.
    ''' </summary>
    Protected Overrides Sub OnDockChanged(ByVal e As EventArgs)
        MyBase.OnDockChanged(e)

        ' The buttons are hidden for every docked edge and shown again only in the floating
        ' branch.
        pbOptionsButton.Visible = False
        pbCloseButton.Visible = False

        Select Case Dock
            Case DockStyle.Top
                If mode <> DockingMode.TopMove Then
                    mode = DockingMode.Top
                End If
                Me.Height = m_dockSize
                Me.DockingContainer.Padding = New Padding(m_handleImage.Width, 0, 0, 0)
            Case DockStyle.Left
                If mode <> DockingMode.LeftMove Then
                    mode = DockingMode.Left
                End If
                Me.Width = m_dockSize
                Me.DockingContainer.Padding = New Padding(0, m_handleImageVertical.Height, 0, 0)
            Case DockStyle.Right
                If mode <> DockingMode.RightMove Then
                    mode = DockingMode.Right
                End If
                Me.Height = m_dockSize
                Me.DockingContainer.Padding = New Padding(0, m_handleImageVertical.Height, 0, 0)
            Case DockStyle.Bottom
                If mode <> DockingMode.BottomMove Then
                    mode = DockingMode.Bottom
                End If
                Me.Width = m_dockSize
                Me.DockingContainer.Padding = New Padding(m_handleImage.Width, 0, 0, 0)
            ' Any non-edge Dock resets mode to None, even in the middle of a floating drag.
            ' MouseMoveBehavior relies on GetCurrentDockMode afterwards to restore Floating.
            Case Else ' Floating
                Me.DockingContainer.Padding = New Padding(0, 0, 0, 0)
                mode = DockingMode.None
                pbOptionsButton.Visible = True
                pbCloseButton.Visible = True
                ' Only the first hosted control is set to fill the container.
                If (Me.DockingContainer.Controls.Count > 0 AndAlso Me.DockingContainer.Controls(0) IsNot Nothing) Then
                    Me.DockingContainer.Controls(0).Dock = DockStyle.Fill
                End If
        End Select

        ' The container layout depends on the mode that was just set, so it has to run after the
        ' Select.
        SetContainerSize()

        ' Swaps the background image orientation to match the new mode.
        Select Case mode
            Case DockingMode.LeftMove, DockingMode.RightMove, DockingMode.Left, DockingMode.Right
                If m_containerBackgroundImage IsNot Nothing Then
                    DockingContainer.BackgroundImageLayout = ImageLayout.Tile
                    DockingContainer.BackgroundImage = m_containerBackgroundImageVerticale
                End If
            Case Else
                If m_containerBackgroundImage IsNot Nothing Then
                    DockingContainer.BackgroundImageLayout = ImageLayout.Tile
                    DockingContainer.BackgroundImage = m_containerBackgroundImage
                End If
        End Select

        Invalidate()
        DockingContainer.Invalidate()
    End Sub


    ''' <summary>
    ''' The cursor is captured before any mode change. SetDockingOnMouseDown may enter a drag from
    ''' the header or handle. SetResizeOnMouseDown then checks the side borders below the header.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        SetMouseCursor(e, False)
        currentCursor = Cursor.Current
        SetDockingOnMouseDown(e)
        SetResizeOnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        ' True skips the docked handle zones, whose tests are only evaluated for events coming
        ' from the container.
        SetMouseCursor(e, True)
        MouseMoveBehavior(e, True)
        If rmode <> ResizeMode.None Then
            ResizeMe(e)
        End If
    End Sub

    ''' <summary>
    ''' Ends both a drag and a resize. The cursor is returned to the arrow.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        SetDockingOnMouseUp()
        ' Reset resize mode
        rmode = ResizeMode.None
        Cursor.Current = Cursors.Arrow
        currentCursor = Cursor.Current
    End Sub

    ''' <summary>
    ''' Any reparenting restores the floating size and re-lays out the container before notifying
    ''' listeners.
    ''' </summary>
    Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
        MyBase.OnParentChanged(e)
        Size = m_defaultFloatingSize
        SetContainerSize()
        RaiseEvent AdjustSize()
    End Sub
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Turns the drag mode into a settled state. Setting Dock runs OnDockChanged, and mode is then
    ''' assigned explicitly so the final value does not depend on that handler. Floating falls to
    ''' the Else branch and becomes None, which stops MouseMoveBehavior from moving the control on
    ''' later moves.
    ''' </summary>
    Private Sub SetDockingOnMouseUp()
        Select Case mode
            Case DockingMode.BottomMove, DockingMode.Bottom
                Dock = DockStyle.Bottom
                mode = DockingMode.Bottom
                Return
            Case DockingMode.LeftMove, DockingMode.Left
                Dock = DockStyle.Left
                mode = DockingMode.Left
                Return
            Case DockingMode.RightMove, DockingMode.Right
                Dock = DockStyle.Right
                mode = DockingMode.Right
                Return
            Case DockingMode.TopMove, DockingMode.Top
                Dock = DockStyle.Top
                mode = DockingMode.Top
                Return
            Case Else
                Dock = DockStyle.None
                mode = DockingMode.None
        End Select
    End Sub

    ''' <summary>
    ''' Enters a move mode only when the press is inside the grab zone for the current Dock. For
    ''' side docks that is the top strip of the rotated handle's height, for top and bottom docks
    ''' the left strip of the handle's width, and when undocked the header (y &lt;= 18 with the
    ''' defaults). Only settled modes are promoted to their *Move form.
    ''' </summary>
    Private Sub SetDockingOnMouseDown(ByVal e As MouseEventArgs)
        Select Case Dock
            Case DockStyle.Left, DockStyle.Right
                ' If click on the handle move it 
                If m_handleImageVertical IsNot Nothing Then
                    If e.Y <= m_handleImageVertical.Height Then
                        If mode = DockingMode.Left Then
                            mode = DockingMode.LeftMove
                        End If
                        If mode = DockingMode.Right Then
                            mode = DockingMode.RightMove
                        End If
                        mouseDownLocation = e.Location
                        Return
                    End If
                End If
            Case DockStyle.Top, DockStyle.Bottom
                If m_handleImage IsNot Nothing Then
                    If e.X <= m_handleImage.Width Then
                        If mode = DockingMode.Top Then
                            mode = DockingMode.TopMove
                        End If
                        If mode = DockingMode.Bottom Then
                            mode = DockingMode.BottomMove
                        End If
                        mouseDownLocation = e.Location
                        Return
                    End If
                End If
            Case DockStyle.None
                If e.Y <= m_borderWidth + m_headerHeight + m_innerBorderWidth Then
                    mode = DockingMode.Floating
                    mouseDownLocation = e.Location
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Runs the drag step for the current mode. Move modes re-dock to the new edge immediately,
    ''' then re-evaluate the mode from the pointer position.
    ''' </summary>
    Private Sub MouseMoveBehavior(ByVal e As MouseEventArgs, ByVal invokeFromParent As Boolean)
        Select Case mode
            Case DockingMode.Floating
                ' Undocking runs OnDockChanged, which resets mode to None. The GetCurrentDockMode
                ' call below sets Floating again while the pointer stays beyond the undock margin.
                If Dock <> DockStyle.None Then
                    Dock = DockStyle.None
                    Size = m_defaultFloatingSize
                End If
                ' The control follows the pointer, so the local grab point stays fixed and the
                ' offset is the displacement since the last event. For example, grabbed at (30,5)
                ' with the pointer now at local (37,5): Left grows by 7 and the pointer is back at
                ' local (30,5).
                Left += e.X - mouseDownLocation.X
                Top += e.Y - mouseDownLocation.Y
                SetContainerSize()
                mode = GetCurrentDockMode()
                RaiseEvent AdjustSize()

            Case DockingMode.LeftMove
                ' Thickness is set before Dock, so the control arrives at the new edge already at
                ' dock size.
                If Dock <> DockStyle.Left Then
                    Width = m_dockSize
                    Dock = DockStyle.Left
                End If
                SetContainerSize()
                mode = GetCurrentDockMode()
                Return
            Case DockingMode.TopMove
                If Dock <> DockStyle.Top Then
                    Height = m_dockSize
                    Dock = DockStyle.Top
                End If
                SetContainerSize()
                mode = GetCurrentDockMode()
                Return
            Case DockingMode.RightMove
                If Dock <> DockStyle.Right Then
                    Width = m_dockSize
                    Dock = DockStyle.Right
                End If
                SetContainerSize()
                mode = GetCurrentDockMode()
                Return
            Case DockingMode.BottomMove
                If Dock <> DockStyle.Bottom Then
                    Height = m_dockSize
                    Dock = DockStyle.Bottom
                End If
                SetContainerSize()
                mode = GetCurrentDockMode()
                Return
            Case DockingMode.None
                RaiseEvent AdjustSize()
        End Select
    End Sub


    ''' <summary>
    ''' Floating and idle layouts inset the container by the borders, with the header above it.
    ''' Every other mode makes the container cover the whole control, which is why docked mouse
    ''' handling goes through the container's events.
    ''' </summary>
    Private Sub SetContainerSize()
        Select Case mode
            Case DockingMode.None, DockingMode.Floating
                DockingContainer.Left = m_borderWidth + m_innerBorderWidth
                DockingContainer.Top = m_borderWidth + m_headerHeight + m_innerBorderWidth
                DockingContainer.Width = Width - (2 * m_borderWidth) - (2 * m_innerBorderWidth)
                DockingContainer.Height = Height - (2 * m_borderWidth) - (2 * m_innerBorderWidth) - m_headerHeight
            Case Else
                DockingContainer.Width = Width
                DockingContainer.Height = Height
                DockingContainer.Left = 0
                DockingContainer.Top = 0
        End Select
    End Sub

    ''' <summary>
    ''' Requires a non-Nothing Parent. Edges are tested in the order left, top, right, bottom, so a
    ''' corner resolves to left. With a parent 800 wide, a floating pointer at x=760 passes 760
    ''' &gt;= 756 and returns RightMove. While RightMove, x=740 keeps RightMove because 740 is not
    ''' below 730; x=700 returns Floating.
    ''' </summary>
    Private Function GetCurrentDockMode() As DockingMode
        Dim currentMode As DockingMode
        Dim clientCordinates As Point = GetClientMouseCoordinates()

        ' Docking applies only while floating, so a control already moving along one edge cannot
        ' jump to another edge without first undocking.
        If clientCordinates.X <= m_dockFromPixels And mode = DockingMode.Floating Then
            currentMode = DockingMode.LeftMove
        ElseIf clientCordinates.Y <= m_dockFromPixels And mode = DockingMode.Floating Then
            currentMode = DockingMode.TopMove
        ElseIf clientCordinates.X >= (Parent.Width - m_dockFromPixels) And mode = DockingMode.Floating Then
            currentMode = DockingMode.RightMove
        ElseIf clientCordinates.Y >= (Parent.Height - m_dockFromPixels) And mode = DockingMode.Floating Then
            currentMode = DockingMode.BottomMove
        Else
            If clientCordinates.X > m_undockFromPixels And _
              clientCordinates.Y > m_undockFromPixels And _
              clientCordinates.X < (Parent.Width - m_undockFromPixels) And _
              clientCordinates.Y < (Parent.Height - m_undockFromPixels) Then

                currentMode = DockingMode.Floating
            Else
                currentMode = mode
            End If

        End If
        Return currentMode

    End Function

    ''' <summary>
    ''' The screen pointer position is turned into the parent's client coordinates, whatever its
    ''' title bar and however deep the parent is nested.
    ''' </summary>
    Private Function GetClientMouseCoordinates() As Point
        Return Parent.PointToClient(Control.MousePosition)
    End Function

    ''' <summary>
    ''' Only the outer border column counts as a grab zone, and only below the header, so header
    ''' presses stay free for moving. The right test runs second and wins when both match.
    ''' </summary>
    Private Sub SetResizeOnMouseDown(ByVal e As MouseEventArgs)
        rmode = ResizeMode.None
        If mode = DockingMode.None Or mode = DockingMode.Floating Then
            If (e.X <= m_borderWidth) _
            And (e.Y >= m_headerHeight + m_borderWidth + m_innerBorderWidth) Then
                rmode = ResizeMode.Left
                mouseDownLocation = e.Location
            End If
            If (e.X >= Width - m_borderWidth) _
            And (e.Y >= m_headerHeight + m_borderWidth + m_innerBorderWidth) Then
                rmode = ResizeMode.Right
                mouseDownLocation = e.Location
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resizes in jumps larger than ResizeStep and never below MinSize. The left edge case moves
    ''' Left by the shift and shrinks Width by the same amount, keeping the right edge fixed. The
    ''' pointer's local X then returns to the grab point, so the grab point is not updated.
    ''' </summary>
    Private Sub ResizeMe(ByVal e As MouseEventArgs)
        Dim shift As Integer = e.X - mouseDownLocation.X
        Select Case rmode
            Case ResizeMode.Left
                If shift <> 0 And (Width - shift >= m_minSize) Then
                    If (Math.Abs(shift) > m_resizeStep) Then
                        Visible = False
                        ' Example: width 300, grab at x=1, pointer at x=-44. The shift is -45,
                        ' which exceeds 40, and 345 >= 200, so Left moves 45 to the left and Width
                        ' becomes 345.
                        SetBounds(Left + shift, Top, Width - shift, Height)
                        Visible = True
                    End If
                End If
            Case Else
                ' Move right
                If shift <> 0 And (Width + shift >= m_minSize) Then
                    If (Math.Abs(shift) > m_resizeStep) Then
                        ' Growing to the right leaves Left unchanged, so the grab point is
                        ' advanced by the shift to keep the next shift relative. Example: grab at
                        ' 198, pointer at 240 gives shift 42, so Width goes from 200 to 242 and
                        ' the grab point becomes 240.
                        mouseDownLocation.X += shift
                        SetBounds(Left, Top, Width + shift, Height)
                        Invalidate()
                    End If
                End If
        End Select
        ' Runs on every resize-mode move, even when no step was applied, and through the property
        ' it also reassigns Size.
        DefaultFloatingSize = Size
    End Sub

    ''' <summary>
    ''' Picks the cursor for the current hot zone. Floating shows move arrows over the header and
    ''' horizontal resize arrows over the side borders. Docked shows move arrows over the handle
    ''' strip. Anything else gets the saved cursor.
    ''' </summary>
    Private Sub SetMouseCursor(ByVal e As MouseEventArgs, _
                               ByVal invokeFromParent As Boolean)
        Select Case mode
            Case DockingMode.None, DockingMode.Floating
                If (e.Y <= (m_borderWidth + m_innerBorderWidth + m_headerHeight)) Then
                    Cursor.Current = Cursors.SizeAll
                Else
                    If (e.X <= m_borderWidth Or e.X >= Width - m_borderWidth) Then
                        Cursor.Current = Cursors.SizeWE
                    Else
                        Cursor.Current = currentCursor
                    End If

                End If
            Case DockingMode.TopMove, DockingMode.Top, DockingMode.BottomMove, DockingMode.Bottom
                If (Not invokeFromParent) Then
                    If (e.X <= m_handleImage.Width) Then
                        Cursor.Current = Cursors.SizeAll
                    Else
                        Cursor.Current = currentCursor
                    End If
                End If
            Case DockingMode.LeftMove, DockingMode.Left, DockingMode.RightMove, DockingMode.Right
                If (Not invokeFromParent) Then
                    If e.Y <= m_handleImageVertical.Height Then
                        Cursor.Current = Cursors.SizeAll
                    Else
                        Cursor.Current = currentCursor
                    End If
                End If

        End Select
    End Sub
#End Region

#Region "Private EventHandler"

    ''' <summary>
    ''' The button click and hover handlers only re-raise public events or swap between the normal
    ''' and hover images.
    ''' </summary>
    Private Sub pbCloseButton_Click(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pbCloseButton.MouseClick
        RaiseEvent CloseButtonClick()
    End Sub

    Private Sub pbCloseButton_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles pbCloseButton.MouseEnter
        pbCloseButton.Image = m_closeButtonHoverImage
    End Sub

    Private Sub pbCloseButton_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles pbCloseButton.MouseLeave
        pbCloseButton.Image = m_closeButtonImage
    End Sub

    Private Sub pbOptionsButton_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pbOptionsButton.MouseClick
        RaiseEvent OptionsButtonClick()
    End Sub

    Private Sub pbOptionsButton_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles pbOptionsButton.MouseEnter
        pbOptionsButton.Image = m_optionsButtonHoverImage
    End Sub

    Private Sub pbOptionsButton_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles pbOptionsButton.MouseLeave
        pbOptionsButton.Image = m_optionsButtonImage
    End Sub

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Method wrappers around the DockSize property. SetDockSize therefore also resizes the
    ''' control.
    ''' </summary>
    Public Function GetDockSize() As Integer
        Return DockSize
    End Function

    Public Sub SetDockSize(ByVal sz As Integer)
        DockSize = sz
    End Sub
#End Region

#Region "MIDockingControl Enumeration Definitions"

    ''' <summary>
    ''' Settled docked values (Left, Right, Top, Bottom) are entered on mouse up. The *Move values
    ''' are held during a handle drag. Floating is held during a header drag. None means undocked
    ''' and idle.
    ''' </summary>
    Public Enum DockingMode
        None = 0
        Floating = 1
        LeftMove = 2
        RightMove = 3
        TopMove = 4
        BottomMove = 5
        Left = 6
        Right = 7
        Top = 8
        Bottom = 9
    End Enum

    ''' <summary>
    ''' Records which side border a resize drag started from. Any value other than Left resizes from
    ''' the right edge.
    ''' </summary>
    Public Enum ResizeMode
        None = 0
        Left = 1
        Right = 2
    End Enum
#End Region

End Class
