Imports System.Drawing.Drawing2D

Namespace TaskPane
''' <summary>
''' Side pane of task frames under a caption bar with a close cross. The frames are stacked in
''' their order under the caption bar, as wide as the pane less the pads.
''' </summary>
Partial Public Class MITaskPane

#Region "Privte Members"
    Private Const FRAME_PAD As Integer = 8
    Private Const CORNER As Integer = 8
    Private m_captionBar As MainCaptionBar
    Private m_cornerStyle As TaskFrameCornerStyle = TaskFrameCornerStyle.Rounded
#End Region

#Region "Properties"
    ''' <summary>
    ''' Shape of the outline drawn round each frame. SystemDefault draws none.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.DefaultValue(GetType(TaskFrameCornerStyle), "Rounded")> _
    Public Property CornerStyle() As TaskFrameCornerStyle
        Get
            Return m_cornerStyle
        End Get
        Set(ByVal value As TaskFrameCornerStyle)
            m_cornerStyle = value
            Invalidate()
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Puts the caption bar at the top and the visible frames under it, FRAME_PAD apart.
    ''' Scrolling moves them all.
    ''' </summary>
    Friend Sub layoutAllFrames()
        Dim y As Integer = AutoScrollPosition.Y
        m_captionBar.SetBounds(0, y, ClientSize.Width, m_captionBar.Height)
        y += m_captionBar.Height + FRAME_PAD
        For Each ctl As Control In Controls
            If TypeOf ctl Is TaskFrame AndAlso ctl.Visible Then
                ctl.SetBounds(FRAME_PAD, y, ClientSize.Width - 2 * FRAME_PAD, ctl.Height)
                y += ctl.Height + FRAME_PAD
            End If
        Next
        Invalidate()
    End Sub

    Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
        MyBase.OnLayout(levent)
        ' The caption bar's constructor adds it to the pane before m_captionBar is set.
        If m_captionBar IsNot Nothing Then layoutAllFrames()
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        m_captionBar.Text = Me.Text
        m_captionBar.Refresh()
    End Sub

    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        MyBase.OnFontChanged(e)
        m_captionBar.setFontInternal(Me.Font)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If m_cornerStyle = TaskFrameCornerStyle.SystemDefault Then Return
        For Each ctl As Control In Controls
            If TypeOf ctl Is TaskFrame AndAlso ctl.Visible Then
                ' The outline runs 2 px outside the frame, inside the pad.
                Dim r As Rectangle = ctl.Bounds
                r.Inflate(2, 2)
                Using path As New GraphicsPath
                    If m_cornerStyle = TaskFrameCornerStyle.Rounded Then
                        path.AddArc(r.X, r.Y, CORNER, CORNER, 180, 90)
                        path.AddArc(r.Right - CORNER, r.Y, CORNER, CORNER, 270, 90)
                        path.AddArc(r.Right - CORNER, r.Bottom - CORNER, CORNER, CORNER, 0, 90)
                        path.AddArc(r.X, r.Bottom - CORNER, CORNER, CORNER, 90, 90)
                        path.CloseFigure()
                    Else
                        path.AddRectangle(r)
                    End If
                    e.Graphics.DrawPath(SystemPens.ControlDark, path)
                End Using
            End If
        Next
    End Sub
End Class
End Namespace
