' A six-panel status bar whose first panel shows a permanent status, a fading temporary message
' and an overlaid progress bar, while the fifth panel holds an object name that changes the panel
' widths. The text setters record an action in m_Action and invalidate the first panel. Painting
' then draws according to that action, through DrawItem in standard mode or through OnPaint when
' skinned. A temporary message starts SBTimer, which after TempStatusTime ticks falls back to the
' permanent status and starts m_AlphaTimer. That timer steps the text color toward the background
' until its 255th tick, then clears the message. The blend offsets and m_StatusBlend are shared
' fade state that the setters reset before a new message.
Imports System.ComponentModel
Imports Telbebex.Common

<Description("Telbebex Status Bar"), ToolboxBitmap(GetType(StatusBar))> Public Class MIStatusBar
    Public Sub New()
        MyBase.New()
        m_AlphaTimer = New Timer
        progressBar = New MIProgressBar(Me)
        m_progressBar = -1
        m_CurrPanelIndex = 0
        ' The bar starts hidden, and SetPercent shows it only for values above 0.
        progressBar.Hide()
        If SkinManager.ApplySkin Then
            SetStyle(ControlStyles.UserPaint Or _
                    ControlStyles.AllPaintingInWmPaint Or _
                    ControlStyles.DoubleBuffer, True)
            progressBar.BackColor = SkinManager.ProgressBarBackColor
            progressBar.BarColor = SkinManager.ProgressBarBarColor
        Else
            progressBar.BackColor = SystemColors.Control
            progressBar.BarColor = Color.Blue
        End If
        progressBar.BorderColor = SystemColors.Control
        progressBar.FillStyle = MIProgressBar.FillStyles.Dashed
        ' m_color is used for both permanent and temporary text and is the starting color of the
        ' fade.
        If SkinManager.ApplySkin Then
            m_color = SkinManager.EnabledColor
        Else
            m_color = Color.Blue
        End If
        ' This call is required by the Component Designer.
        InitializeComponent()
        ' Each tick advances the fade one step, and the text is redrawn on 254 ticks, so the fade
        ' lasts at least about 254 × 11 ms ≈ 2.8 s.
        m_AlphaTimer.Interval = 11
        m_AlphaTimer.Enabled = False
        ' Add any initialization after the InitializeComponent() call.
        Panels.Clear()
        ' Any panels from the designer are replaced by exactly six, because SetPanelsWidth indexes
        ' panels 0 through 5.
        Panels.Add("")
        Panels.Add("")
        Panels.Add("")
        Panels.Add("")
        Panels.Add("")
        Panels.Add("")
        Panels.Item(1).Alignment = HorizontalAlignment.Center
        Panels.Item(2).Alignment = HorizontalAlignment.Center
        Panels.Item(3).Alignment = HorizontalAlignment.Center
        Panels.Item(4).Alignment = HorizontalAlignment.Center
        Panels.Item(5).Alignment = HorizontalAlignment.Center
        ' Only panel 0 is owner-drawn, so DrawItem is raised just for it, and that is where the
        ' status text and the progress bar placement are handled.
        Panels.Item(0).Style = StatusBarPanelStyle.OwnerDraw

        m_Action = Actions.None
        m_Status = ""
        m_TempStatus = ""
        m_Percent = -1
        ' This value is compared with the number of SBTimer ticks, not with seconds.
        TempStatusTime = 5
        Me.Controls.Add(progressBar)
        ' This is only a starting point; DrawItem and Resize later fit the bar to panel 0.
        progressBar.Location = New Point(2, 4)

        mySkinManager = New SkinManager(Me) 'Initialize the skin manager helper

        ' Subscribing to the shared SkinChanged event lets a skin switch at run time reapply the
        ' styles and colors below.
        AddHandler SkinManager.SkinChanged, AddressOf Me.RepaintControl
    End Sub

    ''' <summary>
    ''' Sets user painting to follow the current ApplySkin value and resets the progress and text
    ''' colors, which overwrites any color set through TempStatusColor or the WithColor setters.
    ''' </summary>
    Private Sub RepaintControl(ByVal sender As Object, ByVal e As EventArgs)

        If SkinManager.ApplySkin Then
            SetStyle(ControlStyles.UserPaint Or _
                ControlStyles.AllPaintingInWmPaint Or _
                ControlStyles.DoubleBuffer, True)
            progressBar.BackColor = SkinManager.ProgressBarBackColor
            progressBar.BarColor = SkinManager.ProgressBarBarColor
            m_color = SkinManager.EnabledColor
        Else
            SetStyle(ControlStyles.UserPaint Or _
                    ControlStyles.AllPaintingInWmPaint Or _
                    ControlStyles.DoubleBuffer, False)
            progressBar.BackColor = SystemColors.Control
            progressBar.BarColor = Color.Blue
            m_color = Color.Blue
        End If
        ' UpdateStyles makes the changed style bits take effect on the window that already exists.
        UpdateStyles()

    End Sub

    Private WithEvents m_AlphaTimer As Timer
    ''' <summary>
    ''' Holds the last DrawItem arguments so the fade tick can use panel 0's bounds in unskinned
    ''' mode, outside any paint event.
    ''' </summary>
    Private m_sbdevent As StatusBarDrawItemEventArgs
    ''' <summary>
    ''' Offsets added to m_color per channel during the fade; each moves one unit per tick toward
    ''' the background.
    ''' </summary>
    Dim m_BlendRed As Int32
    Dim m_BlendGreen As Int32
    Dim m_BlendBlue As Int32
    ''' <summary>
    ''' These rise by one per fade tick, up to the background's channel values, and are reset
    ''' together with the blend offsets.
    ''' </summary>
    Dim m_ShadowRed As Int32
    Dim m_ShadowGreen As Int32
    Dim m_ShadowBlue As Int32
    ''' <summary>
    ''' Counts fade ticks; it goes back to 0 when a fade ends or a new message cancels one.
    ''' </summary>
    Dim m_StatusBlend As Int32
    Dim m_color As Color
    Public progressBar As MIProgressBar
    Dim m_progressBar As Integer
    ''' <summary>
    ''' Holds the index of the last clicked panel and stays 0 until a click.
    ''' </summary>
    Private m_CurrPanelIndex As Integer
    Dim mySkinManager As SkinManager 'Declare the skin manager helper 

    Private Enum Actions
        None
        SetPercent
        SetStatus
        SetTempStatus
    End Enum

    ''' <summary>
    ''' Splits the width by fixed fractions. For a 1000-pixel bar with an empty panel 4, the widths
    ''' are 400, 180, 170, 230, panel 4's MinWidth and 20. With an object name they are 300, 180,
    ''' 170, 200, 130 and 20.
    ''' </summary>
    Private Sub SetPanelsWidth()
        ' A zero width would give zero-width panels, so the layout is left as it was.
        If Me.Width = 0 Then
            Return
        End If
        If String.IsNullOrEmpty(Panels(4).Text) Then
            Me.Panels(0).Width = CInt(0.4 * Me.Width)
            Me.Panels(1).Width = CInt(0.18 * Me.Width)
            Me.Panels(2).Width = CInt(0.17 * Me.Width)
            Me.Panels(3).Width = CInt(0.23 * Me.Width)
            Me.Panels(4).Width = Me.Panels(4).MinWidth
            Me.Panels(5).Width = CInt(0.02 * Me.Width)
        Else
            Me.Panels(0).Width = CInt(0.3 * Me.Width)
            Me.Panels(1).Width = CInt(0.18 * Me.Width)
            Me.Panels(2).Width = CInt(0.17 * Me.Width)
            Me.Panels(3).Width = CInt(0.2 * Me.Width)
            Me.Panels(4).Width = CInt(0.13 * Me.Width)
            Me.Panels(5).Width = CInt(0.02 * Me.Width)
        End If
    End Sub

    Protected Overrides Sub OnPanelClick(ByVal e As System.Windows.Forms.StatusBarPanelClickEventArgs)
        ' IndexOf gives -1 for a panel that is not in the collection, and CurrentPanelIndex
        ' reports that as is.
        m_CurrPanelIndex = Me.Panels.IndexOf(e.StatusBarPanel)
        MyBase.OnPanelClick(e)
    End Sub

    ''' <summary>
    ''' This runs on the same DrawItem event as StatusBar_DrawItem and fits the progress bar to
    ''' panel 0's current bounds on every draw.
    ''' </summary>
    Private Sub Reposition(ByVal sender As Object, ByVal sbdevent As System.Windows.Forms.StatusBarDrawItemEventArgs) Handles MyBase.DrawItem
        progressBar.Location = New Point(sbdevent.Bounds.X, sbdevent.Bounds.Y)
        progressBar.Size = New Size(sbdevent.Bounds.Width, sbdevent.Bounds.Height)
    End Sub

    Private Sub StatusBar_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        Try
            If Me.Panels.Count > 0 AndAlso Me.Width > 0 Then
                SetPanelsWidth()
                ' The bar is inset from panel 0; with a width of 1000, an empty panel 4 and a
                ' height of 22, it becomes 397 × 16.
                Me.progressBar.Size = New Size(Panels(0).Width - 3, Me.Height - 6)
                Me.Refresh()
            End If
        Catch ex As ArgumentException
        Catch ex As Exception
            ' Argument errors raised while resizing are dropped by the empty catch above; any
            ' other exception is shown through ErrorReport, labelled with this handler.
            ErrorReport.ShowError(ex, "MIStatusBar.Resize", "")
        End Try
    End Sub

    Private Sub StatusBar_DrawItem(ByVal sender As Object, ByVal sbdevent As StatusBarDrawItemEventArgs) Handles MyBase.DrawItem
        Dim myStringFormat = New StringFormat()
        Dim myWidth As Integer
        Select Case m_Action
            Case Actions.SetPercent
                myStringFormat.Alignment = StringAlignment.Center
                myStringFormat.LineAlignment = StringAlignment.Center
                ' The fill width scales the panel width by the percentage; a 400-pixel panel at 25
                ' gives 100 pixels.
                myWidth = CInt(sbdevent.Bounds.Width * (m_Percent / 100))
                sbdevent.Graphics.FillRectangle(System.Drawing.Brushes.Blue, sbdevent.Bounds.X, sbdevent.Bounds.Y, myWidth, sbdevent.Bounds.Height)
                ' Each label is drawn twice, first in black one pixel down and right as a shadow.
                ' Below 50 the text sits mostly over the unfilled part and is drawn in gray,
                ' otherwise in white over the blue fill.
                If m_Percent < 50 Then
                    sbdevent.Graphics.DrawString(CStr(m_Percent) & "%", Font, System.Drawing.Brushes.Black, New RectangleF(sbdevent.Bounds.X + 1, sbdevent.Bounds.Y + 1, sbdevent.Bounds.Width, sbdevent.Bounds.Height), myStringFormat)
                    sbdevent.Graphics.DrawString(CStr(m_Percent) & "%", Font, System.Drawing.Brushes.Gray, New RectangleF(sbdevent.Bounds.X, sbdevent.Bounds.Y, sbdevent.Bounds.Width, sbdevent.Bounds.Height), myStringFormat)
                Else
                    sbdevent.Graphics.DrawString(CStr(m_Percent) & "%", Font, System.Drawing.Brushes.Black, New RectangleF(sbdevent.Bounds.X + 1, sbdevent.Bounds.Y + 1, sbdevent.Bounds.Width, sbdevent.Bounds.Height), myStringFormat)
                    sbdevent.Graphics.DrawString(CStr(m_Percent) & "%", Font, System.Drawing.Brushes.White, New RectangleF(sbdevent.Bounds.X, sbdevent.Bounds.Y, sbdevent.Bounds.Width, sbdevent.Bounds.Height), myStringFormat)
                End If
            Case Actions.SetStatus
                Dim sbBrush As New System.Drawing.SolidBrush(m_color)
                sbdevent.Graphics.DrawString(m_Status, Font, sbBrush, New RectangleF(sbdevent.Bounds.X, sbdevent.Bounds.Y, sbdevent.Bounds.Width, sbdevent.Bounds.Height), myStringFormat)
            Case Actions.SetTempStatus
                Dim sbBrush As New System.Drawing.SolidBrush(m_color)
                sbdevent.Graphics.DrawString(m_TempStatus, Font, sbBrush, New RectangleF(sbdevent.Bounds.X, sbdevent.Bounds.Y, sbdevent.Bounds.Width, sbdevent.Bounds.Height), myStringFormat)
                sbBrush.Dispose()
                ' The hold timer starts once the message has been drawn; the fade follows it. The
                ' saved event args give the fade tick the panel bounds outside a paint event.
                SBTimer.Enabled = True
                m_sbdevent = sbdevent
        End Select
    End Sub

    Private Sub SBTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SBTimer.Tick
        Try
            ' Static keeps the tick count across calls, so SBTimer counts the ticks since the
            ' message appeared.
            Static cnt As Int32
            cnt += 1
            ' When time runs out, the message starts to fade; the permanent status, if there is
            ' one, comes back with the next paint, at the latest when the fade ends.
            If cnt >= m_StatusTime Then
                SBTimer.Enabled = False
                If m_Status <> "" Then
                    m_Action = Actions.SetStatus
                Else
                    m_Action = Actions.None
                End If
                m_AlphaTimer.Enabled = True
                ' Assigning Nothing to an Int32 sets it to 0, so the next temporary message counts
                ' from the start.
                cnt = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each tick draws the temporary message straight onto the control with CreateGraphics, in a
    ''' color one step closer to the background on each channel.
    ''' </summary>
    Private Sub m_AlphaTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_AlphaTimer.Tick
        Dim myStringFormat As New System.Drawing.StringFormat()
        Dim myBackColor As Color
        If SkinManager.ApplySkin Then
            myBackColor = SkinManager.ProgressBarBackColor
        Else
            myBackColor = BackColor
        End If
        Try
            Dim myBrushGraphic As Graphics = CreateGraphics()
            ' A channel stops moving once m_color plus its offset equals the background value. For
            ' example, text red 0 on background red 240 stops after 240 ticks, so any channel gap
            ' up to 254 closes before the fade ends.
            If (m_color.R + m_BlendRed) <> myBackColor.R Then
                If myBackColor.R > m_color.R Then m_BlendRed += 1
                If myBackColor.R < m_color.R Then m_BlendRed -= 1
            End If
            If (m_color.G + m_BlendGreen) <> myBackColor.G Then
                If myBackColor.G > m_color.G Then m_BlendGreen += 1
                If myBackColor.G < m_color.G Then m_BlendGreen -= 1
            End If
            If (m_color.B + m_BlendBlue) <> myBackColor.B Then
                If myBackColor.B > m_color.B Then m_BlendBlue += 1
                If myBackColor.B < m_color.B Then m_BlendBlue -= 1
            End If
            If m_ShadowRed < myBackColor.R Then m_ShadowRed += 1
            If m_ShadowGreen < myBackColor.G Then m_ShadowGreen += 1
            If m_ShadowBlue < myBackColor.B Then m_ShadowBlue += 1
            Dim myColor As Color
            ' The offsets move only toward the background, so the sums normally stay within 0 to
            ' 255. White is used when they do not, for example if the background changed during
            ' the fade.
            If (m_color.R + m_BlendRed >= 0 AndAlso m_color.R + m_BlendRed <= 255) AndAlso _
                (m_color.G + m_BlendGreen >= 0 AndAlso m_color.G + m_BlendGreen <= 255) AndAlso _
                (m_color.B + m_BlendBlue >= 0 AndAlso m_color.B + m_BlendBlue <= 255) Then
                myColor = System.Drawing.Color.FromArgb(255, m_color.R + m_BlendRed, m_color.G + m_BlendGreen, m_color.B + m_BlendBlue)
            Else
                myColor = Color.White
            End If
            Dim myBrush As New SolidBrush(myColor)
            m_StatusBlend += 1
            ' The 255th tick ends the fade. It clears the temporary text, resets the offsets and
            ' repaints the panel with what the hold timer left to show.
            If m_StatusBlend < 255 Then
                If SkinManager.ApplySkin Then
                    ' The text is drawn at x 5 and centered vertically, the same layout OnPaint
                    ' uses, so the faded text covers the painted text exactly.
                    Dim mySize As SizeF = GraphicsHelper.MeasureString(m_TempStatus, Font)
                    myBrushGraphic.DrawString(m_TempStatus, Font, myBrush, _
                                              New RectangleF(5, (Me.Height - mySize.Height) / 2, mySize.Width, mySize.Height), _
                                              myStringFormat)
                ElseIf m_sbdevent IsNot Nothing Then
                    myBrushGraphic.DrawString(m_TempStatus, Font, myBrush, _
                                              New RectangleF(m_sbdevent.Bounds.X, m_sbdevent.Bounds.Y, m_sbdevent.Bounds.Width, m_sbdevent.Bounds.Height), _
                                          myStringFormat)
                End If
            Else
                m_StatusBlend = 0
                m_AlphaTimer.Enabled = False
                m_TempStatus = ""
                m_BlendRed = Nothing
                m_BlendGreen = Nothing
                m_BlendBlue = Nothing
                m_ShadowRed = Nothing
                m_ShadowGreen = Nothing
                m_ShadowBlue = Nothing
                ' The repaint shows whatever action the hold timer chose, the permanent status or
                ' nothing.
                Me.Refresh()
            End If
            myBrush.Dispose()
            myBrushGraphic.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    Public ReadOnly Property CurrentPanelIndex() As Integer
        Get
            Return m_CurrPanelIndex
        End Get
    End Property

    Public Property TempStatusTime() As Integer
        Get
            Return m_StatusTime
        End Get
        Set(ByVal Value As Integer)
            ' Values of 2 or less become 2; for example, 1 gives 2, while the constructor's 5
            ' stays 5.
            If Value > 2 Then
                m_StatusTime = Value
            Else
                m_StatusTime = 2
            End If
        End Set
    End Property

    ''' <summary>
    ''' This color is also used for permanent status text and as the fade's starting color, and
    ''' RepaintControl replaces it when the skin changes.
    ''' </summary>
    Public Property TempStatusColor() As System.Drawing.Color
        Get
            Return m_color
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_color = Value
        End Set
    End Property

    ''' <summary>
    ''' Values above 100 are clamped to 100. Values above 0 show the bar, and only exactly -1 hides
    ''' it, so 0 sets the value but leaves the bar visible or hidden as it was.
    ''' </summary>
    Public Sub SetPercent(ByVal xPerc As Double)
        If xPerc > 100 Then xPerc = 100
        If xPerc > 0 Then progressBar.Show()
        If xPerc = -1 Then progressBar.Hide()
        progressBar.Value = xPerc
        progressBar.Refresh()
    End Sub

    Public Sub SetTempStatus(ByVal s As String)
        If s = "" Then
            ' An empty string only clears the action, and no repaint is requested here; the panel
            ' shows no message the next time it is painted.
            m_Action = Actions.None
        Else
            ' New text cancels a running fade and resets the offsets so the message starts at full
            ' color. Repeating the same text keeps any running fade and only repaints.
            If m_TempStatus <> s Then
                m_StatusBlend = 0
                m_AlphaTimer.Enabled = False
                m_Action = Actions.None
                m_TempStatus = ""
                m_BlendRed = Nothing
                m_BlendGreen = Nothing
                m_BlendBlue = Nothing
                m_ShadowRed = Nothing
                m_ShadowGreen = Nothing
                m_ShadowBlue = Nothing
                ' The first panel is invalidated once with the action set to None and again below
                ' after the new action is set.
                Me.Invalidate(New Rectangle(0, 0, Panels(0).Width, Me.Height))
            End If
            m_TempStatus = s
            m_Action = Actions.SetTempStatus
            Me.Invalidate(New Rectangle(0, 0, Panels(0).Width, Me.Height))
        End If
    End Sub

    Public Sub SetTempStatusWithColor(ByVal s As String, ByVal color As Color)
        ' The color is stored before the text check, so it changes even when s is empty.
        m_color = color
        If s = "" Then
            m_Action = Actions.None
        Else
            If m_TempStatus <> s Then
                m_StatusBlend = 0
                m_AlphaTimer.Enabled = False
                m_Action = Actions.None
                m_TempStatus = ""
                m_BlendRed = Nothing
                m_BlendGreen = Nothing
                m_BlendBlue = Nothing
                m_ShadowRed = Nothing
                m_ShadowGreen = Nothing
                m_ShadowBlue = Nothing
            End If
            m_TempStatus = s
            m_Action = Actions.SetTempStatus
            Me.Invalidate(New Rectangle(0, 0, Panels(0).Width, Me.Height))
        End If
    End Sub

    Public Sub SetStatus(ByVal s As String)
        ' The permanent text is what the hold timer falls back to after a temporary message.
        ' Non-empty text also cancels any temporary message and its fade.
        m_Status = s
        If s <> "" Then
            m_StatusBlend = 0
            m_AlphaTimer.Enabled = False
            m_Action = Actions.None
            m_TempStatus = ""
            m_BlendRed = Nothing
            m_BlendGreen = Nothing
            m_BlendBlue = Nothing
            m_ShadowRed = Nothing
            m_ShadowGreen = Nothing
            m_ShadowBlue = Nothing
            Me.Invalidate(New Rectangle(0, 0, Panels(0).Width, Me.Height))
            ' Invalidate only queues a repaint, so the paint below sees this action rather than
            ' None.
            m_Action = Actions.SetStatus
        Else
            m_Action = Actions.None
        End If
        ' Refresh paints at once, and the progress bar is refreshed after it so it is redrawn over
        ' the panel.
        Me.Refresh()
        progressBar.Refresh()
    End Sub
    'setting status
    Public Sub SetStatusWithColor(ByVal s As String, ByVal color As Color)
        m_Status = s
        ' The color applies to the permanent text and also becomes the color of later temporary
        ' messages.
        m_color = color
        If s <> "" Then
            m_StatusBlend = 0
            m_AlphaTimer.Enabled = False
            m_Action = Actions.None
            m_TempStatus = ""
            m_BlendRed = Nothing
            m_BlendGreen = Nothing
            m_BlendBlue = Nothing
            m_ShadowRed = Nothing
            m_ShadowGreen = Nothing
            m_ShadowBlue = Nothing
            Me.Invalidate(New Rectangle(0, 0, Panels(0).Width, Me.Height))
            m_Action = Actions.SetStatus
        Else
            m_Action = Actions.None
        End If
        Me.Refresh()
        progressBar.Refresh()
    End Sub
    'getting status
    Public Function GetStatus() As String
        ' Returns the permanent text only, never a temporary message.
        GetStatus = m_Status
    End Function

    Dim m_Action As Actions
    Dim m_Percent As Integer
    Dim m_Status As String
    Dim m_TempStatus As String
    Dim m_StatusTime As Integer


    Public Sub SetObject(ByVal objectName As String)
        ' A non-empty name switches SetPanelsWidth to its second layout, which shrinks panel 0 to
        ' 30% and gives panel 4 13%.
        Me.Panels(4).Text = objectName
        SetPanelsWidth()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' In unskinned mode the base paint runs, which raises DrawItem for the owner-drawn panel
        ' 0.
        If Not SkinManager.ApplySkin Then
            MyBase.OnPaint(e)
            Exit Sub
        End If
        mySkinManager.DrawControl(CType(0, SkinManager.Style), e.Graphics)
        Select Case m_Action
            Case Actions.SetStatus
                Dim mySBbrush As New SolidBrush(m_color)
                ' The text is centered vertically; with a height of 22 and a text height of 13,
                ' the top is at (22 − 13) / 2 = 4.5.
                Dim mySize As SizeF = GraphicsHelper.MeasureString(m_Status, Font)
                e.Graphics.DrawString(m_Status, Font, mySBbrush, _
                                        New RectangleF(5, (Me.Height - mySize.Height) / 2, mySize.Width, mySize.Height), _
                                        New StringFormat())
                mySBbrush.Dispose()
            Case Actions.SetTempStatus
                Dim mySBbrush As New SolidBrush(m_color)
                Dim mySize As SizeF = GraphicsHelper.MeasureString(m_TempStatus, Font)
                e.Graphics.DrawString(m_TempStatus, Font, mySBbrush, _
                                      New RectangleF(5, (Me.Height - mySize.Height) / 2, mySize.Width, mySize.Height), _
                                      New StringFormat())
                mySBbrush.Dispose()
                ' Each skinned paint with a temporary message active starts the hold timer again.
                SBTimer.Enabled = True
        End Select
    End Sub

End Class
