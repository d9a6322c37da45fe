' Draws the title strip of an MITaskPane with a gradient background, the control's text and a
' small X glyph, and closes the pane when the X is clicked. Its height follows the font: it is
' recomputed once a handle exists and on each font change, and the owning pane then relays out its
' frames. The mouse handlers toggle m_hovering and repaint, so the glyph turns gray under the
' pointer.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace TaskPane
Public Class MainCaptionBar
  Inherits System.Windows.Forms.Control
  Private m_TaskPane As MITaskPane
  Private m_captionHeight As Integer
  Private m_captionBlend As BlendFill
  Private m_hovering As Boolean
  Private Const XBUTTON As Integer = 9
  Private Const CAPTIONBAR_PAD As Integer = 8


  ''' <summary>
  ''' Parenting to the pane and anchoring left and right keeps the bar as wide as the pane as it
  ''' resizes, and the double-buffering styles let it repaint without flicker.
  ''' </summary>
  Public Sub New(ByVal tpX As MITaskPane)
    MyBase.New()
    m_TaskPane = tpX
    Me.SetStyle(System.Windows.Forms.ControlStyles.AllPaintingInWmPaint, True)
    Me.SetStyle(System.Windows.Forms.ControlStyles.OptimizedDoubleBuffer, True)
    Me.SetStyle(System.Windows.Forms.ControlStyles.ResizeRedraw, True)
    Me.SetStyle(System.Windows.Forms.ControlStyles.SupportsTransparentBackColor, True)
    Me.SetStyle(System.Windows.Forms.ControlStyles.CacheText, True)
    Me.BackColor = Color.Transparent
    Me.Parent = tpX
    Me.Width = Me.Parent.Width
    m_hovering = False

    m_captionBlend = New BlendFill(BlendStyle.Horizontal, Color.White, SystemColors.Control)

    Me.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

    Me.Refresh()

  End Sub

  Protected Overrides Sub CreateHandle()
    MyBase.CreateHandle()
    recomputeSizes()
  End Sub

  ''' <summary>
  ''' Height is the font's line height rounded to whole pixels plus an 8-pixel pad. For a font
  ''' height of 15.3, CInt(15.8) gives 16 and the bar becomes 24 pixels tall.
  ''' </summary>
  Friend Sub recomputeSizes()
    Dim textHeight As Integer

    textHeight = CInt(Font.GetHeight + 0.5)
    Me.Height = textHeight + CAPTIONBAR_PAD
    m_captionHeight = textHeight + CAPTIONBAR_PAD

    ' The pane's frame layout depends on this bar's new height, but it is only rerun once the pane
    ' itself has a handle.
    If m_TaskPane.IsHandleCreated Then
      m_TaskPane.layoutAllFrames()
    End If
  End Sub

  Friend Sub setFontInternal(ByVal in_font As Font)

    ' A font equal to the current one is ignored, so an unchanged font causes no relayout or
    ' repaint.
    If in_font Is Nothing OrElse Not in_font.Equals(MyBase.Font) Then
      MyBase.Font = in_font

      ' Without a handle the sizes are left for CreateHandle to compute later.
      If Me.IsHandleCreated Then
        recomputeSizes()
      End If

      Me.Refresh()
    End If

  End Sub

  Protected Friend Sub setVisibleInternal(ByVal in_newVisible As Boolean)


    If Me.Visible <> in_newVisible Then
      Me.Visible = in_newVisible
    End If

  End Sub

  Protected Friend Sub setEnabledInternal(ByVal in_newEnabled As Boolean)


    If Me.Enabled <> in_newEnabled Then
      Me.Enabled = in_newEnabled
    End If

  End Sub

  Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
    Dim g As Graphics
    Dim linBr As System.Drawing.Drawing2D.LinearGradientBrush

    g = e.Graphics

    linBr = createGradientBrush()

    ' The brush is built for the rectangle starting at Height minus m_captionHeight, which
    ' coincides with this fill once recomputeSizes has set both to the same value.
    g.FillRectangle(linBr, New Rectangle(0, 0, Me.Width, Me.m_captionHeight))

    linBr.Dispose()

    drawText(g)
    DrawXButton(g)
  End Sub

  Private Sub drawText(ByVal g As Graphics)
    Dim textRect As RectangleF
    Dim textBrush As System.Drawing.SolidBrush
    Dim sf As StringFormat
    Dim textColor As Color

    textColor = Color.Black

    If Me.Text = "" Or Me.Text Is Nothing Then
      Exit Sub
    End If

    textRect = New RectangleF(6, 0, Me.Width - 7, Me.m_captionHeight)
    textBrush = New SolidBrush(textColor)


    sf = New StringFormat
    sf.FormatFlags = System.Drawing.StringFormatFlags.NoWrap
    sf.Alignment = StringAlignment.Near
    sf.LineAlignment = System.Drawing.StringAlignment.Center
    g.DrawString(Me.Text, Me.Font, textBrush, textRect, sf)

  End Sub

  Private Sub DrawXButton(ByVal g As Graphics)

    Dim m As Drawing2D.SmoothingMode
    ' The smoothing mode is saved and restored so that anti-aliasing for the glyph does not carry
    ' over to later drawing on the same Graphics.
    m = g.SmoothingMode()
    g.SmoothingMode() = Drawing2D.SmoothingMode.AntiAlias

    Dim p As Pen

    If m_hovering Then
      p = New Pen(Color.Gray, 2.3)
    Else
      p = New Pen(Color.Black, 2)
    End If

    ' With XBUTTON at 9, the strokes run from (Width-15, Height-15) to (Width-6, Height-6) and
    ' from (Width-15, Height-6) to (Width-6, Height-15).
    Dim ll As Point = New Point(Me.Width - 6 - XBUTTON, Me.Height - 6 - XBUTTON)
    Dim ur As Point = New Point(Me.Width - 6 - XBUTTON, Me.Height - 6)

    g.DrawLine(p, ll, New Point(ll.X + XBUTTON, ll.Y + XBUTTON))
    g.DrawLine(p, ur, New Point(ur.X + XBUTTON, ur.Y - XBUTTON))
    g.SmoothingMode = m
    p.Dispose()

  End Sub


  Private Function inXRegion(ByVal in_location As Point) As Boolean

    ' The hit box spans Width-12 to Width-3 and Height-12 to Height-3, with the edges inclusive.
    If in_location.X >= Me.Width - 3 - XBUTTON And in_location.X <= Me.Width - 3 And in_location.Y >= Me.Height - 3 - XBUTTON And in_location.Y <= Me.Height - 3 Then
      Return True
    Else
      Return False
    End If

  End Function

  Protected Overrides Sub OnMouseClick(ByVal e As System.Windows.Forms.MouseEventArgs)
    If inXRegion(e.Location) Then

      ' A pane in a SplitContainer's panel collapses Panel2; any other pane hides itself.
      If TypeOf (Me.Parent.Parent.Parent) Is SplitContainer Then
        CType(Me.Parent.Parent.Parent, SplitContainer).Panel2Collapsed = True
      Else
        m_TaskPane.Visible = False
      End If
    End If
    MyBase.OnMouseClick(e)
  End Sub

  Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
    If m_hovering Then
      m_hovering = False
      Me.Refresh()
    End If
    MyBase.OnMouseLeave(e)
  End Sub

  Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
    ' Repaints only when the pointer crosses into or out of the X region, not on every move.
    If inXRegion(e.Location) Then
      If Not m_hovering Then
        m_hovering = True
        Me.Refresh()
      End If
    Else
      If m_hovering Then
        m_hovering = False
        Me.Refresh()
      End If
    End If
  End Sub

  Private Function createGradientBrush() As LinearGradientBrush

    ' Right-to-left reversal is always requested here, so with this horizontal blend
    ' SystemColors.Control fills the left edge and white fills the right.
    Return m_captionBlend.GetLinearGradientBrush(New Rectangle(0, Me.Height - Me.m_captionHeight, Me.Width, Me.m_captionHeight), True)

  End Function

End Class

End Namespace
