' Custom-draws a Windows Forms toolbar in skin colours when SkinManager.ApplySkin is set, and
' otherwise leaves painting to the base toolbar. OnPaint walks each button that meets the clip
' rectangle. For each one it repaints the background and draws separators, hover and pushed
' highlights, drop-down arrows, text, and an image fetched from SkinManager by image index.
' OnButtonDropDown and OnButtonClick store the button whose menu opened in mbtnDropDown. The next
' paint of that button draws an open frame instead of a highlight and clears the field.
' DropDownAsOne lets a click anywhere on a drop-down button show its menu below the button.
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Public Class MIFileDialogToolBar
  Inherits ToolBar

  Private Style As SkinManager.Style
  ''' <summary>
  ''' Read and reset to Nothing by OnPaint, so the open-menu frame appears for one paint of that
  ''' button only.
  ''' </summary>
  Private mbtnDropDown As ToolBarButton
  Private mblnDropDownAsOne As Boolean
  ''' <summary>
  ''' Extended window style that mirrors the window layout; CreateParams adds it when RightToLeft is
  ''' Yes.
  ''' </summary>
  Private Const WS_EX_LAYOUTRTL As Integer = &H400000
  Private components As System.ComponentModel.IContainer

  <DefaultValue(False)> _
  <Category("Behavior")> _
  <Description("Controls whether a drop-down button has its drop-down menu displayed even if it is clicked in an area other than its drop-down arrow area.")> _
  Public Property DropDownAsOne() As Boolean
    Get
      Return mblnDropDownAsOne
    End Get
    Set(ByVal Value As Boolean)
      mblnDropDownAsOne = Value
    End Set
  End Property

  ''' <summary>
  ''' Appearance, Divider and BorderStyle are shadowed as read-only and hidden from the designer, so
  ''' callers of this type only read them; the constructor fixes Divider off and, when skinning, a
  ''' flat appearance.
  ''' </summary>
  <Browsable(False)> _
  <[ReadOnly](True)> _
  Public Shadows ReadOnly Property Appearance() As ToolBarAppearance
    Get
      Return MyBase.Appearance
    End Get
  End Property

  <Browsable(False)> _
  <[ReadOnly](True)> _
  Public Shadows ReadOnly Property Divider() As Boolean
    Get
      Return MyBase.Divider
    End Get
  End Property

  <Browsable(False)> _
  Public Shadows ReadOnly Property BorderStyle() As BorderStyle
    Get
      Return MyBase.BorderStyle
    End Get
  End Property

  Protected Overrides ReadOnly Property CreateParams() As CreateParams
    Get
      Dim cp As CreateParams = MyBase.CreateParams
      ' Mirroring is skipped in design mode, so the designer surface keeps a left-to-right layout.
      If (Not Me.DesignMode) AndAlso Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes Then
        cp.ExStyle = cp.ExStyle Or WS_EX_LAYOUTRTL
      End If
      Return cp
    End Get
  End Property

  Public Sub New()
    MyBase.New()

    InitializeComponent()
    If SkinManager.ApplySkin Then
      ' UserPaint with AllPaintingInWmPaint and DoubleBuffer sends all drawing through OnPaint
      ' into an off-screen buffer, and ResizeRedraw repaints the whole control on resize.
      SetStyle(System.Windows.Forms.ControlStyles.ResizeRedraw _
        Or System.Windows.Forms.ControlStyles.UserPaint _
        Or System.Windows.Forms.ControlStyles.Selectable _
        Or System.Windows.Forms.ControlStyles.AllPaintingInWmPaint _
        Or System.Windows.Forms.ControlStyles.DoubleBuffer, True)
      SetStyle(System.Windows.Forms.ControlStyles.Opaque, False)
    End If

    MyBase.Divider = False

    If SkinManager.ApplySkin Then
      MyBase.Appearance = ToolBarAppearance.Flat
    End If
  End Sub

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso Not components Is Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    components = New System.ComponentModel.Container
  End Sub

  Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
    If SkinManager.ApplySkin Then
      ' SupportsTransparentBackColor must be set before a colour with alpha below 255 is assigned,
      ' or Windows Forms rejects it; the RGB is kept with alpha 0, so the parent shows through.
      SetStyle(ControlStyles.SupportsTransparentBackColor, True)
      BackColor = Color.FromArgb(0, BackColor)
    End If
    MyBase.OnParentChanged(e)
  End Sub

  Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
    ' The cursor position and left-button state are read live at paint time rather than from mouse
    ' events, and they decide the hover and pressed looks.
    Dim pt As Point = PointToClient(Control.MousePosition)
    Dim rcPaint As Rectangle = e.ClipRectangle
    Dim g As Graphics = e.Graphics
    Dim blnLeftButton As Boolean = Control.MouseButtons = MouseButtons.Left
    ' A single two-point blend is reused; its factors are rewritten before each brush. Equal
    ' factors give a flat fill at that fraction between the two colours, so 0.6 means 60 percent
    ' toward the end colour.
    Dim blend As Blend = New Blend
    blend.Positions = New Single() {0.0F, 1.0F}
    blend.Factors = New Single(1) {}
    If SkinManager.ApplySkin Then
      For Each tbb As ToolBarButton In Buttons

        Dim rcButton As Rectangle = tbb.Rectangle
        If rcPaint.IntersectsWith(rcButton) Then
          blend.Factors(0) = 0.2F
          blend.Factors(1) = 0.2F
          ' Both colours are BackColor, so this only repaints the button area in the background
          ' colour.
          Dim brush As LinearGradientBrush = New LinearGradientBrush(rcButton, BackColor, BackColor, LinearGradientMode.Horizontal)
          brush.Blend = blend
          g.FillRectangle(brush, rcButton)
          brush.Dispose()
          Dim x As Integer

          If tbb.Style = ToolBarButtonStyle.Separator Then
            ' Separator sits at the horizontal middle; for X 100 and width 8 the line is at x =
            ' 103.
            x = rcButton.X + (rcButton.Width - 1) \ 2
            g.DrawLine(SystemPens.ControlDark, x, rcButton.Y + 1, x, rcButton.Bottom - 3)
          Else
            Dim blnShowDropDownArrow As Boolean = _
              tbb.Style = ToolBarButtonStyle.DropDownButton _
              AndAlso DropDownArrows
            Dim blnPushed As Boolean = _
              tbb.Style = ToolBarButtonStyle.ToggleButton _
              AndAlso tbb.Pushed
            Dim blnHighLight As Boolean = tbb.Enabled AndAlso rcButton.Contains(pt)
            ' Shrinks the button by one pixel at top and bottom; Y 0 with height 22 becomes Y 1
            ' with height 20.
            rcButton.Y += 1
            rcButton.Height -= 2
            Dim rcDropDown As Rectangle
            If blnShowDropDownArrow Then
              rcDropDown = New Rectangle(rcButton.Right - 15, rcButton.Y, 15, rcButton.Height)
            Else
              ' An empty rectangle has width 0, so later centring uses the whole button width.
              rcDropDown = Rectangle.Empty
            End If

            ' Draws the left, top and right edges with no bottom line, leaving the frame open
            ' toward the menu shown below.
            If mbtnDropDown Is tbb Then
              'ddbutton = NotChecked at the next Paint 
              x = rcButton.Right - 1
              g.DrawLines(SystemPens.ControlDark, _
              New Point() {rcButton.Location, _
                           New Point(rcButton.X, rcButton.Bottom), _
                           rcButton.Location, _
                           New Point(x, rcButton.Y), _
                           New Point(x, rcButton.Bottom)})
              mbtnDropDown = Nothing

            ElseIf blnHighLight OrElse blnPushed Then
              ' A held left button gives the 0.6 pressed shade; hover or a pushed toggle alone
              ' gives 0.7.
              If blnLeftButton Then
                blend.Factors(0) = 0.6F
                blend.Factors(1) = 0.6F
              Else
                blend.Factors(0) = 0.7F
                blend.Factors(1) = 0.7F
              End If

              brush = New LinearGradientBrush(rcButton, SkinManager.ToolBarHighlightFromColor, SkinManager.ToolBarHighlightToColor, LinearGradientMode.Horizontal)
              brush.Blend = blend
              g.FillRectangle(brush, rcButton)
              brush.Dispose()

              ' The frame is drawn one pixel inside the width and height, so the right and bottom
              ' edges stay within the button.
              g.DrawRectangle(New Pen(SkinManager.ToolBarFrameHighlightColor), rcButton.X, rcButton.Y, rcButton.Width - 1, rcButton.Height - 1)

              If blnShowDropDownArrow Then
                ' While pressed, the arrow area gets its own shaded box; on hover only, a vertical
                ' line at its left edge divides it from the button.
                If blnLeftButton Then
                  blend.Factors(0) = 0.7F
                  blend.Factors(1) = 0.7F

                  brush = New LinearGradientBrush(rcDropDown, SystemColors.Highlight, SystemColors.Window, LinearGradientMode.Horizontal)
                  brush.Blend = blend
                  g.FillRectangle(brush, rcDropDown)
                  brush.Dispose()

                  g.DrawRectangle(SystemPens.Highlight, rcDropDown.X, rcDropDown.Y, rcDropDown.Width - 1, rcDropDown.Height - 1)
                Else
                  g.DrawLines(SystemPens.Highlight, New Point() {rcDropDown.Location, _
                    New Point(rcDropDown.X, rcDropDown.Bottom - 1)})
                End If
              End If

            End If

            Dim w, y As Integer
            Dim sz As SizeF
            If blnShowDropDownArrow Then
              x = rcDropDown.X + 2
              ' The arrow is a triangle 8 px wide and 4 px tall. For example, a height of 22 gives
              ' y=9 and an apex at y=13.
              y = (rcDropDown.Height - 4) \ 2
              Dim pts() As Point = New Point() {New Point(x + 2, y), New Point(x + 10, y), _
                        New Point(x + 6, y + 4)}
              If tbb.Enabled Then
                g.FillPolygon(SystemBrushes.ControlDarkDark, pts)
              Else
                g.FillPolygon(SystemBrushes.ControlDark, pts)
              End If
            End If

            ' Width left for text and image after the arrow area; a 39-pixel button with an arrow
            ' leaves 24.
            w = rcButton.Width - rcDropDown.Width
            If tbb.Text <> String.Empty Then

              sz = Common.GraphicsHelper.MeasureString(tbb.Text, Me.Font)

              If TextAlign = ToolBarTextAlign.Right Then

                ' The text is placed after the image and centred in what remains; w 60, image 16
                ' and text 30 give x = X + 16 + 7 + 2 = X + 25.
                x = rcButton.X + ImageSize.Width + _
                  (w - ImageSize.Width - Convert.ToInt32(sz.Width)) \ 2 + 2
                y = rcButton.Y + (rcButton.Height - Convert.ToInt32(sz.Height)) \ 2
              Else
                ' With text below the image, the text is centred horizontally and placed under the
                ' image.
                x = rcButton.X + (w - Convert.ToInt32(sz.Width)) \ 2
                y = rcButton.Y + ImageSize.Height + _
                  (rcButton.Height - ImageSize.Height - Convert.ToInt32(sz.Height)) \ 2 + 2
              End If

              If tbb.Enabled Then
                g.DrawString(tbb.Text, Font, New SolidBrush(SkinManager.EnabledColor), x, y)
              Else
                g.DrawString(tbb.Text, Font, SystemBrushes.ControlDark, x, y)
              End If

            Else
              sz = SizeF.Empty

            End If
            ' ImageList only validates the index and gives ImageSize; the pixels come from
            ' SkinManager for this index and control name.
            If tbb.ImageIndex <> -1 AndAlso ImageList IsNot Nothing AndAlso tbb.ImageIndex < ImageList.Images.Count Then
              If TextAlign = ToolBarTextAlign.Right Then
                x = rcButton.X + (w - ImageSize.Width - Convert.ToInt32(sz.Width)) \ 2 + 1
              Else
                x = rcButton.X + (w - ImageSize.Width) \ 2 + 1
              End If
              y = rcButton.Y + 2

              ' The skin image is copied into a new Bitmap, which is disposed once it has been
              ' drawn.
              Dim im As Image = New Bitmap(SkinManager.GetFileDialogQuickFromSkin(tbb.ImageIndex, Me.Name))

              If tbb.Enabled = False Then
                If blnPushed Then
                  x -= 1
                  y -= 1
                End If
                ControlPaint.DrawImageDisabled(g, im, x, y, Color.Transparent)
              Else
                ' When the left button is not held, the image moves up and left by one pixel, so
                ' pressing the button makes it drop back into place.
                If blnHighLight OrElse blnPushed Then
                  If blnLeftButton = False Then
                    x -= 1
                    y -= 1
                  End If
                End If
                g.DrawImage(im, x, y)
              End If
              im.Dispose()
            End If


          End If

        End If

      Next
    End If
    ' Runs after the custom drawing, so the base toolbar and any Paint handlers draw on top.
    MyBase.OnPaint(e)
  End Sub

  Protected Overrides Sub OnButtonDropDown(ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
    MyBase.OnButtonDropDown(e)
    Dim rc As Rectangle = e.Button.Rectangle
    ' The button is recorded only when the cursor lies in the area that starts 15 pixels left of
    ' the button's right edge, matching the arrow area drawn in OnPaint.
    If New Rectangle(rc.Right - 15, rc.Y + 1, rc.Width, rc.Height - 2).Contains(PointToClient(Control.MousePosition)) Then
      mbtnDropDown = e.Button
    End If

  End Sub

  Protected Overrides Sub OnButtonClick(ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
    MyBase.OnButtonClick(e)
    With e.Button
      If mblnDropDownAsOne _
            AndAlso (.Style = ToolBarButtonStyle.DropDownButton) _
            AndAlso (.DropDownMenu IsNot Nothing) Then
        mbtnDropDown = e.Button
        ' The menu opens at the button's bottom-left corner, in toolbar client coordinates.
        CType(.DropDownMenu, ContextMenu).Show(Me, New Point(.Rectangle.X, .Rectangle.Bottom))
      End If
    End With
  End Sub

End Class
