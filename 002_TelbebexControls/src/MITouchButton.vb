' Defines a Button that paints itself and tracks its visual state as flags in Style. Mouse, key,
' focus and enable events set or clear the Pressed, Hover, Selected and Enabled flags, and each
' one calls Invalidate. OnPaint moves Text into m_Text and clears Text. When SkinManager.ApplySkin
' is off, it paints the standard face, the caption and up to two TextFields. When it is on,
' SkinManager draws the face from Style. A drop-down arrow is added whenever a ContextMenuStrip is
' attached, and assigning Field1 or Field2 positions that field from the margins and its gravity.
Imports Telbebex.Common.CommonModule
Imports System.Windows.Forms.VisualStyles
Imports Telbebex.Common.GraphicsHelper

Partial Public Class MITouchButton

    Inherits Button

    ''' <summary>
    ''' Holds a set of SkinManager.Style bits; Or adds a state and Xor removes the one added by the
    ''' matching event.
    ''' </summary>
    Private Style As SkinManager.Style
  
    Private mySkinManager As SkinManager

    ''' <summary>
    ''' Caption moved out of Text by OnPaint; it is what DrawTextFields and the arrow sizing
    ''' measure.
    ''' </summary>
    Private m_Text As String = String.Empty 
    ''' <summary>
    ''' Created on first use by SetRenderer and then reused with new parameters on later paints.
    ''' </summary>
    Private renderer As VisualStyleRenderer
    ''' <summary>
    ''' Starts as the default structure value, so Visible is False and the field is not drawn until
    ''' one is assigned.
    ''' </summary>
    Private m_Field1 As TextField = Nothing
    Private m_Field2 As TextField = Nothing
    ''' <summary>
    ''' Applies only to the main caption; the two fields use their own StringFormat.
    ''' </summary>
    Private m_Trimming As StringTrimming = StringTrimming.Character
    Public Sub New()

        ' UserPaint with AllPaintingInWmPaint hands all drawing to OnPaint, and ResizeRedraw
        ' repaints on every size change.
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.Selectable, True)
        Me.SetStyle(ControlStyles.Opaque, False)

        InitializeComponent()

        If Enabled Then
            Style = Style Or SkinManager.Style.Enabled
        Else
            Style = Style Xor SkinManager.Style.Enabled
        End If
        ' The SkinManager is created after InitializeComponent, so it is built from the finished
        ' control.
        mySkinManager = New SkinManager(Me)

        ' Both fields get the control's font as their default, even before any text is set.
        m_Field1.Font = Me.Font
        m_Field2.Font = Me.Font

    End Sub

#Region " Composite Control Code "
   
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' Only the left button sets Pressed; OnMouseUp removes it under the same condition.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Style = Style Or SkinManager.Style.Pressed
        End If
        Me.Invalidate()
    End Sub
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Style = Style Xor SkinManager.Style.Pressed
        End If
        Me.Invalidate()
    End Sub
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)
        ' Space acts like a left click for the pressed look, paired with OnKeyUp.
        If e.KeyCode = Windows.Forms.Keys.Space Then
            Style = Style Or SkinManager.Style.Pressed
        End If
        Me.Invalidate()
    End Sub
    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyUp(e)
        If e.KeyCode = Windows.Forms.Keys.Space Then
            Style = Style Xor SkinManager.Style.Pressed
        End If
        Me.Invalidate()
    End Sub



    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        MyBase.OnGotFocus(e)
        Style = Style Or SkinManager.Style.Selected
        Me.Invalidate()
    End Sub
    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        MyBase.OnLostFocus(e)
        Style = Style Xor SkinManager.Style.Selected
        Me.Invalidate()
    End Sub
    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        MyBase.OnMouseEnter(e)
        Style = Style Or SkinManager.Style.Hover
        Me.Invalidate()
    End Sub
     Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        MyBase.OnMouseLeave(e)
        Style = Style Xor SkinManager.Style.Hover
        Me.Invalidate()
    End Sub
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        If Me.Enabled Then
            Style = Style Or SkinManager.Style.Enabled
        Else
            Style = Style Xor SkinManager.Style.Enabled
        End If
        Me.Invalidate()
    End Sub

#End Region


    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' The caption moves into m_Text and Text is cleared, so MyBase.OnPaint draws a face
        ' without text. A later non-empty Text replaces the caption, while an empty Text keeps the
        ' old one.
        If Not String.IsNullOrEmpty(Me.Text) Then
            m_Text = Me.Text
            Me.Text = Nothing
        End If
        If Not SkinManager.ApplySkin Then
            MyBase.OnPaint(e)
            DrawTextFields(e.Graphics)

        Else
            Dim IsAcceptButon As Boolean
            ' The accept button is looked up through the parent MIForm's form. A button inside any
            ' other container is drawn as not being the accept button.
            If TypeOf Me.Parent Is MIForm Then
                Dim currentForm As Form = CType(Me.Parent, MIForm).FindForm
                IsAcceptButon = (currentForm.AcceptButton Is Me)
            Else
                IsAcceptButon = False
            End If

            mySkinManager.DrawControl(Style, e.Graphics, IsAcceptButon)

        End If
        
        If Not ContextMenuStrip Is Nothing Then
            DrawDropDownSymbol(e)
        End If

    End Sub

    Public Sub DrawTextFields(ByVal ctrlGraphics As Graphics, Optional ByVal myBrush As Brush = Nothing)
        ' A disabled button ignores any brush it was given and uses the skin's disabled colour or
        ' the system shadow colour.
        If Not Enabled Then
            myBrush = New SolidBrush(If(SkinManager.ApplySkin, SkinManager.ControlDisabledColor, SystemColors.ButtonShadow))
        End If

        ' The Using block disposes whichever brush it holds, including one the caller passed in.
        Using brush As Brush = If(myBrush IsNot Nothing, myBrush, New SolidBrush(ForeColor))

            ' vHeight begins as the client height minus vertical padding and loses each visible
            ' field's height; the caption is centred in what is left.
            Dim vHeight As Single = (Me.ClientRectangle.Height - Padding.Vertical)
            Dim textTop As Single = Padding.Top
            If Field1.Visible Then
                ctrlGraphics.DrawString(Field1.Text, Field1.Font, brush, Field1.Rectangle, Field1.StringFormat)
                vHeight -= Field1.Rectangle.Height
                ' Example: height 60 with padding 5 top and bottom gives vHeight 50. A Field1 14
                ' high leaves vHeight 36 and sets textTop to 14 + 10 = 24.
                textTop = Field1.Rectangle.Height + Padding.Vertical
            End If
            If Field2.Visible Then
                ctrlGraphics.DrawString(Field2.Text, Field2.Font, brush, Field2.Rectangle, Field2.StringFormat)
                vHeight -= Field2.Rectangle.Height
            End If


            ' The caption is drawn only when there is no Image.
            If Me.Image Is Nothing Then

                Dim sf As New StringFormat
                sf.Alignment = GetAlignment()

                sf.LineAlignment = StringAlignment.Near
                sf.Trimming = m_Trimming
                sf.FormatFlags = StringFormatFlags.LineLimit
                Using sf
                    Dim sizeTextRect As SizeF = MeasureString(m_Text, Me.Font, Me.Size, sf, m_Text.Length, 0)
                    Dim textHeight As Single
                    Dim textTopPos As Single
                    ' A caption taller than the space starts at textTop and is clipped to vHeight,
                    ' and LineLimit drops partial lines.
                    If sizeTextRect.Height > vHeight Then
                        textTopPos = textTop
                        textHeight = vHeight
                    Else
                        ' Continuing the example, a caption 20 high starts at 24 + (36 - 20) / 2 =
                        ' 32.
                        textTopPos = textTop + (vHeight - sizeTextRect.Height) / 2
                        textHeight = sizeTextRect.Height
                    End If
                    ' With a context menu, the width also loses a square as wide as the inner
                    ' height, which keeps the text clear of the arrow. For example, width 100,
                    ' height 40 and padding 4 all round give 100 - 8 - 32 = 60.
                    Dim TextRect As New RectangleF(Me.Padding.Left, _
                                                   textTopPos, _
                                                   (Me.ClientRectangle.Width - Me.Padding.Horizontal) - If(Me.ContextMenuStrip Is Nothing, 0, (Me.ClientRectangle.Height - Me.Padding.Vertical)), _
                                                   textHeight)

                    ctrlGraphics.DrawString(m_Text, Me.Font, brush, TextRect, sf)
                End Using
            End If
        End Using

    End Sub
   
    ''' <summary>
    ''' Maps the column of TextAlign to a horizontal alignment; left-column values stay Near.
    ''' </summary>
    Private Function GetAlignment() As StringAlignment
        Dim sa As StringAlignment = StringAlignment.Near

        Select Case Me.TextAlign
            Case System.Drawing.ContentAlignment.TopCenter, _
                 System.Drawing.ContentAlignment.MiddleCenter, _
                 System.Drawing.ContentAlignment.BottomCenter

                sa = StringAlignment.Center


            Case System.Drawing.ContentAlignment.TopRight, _
                 System.Drawing.ContentAlignment.MiddleRight, _
                 System.Drawing.ContentAlignment.BottomRight

                sa = StringAlignment.Far

        End Select

        Return sa
    End Function
    ''' <summary>
    ''' field is passed ByRef because TextField is a structure, so the new rectangle and alignment
    ''' are written back into m_Field1 or m_Field2.
    ''' </summary>
    Private Sub SetFieldRectangle(ByVal ctrlGraphics As Graphics, ByRef field As TextField)
        Dim r As Rectangle
        r = New Rectangle(Me.Margin.Left, Me.Margin.Top, Me.Width - Me.Margin.Horizontal, Me.Height)

        ' The rectangle begins at the top-left margin, spans the width between the side margins
        ' and is exactly one measured text line high.
        r.Height = MeasureString(field.Text, field.Font).Height
        Dim rCenter As Rectangle = r
        Dim rBottom As Rectangle = r
        ' rBottom sits above the bottom margin, and rCenter is centred vertically. The rectangle sets
        ' the vertical position and Alignment sets the horizontal one.
        rBottom.Y = Me.Height - Me.Margin.Bottom - rBottom.Height
        ' Example: Height 50 with text 14 high gives rCenter.Y 18, and a bottom margin of 3 gives
        ' rBottom.Y 33.
        rCenter.Y = (Me.Height - rCenter.Height) / 2
        With field
            Select Case .Gravity
                Case TGravity.HCenter_VTop
                    .StringFormat.Alignment = StringAlignment.Center
                    .Rectangle = r
                Case TGravity.HCenter_VCenter
                    .StringFormat.Alignment = StringAlignment.Center
                    .Rectangle = rCenter
                Case TGravity.HCenter_VBottom
                    .StringFormat.Alignment = StringAlignment.Center
                    .Rectangle = rBottom
                ' The GUTTER variants place the field exactly like their plain counterparts.
                Case TGravity.HCenter_VTop_GUTTER
                    .StringFormat.Alignment = StringAlignment.Center
                    .Rectangle = r
                Case TGravity.HCenter_VCenter_GUTTER
                    .StringFormat.Alignment = StringAlignment.Center
                    .Rectangle = rCenter
                Case TGravity.HCenter_VBottom_GUTTER
                    .StringFormat.Alignment = StringAlignment.Center
                    .Rectangle = rBottom
                Case TGravity.HReduced_VTop
                    .StringFormat.Alignment = StringAlignment.Near
                    .Rectangle = r
                Case TGravity.HReduced_VCenter
                    .StringFormat.Alignment = StringAlignment.Center
                    .Rectangle = rCenter
                Case TGravity.HReduced_VBottom
                    .StringFormat.Alignment = StringAlignment.Far
                    .Rectangle = rBottom
                ' NONE is the only gravity that changes Visible; the others leave it as it was.
                Case TGravity.NONE
                    .Visible = False

            End Select

        End With
    End Sub

    ''' <summary>
    ''' Part numbers passed with the "COMBOBOX" class name to build visual style elements.
    ''' </summary>
    Enum TComboBoxElementParts
        DropDownButton = 1
        Border = 4
        ReadOnlyButton = 5
        DropDownButtonRight = 6
        DropDownButtonLeft = 7
    End Enum
    Private Shared ReadOnly className As String = "COMBOBOX"
    Protected Sub DrawDropDownSymbol(ByVal e As PaintEventArgs)
        If SkinManager.ApplySkin Then
            ' The skinned arrow is 15 wide and inset 2 pixels top and bottom. It sits 1 pixel from
            ' the left when RightToLeft is set, otherwise 17 pixels from the right edge.
            Dim r As New Rectangle(If(Me.RightToLeft = Windows.Forms.RightToLeft.Yes, 1, (Me.Width - 17)), 2, 15, Me.Height - 4)
            mySkinManager.DrawDropDownButton(Me.Enabled, e.Graphics, r, 1, False)
        Else

            ' The themed combo button is drawn in a 21 by 21 square at the right. If the theme
            ' lacks the element, execution falls through to the hand-drawn chevron.
            If ComboBoxRenderer.IsSupported Then
                Dim r1 As New Rectangle(New Point(Me.ClientRectangle.Right - 20, 1), New Size(21, 21))
                Dim stateComboBox As ComboBoxState = If(Me.Enabled, ComboBoxState.Normal, ComboBoxState.Disabled)
                Dim nameElement As VisualStyleElement = VisualStyleElement.CreateElement(className, TComboBoxElementParts.DropDownButtonRight, stateComboBox)
                If SetRenderer(nameElement) Then
                    renderer.DrawBackground(e.Graphics, r1)
                    Return
                End If
            End If

            Dim brushColor As Color = If(Me.Enabled, Color.FromArgb(96, 96, 96), Color.FromArgb(160, 160, 160))
            Dim sizeTextRect As SizeF = MeasureString(m_Text, Me.Font, New PointF(Me.Padding.Left, Me.Padding.Top), New StringFormat() With {.Trimming = StringTrimming.None})

            ' The chevron scales with the caption's measured height. At a height equal to the
            ' divisor, it is 6 wide and 3 deep with a pen 1 wide.
            Dim leg As Single = sizeTextRect.Height * 6.0F / 13.825192F
            Dim part As Single = sizeTextRect.Height * 3.0F / 13.825192F
            Dim w As Single = sizeTextRect.Height / 13.825192F

            Dim points As New List(Of PointF)
            ' The three points form a V near the right edge, vertically centred on the control.
            Dim X As Single = Me.Width - leg - Me.Margin.Horizontal - 1
            Dim Y As Single = (Me.Height - part) / 2 - 1
            points.Add(New PointF(X, Y))
            X += leg / 2
            Y += part
            points.Add(New PointF(X, Y))
            X += leg / 2
            Y -= part
            points.Add(New PointF(X, Y))
            Using p As New Pen(brushColor, w)
                e.Graphics.DrawLines(p, points.ToArray)
                ' The V is drawn again twice, each time shifted down by one pen width, which
                ' thickens the stroke.
                points(0) = PointF.Add(points(0), New SizeF(0, w))
                points(1) = PointF.Add(points(1), New SizeF(0, w))
                points(2) = PointF.Add(points(2), New SizeF(0, w))
                e.Graphics.DrawLines(p, points.ToArray)
                points(0) = PointF.Add(points(0), New SizeF(0, w))
                points(1) = PointF.Add(points(1), New SizeF(0, w))
                points(2) = PointF.Add(points(2), New SizeF(0, w))
                e.Graphics.DrawLines(p, points.ToArray)
            End Using

        End If
    End Sub

    ''' <summary>
    ''' Returns False when the current theme does not define the element, and the caller then draws
    ''' its own arrow.
    ''' </summary>
    Private Function SetRenderer(ByVal element As VisualStyleElement) As Boolean
        If Not VisualStyleRenderer.IsElementDefined(element) Then
            Return False
        End If

        If renderer Is Nothing Then
            renderer = New VisualStyleRenderer(element)
        Else
            renderer.SetParameters(element)
        End If
        Return True
    End Function


    Property Field1() As TextField
        Get
            Return Me.m_Field1
        End Get
        Set(ByVal value As TextField)
            Me.m_Field1 = value
            ' Assigning a whole field immediately recomputes its rectangle and alignment from the
            ' current size and margins.
            SetFieldRectangle(Me.CreateGraphics, Me.m_Field1)
        End Set
    End Property

    Property Field2() As TextField
        Get
            Return Me.m_Field2
        End Get
        Set(ByVal value As TextField)
            Me.m_Field2 = value
            SetFieldRectangle(Me.CreateGraphics, Me.m_Field2)
        End Set
    End Property

    Public Property Trimming() As StringTrimming
        Get
            Return Me.m_Trimming
        End Get
        Set(ByVal value As StringTrimming)
            Me.m_Trimming = value
        End Set
    End Property
    Private Sub MIButton_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' While skinning is on, FlatStyle is forced back to Standard on every layout and every
        ' change of parent.
        If SkinManager.ApplySkin Then
            Me.FlatStyle = Windows.Forms.FlatStyle.Standard
        End If
    End Sub

    Private Sub MIButton_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
        If SkinManager.ApplySkin Then
            Me.FlatStyle = Windows.Forms.FlatStyle.Standard
        End If
    End Sub

    Private Sub MIButton_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        ' Focus also adds the Enabled flag, alongside the Selected flag set in OnGotFocus.
        Style = Style Or SkinManager.Style.Enabled
    End Sub


    ''' <summary>
    ''' Where a text field sits: below the top margin (VTop), centred vertically (VCenter) or
    ''' above the bottom margin (VBottom); HCenter_* centre it horizontally, while HReduced_* set
    ''' it near, centred or far from top to bottom. NONE hides the field.
    ''' </summary>
    Public Enum TGravity
        NONE
        HCenter_VTop
        HCenter_VCenter
        HCenter_VBottom
        HCenter_VTop_GUTTER
        HCenter_VCenter_GUTTER
        HCenter_VBottom_GUTTER
        HReduced_VTop
        HReduced_VCenter
        HReduced_VBottom
    End Enum

    ''' <summary>
    ''' A mutable value type holding one extra line of text with its own font, gravity, placement
    ''' and format.
    ''' </summary>
    Public Structure TextField
        Public Property Text() As String
            Get
                Return m_Text
            End Get
            Set(ByVal value As String)
                m_Text = value
            End Set
        End Property
        Private m_Text As String
        Public Property Font() As Font
            Get
                Return m_Font
            End Get
            Set(ByVal value As Font)
                m_Font = value
            End Set
        End Property
        Private m_Font As Font

        Public Property Gravity() As TGravity
            Get
                Return m_Gravity
            End Get
            Set(ByVal value As TGravity)
                m_Gravity = value
            End Set
        End Property

        Private m_Gravity As TGravity
        Public Property Visible() As Boolean
            Get
                Return m_Visible
            End Get
            Set(ByVal value As Boolean)
                m_Visible = value
            End Set
        End Property
        Private m_Visible As Boolean

        Public Property Rectangle() As Rectangle
            Get
                Return m_Rectangle
            End Get
            Set(ByVal value As Rectangle)
                m_Rectangle = value
            End Set
        End Property

        Private m_Rectangle As Rectangle

        Public Property StringFormat() As StringFormat
            Get
                ' The format is created on first read with Near alignment and no trimming, so a
                ' field that was never given one can still be drawn.
                If m_StringFormat Is Nothing Then
                    m_StringFormat = New StringFormat
                    With m_StringFormat
                        .Alignment = StringAlignment.Near
                        .LineAlignment = StringAlignment.Near
                        .Trimming = System.Drawing.StringTrimming.None
                       
                    End With
                End If
                Return m_StringFormat
            End Get
            Set(ByVal value As StringFormat)
                m_StringFormat = value
            End Set
        End Property

        Private m_StringFormat As StringFormat
    End Structure

  
End Class
