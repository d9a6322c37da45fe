' A hand-drawn progress bar. The property setters and the step methods keep Value inside
' Minimum..Maximum and call Invalidate, so every change ends in OnPaint. OnPaint fills a strip
' whose width is proportional to (Value − Minimum) / (Maximum − Minimum). It has two paths: when
' SkinManager.ApplySkin is set, it stretches SkinManager.ProgressBarBitmap as a background;
' otherwise it uses its own BackColor and a border. DrawCaption then writes the text over the bar
' in two colours, split at the fill edge. The text is the status from an MIStatusBar given to the
' constructor, followed by the value. MIProgressBarDesigner hides the properties the control does
' not use.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Windows.Forms
Imports Telbebex.Common

<System.ComponentModel.Description("Telbebex Progress Bar"), System.Drawing.ToolboxBitmap(GetType(ProgressBar))> _
<System.ComponentModel.Designer(GetType(MIProgressBarDesigner))> _
Public Class MIProgressBar
    Inherits Control
#Region " Private Fields "
    ''' <summary>
    ''' Value, range and step start at 0, 0..100 and 10. The Value, Minimum and Maximum setters
    ''' below keep Minimum &lt;= Value &lt;= Maximum.
    ''' </summary>
    Private m_Value As Integer = 0
    Private m_Minimum As Integer = 0
    Private m_Maximum As Integer = 100
    Private m_Step As Integer = 10
    ''' <summary>
    ''' Dashed adds light vertical lines across the filled part; Solid leaves the gradient plain.
    ''' </summary>
    Private m_FillStyle As FillStyles = FillStyles.Solid
    ''' <summary>
    ''' These keep the default Color value until they are set. OnPaint derives both the dark
    ''' gradient edge and the dash colour from m_BarColor.
    ''' </summary>
    Private m_BarColor As Color
    Private m_BorderColor As Color
    ''' <summary>
    ''' Only the unskinned path of OnPaint paints with this, as the whole background.
    ''' </summary>
    Private m_BackColor As Color = Color.Black
    ''' <summary>
    ''' Only the constructor that takes a status bar sets this. While it is Nothing, the caption
    ''' shows only the value.
    ''' </summary>
    Private m_StatusBar As MIStatusBar
#End Region

#Region " Public Properties "
    <Description("Telbebex ProgressBar color")> _
    <[Category]("MIProgressBar")> _
    Public Property BarColor() As Color
        Get
            Return m_BarColor
        End Get
        Set(ByVal value As Color)
            m_BarColor = value
            Invalidate()
        End Set
    End Property
    <Description("Telbebex ProgressBar fill style")> _
    <[Category]("MIProgressBar")> _
    Public Property FillStyle() As FillStyles
        Get
            Return m_FillStyle
        End Get
        Set(ByVal value As FillStyles)
            m_FillStyle = value
            Invalidate()
        End Set
    End Property
    <Description("The current value for the MIProgressBar, in the range specified by the Minimum and Maximum properties.")> _
    <[Category]("MIProgressBar")> _
    <RefreshProperties(RefreshProperties.All)> _
    Public Property Value() As Integer
        Get
            Return m_Value
        End Get
        Set(ByVal value As Integer)
            ' Out-of-range input is clamped, not rejected. With range 0..100, setting 150 stores
            ' 100 and setting -5 stores 0.
            If value < m_Minimum Then
                m_Value = m_Minimum
            ElseIf value > m_Maximum Then
                m_Value = m_Maximum
            Else
                m_Value = value
            End If
            Invalidate()
        End Set
    End Property
    <Description("The lower bound of the range this MIProgressBar is working with.")> _
    <[Category]("MIProgressBar")> _
    <RefreshProperties(RefreshProperties.All)> _
    Public Property Minimum() As Integer
        Get
            Return m_Minimum
        End Get
        Set(ByVal value As Integer)
            ' Raising Minimum drags Maximum and Value up with it. For example, Minimum 120 with
            ' Maximum 100 and Value 40 leaves all three at 120. Lowering Minimum leaves Value
            ' where it is.
            m_Minimum = value
            If m_Minimum > m_Maximum Then
                m_Maximum = m_Minimum
            End If
            If m_Minimum > m_Value Then
                m_Value = m_Minimum
            End If
            Invalidate()
        End Set
    End Property
    <Description("The upper bound of the range this MIProgressBar is working with.")> _
    <[Category]("MIProgressBar")> _
    <RefreshProperties(RefreshProperties.All)> _
    Public Property Maximum() As Integer
        Get
            Return m_Maximum
        End Get
        Set(ByVal value As Integer)
            ' This mirrors Minimum. Setting Maximum to 30 while Value is 40 and Minimum is 50
            ' leaves Value and Minimum both at 30.
            m_Maximum = value
            If m_Maximum < m_Value Then
                m_Value = m_Maximum
            End If
            If m_Maximum < m_Minimum Then
                m_Minimum = m_Maximum
            End If
            Invalidate()
        End Set
    End Property
    <Description("The amount to jump the current value of the control by when the Step() method is called.")> _
    <[Category]("MIProgressBar")> _
    Public Property [Step]() As Integer
        Get
            Return m_Step
        End Get
        Set(ByVal value As Integer)
            ' The step is not range-checked; PerformStep and PerformStepBack use it as given.
            m_Step = value
            Invalidate()
        End Set
    End Property
    <Description("The border color of MIProgressBar")> _
    <[Category]("MIProgressBar")> _
    Public Property BorderColor() As Color
        Get
            Return m_BorderColor
        End Get
        Set(ByVal value As Color)
            m_BorderColor = value
            Invalidate()
        End Set
    End Property
    <Description("The back color of MIProgressBar")> _
    <[Category]("MIProgressBar")> _
    Public Overrides Property BackColor() As Color
        Get
            Return m_BackColor
        End Get
        Set(ByVal value As Color)
            m_BackColor = value
            Invalidate()
        End Set
    End Property
#End Region

#Region " Enumerations "
    Enum FillStyles As Byte
        Solid = 0
        Dashed
    End Enum
#End Region

#Region " Constructors "
    ''' <summary>
    ''' The status bar is kept so that every repaint asks it for the current status text.
    ''' </summary>
    Public Sub New(ByRef StatusBar As MIStatusBar)
        m_StatusBar = StatusBar
        Me.Size = New Size(150, 12)
        ' ResizeRedraw is needed because the fill width depends on Width. Double buffering with
        ' AllPaintingInWmPaint keeps the layered drawing in OnPaint from flickering.
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
    End Sub
    Public Sub New()
        Me.Size = New Size(150, 12)
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
    End Sub
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Увеличава текущата позиция на бара със стойността на Step-а
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PerformStep()
        ' The step is added only while the value is below Maximum, and the value stops at Maximum.
        If m_Value < m_Maximum Then
            ' With Value 95, Step 10 and Maximum 100, this gives Min(105, 100) = 100.
            m_Value = Math.Min(m_Value + m_Step, m_Maximum)
        Else
            m_Value = m_Maximum
        End If
        Invalidate()
    End Sub
    ''' <summary>
    ''' Намаляа текущата позиция на бара със стойността на Step-а
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PerformStepBack()
        ' The step is subtracted only while the value is above Minimum, and the value stops at
        ' Minimum.
        If m_Value > m_Minimum Then
            m_Value = Math.Max(m_Value - m_Step, m_Minimum)
        Else
            m_Value = m_Minimum
        End If
        Invalidate()
    End Sub
    ''' <summary>
    ''' Увеличава текущата позиция на бара със зададената стойност
    ''' </summary>
    ''' <param name="Value">Стойността с която да се увеличи позицията на бара</param>
    ''' <remarks></remarks>
    Public Sub Increment(ByVal Value As Integer)
        If m_Value < m_Maximum Then
            ' This works like PerformStep with a caller-given amount. For example, Value 90 and
            ' Increment(25) give 100.
            m_Value = Math.Min(m_Value + Value, m_Maximum)
        Else
            m_Value = m_Maximum
        End If
        Invalidate()
    End Sub
    ''' <summary>
    ''' Намаляа текущата позиция на бара със зададената стойност
    ''' </summary>
    ''' <param name="Value">Стойността с която да се намали текущата позиция</param>
    ''' <remarks></remarks>
    Public Sub Decrement(ByVal Value As Integer)
        If m_Value > m_Minimum Then
            ' For example, Value 10, Minimum 0 and Decrement(25) give Max(-15, 0) = 0.
            m_Value = Math.Max(m_Value - Value, m_Minimum)
        Else
            m_Value = m_Minimum
        End If
        Invalidate()
    End Sub
#End Region
    ''' <summary>
    ''' Прерисува бара
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The skinned path stretches the skin bitmap over a buffer one pixel wider than the
        ' control, then copies the buffer to the screen. Nearest-neighbour sampling keeps the
        ' stretched pixels hard-edged.
        If SkinManager.ApplySkin Then
            Dim bitmapTarget As New Bitmap(Width + 1, Height)
            bitmapTarget.SetResolution(SkinManager.ProgressBarBitmap.HorizontalResolution, SkinManager.ProgressBarBitmap.VerticalResolution)
            Dim g As Graphics = Graphics.FromImage(bitmapTarget)
            g.InterpolationMode = InterpolationMode.NearestNeighbor
            g.SmoothingMode = SmoothingMode.None
            g.PixelOffsetMode = PixelOffsetMode.HighQuality
            g.DrawImage(SkinManager.ProgressBarBitmap, New Rectangle(0, 0, Width + 1, Height), _
            New Rectangle(0, 0, SkinManager.ProgressBarBitmap.Width, SkinManager.ProgressBarBitmap.Height), GraphicsUnit.Pixel)
            e.Graphics.DrawImage(bitmapTarget, New Rectangle(0, 0, Width + 1, Height))
            bitmapTarget.Dispose()
            bitmapTarget = Nothing
            g.Dispose()
            ' The dark shade is used at the top and bottom edges of the fill, and the bar colour
            ' in the middle, which gives a rounded look.
            Dim FillColor As Color = ControlPaint.Dark(m_BarColor)
            Dim MyBrush As LinearGradientBrush
            ' When the range is empty or Value is 0, the skinned path stops after the background.
            ' No fill, border or caption is drawn. Value 0 skips the fill whatever Minimum is.
            If m_Maximum = m_Minimum Or m_Value = 0 Then
            Else
                ' Fill width in pixels. For example, Width 150, Value 40 and range 0..100 give 150
                ' * 40 / 100 = 60; range 20..120 gives 150 * 20 / 100 = 30.
                Dim iWidth As Integer = CInt(Width * (m_Value - m_Minimum) / (m_Maximum - m_Minimum))
                ' Rounding can give zero. For example, Width 150, range 0..1000 and Value 3 give
                ' CInt(0.45) = 0, so nothing more is drawn.
                If iWidth = 0 Then

                Else
                    ' The fill is two bands of half the height each. Height 12 gives rows 0..5 and
                    ' 6..11.
                    Dim rect As Rectangle = New Rectangle(0, 0, iWidth, CInt(Height / 2))
                    Dim rect2 As Rectangle = New Rectangle(0, CInt(Height / 2), iWidth, CInt(Height / 2))
                    MyBrush = New LinearGradientBrush(New Point(0, 0), New Point(0, CInt(Height / 2)), FillColor, m_BarColor)
                    e.Graphics.FillRectangle(MyBrush, rect)
                    MyBrush.Dispose()
                    ' The lower band's gradient starts one pixel above the middle, at the bar
                    ' colour, and fades back to the dark shade at the bottom.
                    MyBrush = New LinearGradientBrush(New Point(0, CInt(Height / 2 - 1)), New Point(0, Height), m_BarColor, FillColor)
                    e.Graphics.FillRectangle(MyBrush, rect2)
                    MyBrush.Dispose()
                    ' Dashes are spaced at about two thirds of the height. Height 12 gives
                    ' CInt(8.04) = 8, so a 60-pixel fill gets 60 \ 8 = 7 lines, at x = 8, 16, …,
                    ' 56.
                    Dim GridSpaceInterval As Integer = CInt(Height * 0.67)
                    Dim iterator As Integer
                    Dim Intervals As Integer = iWidth \ GridSpaceInterval
                    Dim LeftColor As Color = ControlPaint.LightLight(m_BarColor)
                    If m_FillStyle = FillStyles.Dashed Then
                        For iterator = 1 To Intervals
                            e.Graphics.DrawLine(New Pen(LeftColor, 1), (iterator * GridSpaceInterval), 0, (iterator * GridSpaceInterval), Height)
                        Next
                    End If
                    ' The skinned path draws its caption only here, after a non-empty fill; it
                    ' draws no border.
                    DrawCaption(e.Graphics, iWidth)
                    Exit Sub
                End If
            End If
        Else
            ' The unskinned path paints the whole client area in m_BackColor first, so earlier
            ' frames never show through.
            Dim FillColor As Color = ControlPaint.Dark(m_BarColor)
            Dim mSolidBrush As New System.Drawing.SolidBrush(m_BackColor)
            e.Graphics.FillRectangle(mSolidBrush, ClientRectangle)
            mSolidBrush.Dispose()
            Dim MyBrush As LinearGradientBrush
            ' An empty range or Value 0 leaves only the background and border; no caption is
            ' drawn.
            If m_Maximum = m_Minimum Or m_Value = 0 Then
                DrawBorder(e.Graphics)
                Exit Sub
            End If
            Dim iWidth As Integer = CInt(Width * (m_Value - m_Minimum) / (m_Maximum - m_Minimum))
            If iWidth = 0 Then
                DrawBorder(e.Graphics)
                Exit Sub
            End If
            Dim rect As Rectangle = New Rectangle(0, 0, iWidth, CInt(Height / 2))
            Dim rect2 As Rectangle = New Rectangle(0, CInt(Height / 2), iWidth, CInt(Height / 2))
            MyBrush = New LinearGradientBrush(New Point(0, 0), New Point(0, CInt(Height / 2)), FillColor, m_BarColor)
            e.Graphics.FillRectangle(MyBrush, rect)
            MyBrush.Dispose()
            MyBrush = New LinearGradientBrush(New Point(0, CInt(Height / 2 - 1)), New Point(0, Height), m_BarColor, FillColor)
            e.Graphics.FillRectangle(MyBrush, rect2)
            MyBrush.Dispose()
            Dim GridSpaceInterval As Integer = CInt(Height * 0.67)
            Dim iterator As Integer
            Dim Intervals As Integer = iWidth \ GridSpaceInterval
            Dim LeftColor As Color = ControlPaint.LightLight(m_BarColor)
            If m_FillStyle = FillStyles.Dashed Then
                For iterator = 1 To Intervals
                    e.Graphics.DrawLine(New Pen(LeftColor, 1), (iterator * GridSpaceInterval), 0, (iterator * GridSpaceInterval), Height)
                Next
            End If
            ' The border goes on after the fill so that it stays visible at the edges. The caption
            ' goes last so that the text sits above both.
            DrawBorder(e.Graphics)
            DrawCaption(e.Graphics, iWidth)
        End If
    End Sub
#Region " Protected Methods "
    ''' <summary>
    ''' Width and height are one less because DrawRectangle with a one-pixel pen also covers the far
    ''' edge. Without this, the right and bottom lines would fall outside the client area.
    ''' </summary>
    Protected Sub DrawBorder(ByVal g As Graphics)
        'Рисува border-a около графиката
        g.DrawRectangle(New Pen(m_BorderColor, 1), New Rectangle(0, 0, ClientRectangle.Width - 1, ClientRectangle.Height - 1))
    End Sub
    ''' <summary>
    ''' Рисува MIProgressBar–а и captions–а за нормален и запълнен бар.
    ''' </summary>
    ''' <param name="g"></param>
    ''' <param name="fillWidth"></param>
    ''' <remarks></remarks>
    Protected Sub DrawCaption(ByVal g As Graphics, ByVal fillWidth As Integer)
        'Рисува caption-ите върху бара
        Dim status As String = ""
        If m_StatusBar IsNot Nothing Then status = m_StatusBar.GetStatus
        ' For example, status "Saving" and Value 40 give "Saving 40 %"; without a status bar the
        ' text is " 40 %". The number is Value as stored, not scaled by the range.
        Dim capt As String = status & " " & m_Value.ToString & " %"
        Dim rect As RectangleF
        Dim area As Rectangle
        Dim fmt As New StringFormat
        ' The caption is drawn twice, on two control-sized bitmaps: one in the colour for the
        ' unfilled area and one in the colour for the fill. Only the text pixels are painted, so
        ' the bar underneath shows through.
        Dim filledBitmap As New Bitmap(Width, Height, g)
        Dim normalBitmap As New Bitmap(Width, Height, g)
        Dim filledGraphics As Graphics = Graphics.FromImage(filledBitmap)
        Dim normalGraphics As Graphics = Graphics.FromImage(normalBitmap)
        'Задаване на стойности за формата и размерите на текста
        fmt.Alignment = StringAlignment.Near
        fmt.FormatFlags = StringFormatFlags.MeasureTrailingSpaces
        'Задаване на размери и положение на caption-а
        area.Height = Height
        area.Width = Width
        ' The text is centred. Width 150 and a text width of 40 give X = 55; a text taller than
        ' the control gives a negative Y.
        area.Y = CInt(((Height - GraphicsHelper.MeasureString(capt, Me.Font, Width, fmt).Height) / 2))
        area.X = CInt(((Width - GraphicsHelper.MeasureString(capt, Me.Font, Width, fmt).Width) / 2))
        rect.Height = area.Height
        rect.Width = area.Width
        rect.Y = area.Y
        rect.X = area.X
        normalGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit
        filledGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit
        If SkinManager.ApplySkin Then
            normalGraphics.DrawString(capt, Font, New SolidBrush(SkinManager.ProgressBarNormalTextColor), rect, fmt)
            filledGraphics.DrawString(capt, Font, New SolidBrush(SkinManager.ProgressBarFilledTextColor), rect, fmt)
        Else
            normalGraphics.DrawString(capt, Font, New SolidBrush(System.Drawing.Color.Black), rect, fmt)
            filledGraphics.DrawString(capt, Font, New SolidBrush(System.Drawing.Color.White), rect, fmt)
        End If
        'Caption for filled bar
        area.X = fillWidth
        ' The clip starts at the fill edge, so the unfilled-colour text appears only to the right
        ' of it.
        g.Clip = New Region(area)
        g.DrawImageUnscaled(normalBitmap, 0, 0)
        'Caption for normal bar
        area.X = 0
        area.Width = fillWidth
        ' The clip now covers only the fill, so text crossing the edge changes colour exactly at
        ' the boundary.
        g.Clip = New Region(area)
        g.DrawImageUnscaled(filledBitmap, 0, 0)
        'Cleanup
        filledBitmap.Dispose()
        normalBitmap.Dispose()
        filledGraphics.Dispose()
        normalGraphics.Dispose()
    End Sub
#End Region
End Class
