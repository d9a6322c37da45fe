' A label that paints its own text twice for a drop shadow: first with a behind brush offset two
' pixels right and down, then with a front brush at the origin. Colours come from SkinManager when
' skinning is on, otherwise fixed Thistle and DimGray.
Imports Telbebex.Common

Public Class MICaptionLabel
    Inherits System.Windows.Forms.Label

    Public Sub New()
        'Prevent Flickering
        MyBase.New()
        ' UserPaint makes OnPaint below do all text drawing, and DoubleBuffer with
        ' AllPaintingInWmPaint keeps the two passes from flickering.
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.Selectable Or ControlStyles.SupportsTransparentBackColor Or ControlStyles.DoubleBuffer, True)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim behindBrush As System.Drawing.Brush
        Dim frontBrush As System.Drawing.Brush

        If SkinManager.ApplySkin Then
            behindBrush = New SolidBrush(SkinManager.CaptionLabelBehindColor)
            frontBrush = New SolidBrush(SkinManager.CaptionLabelFrontColor)
        Else
            behindBrush = New SolidBrush(Color.Thistle)
            frontBrush = New SolidBrush(Color.DimGray)
        End If

        Dim style As System.Drawing.StringFormat = StringFormat.GenericDefault
        style.Alignment = System.Drawing.StringAlignment.Near
        ' The shadow pass must come first so the front pass lies over it. Both brushes are
        ' disposed after drawing.
        e.Graphics.DrawString(Me.Text, Me.Font, behindBrush, 2, 2, style)
        e.Graphics.DrawString(Me.Text, Me.Font, frontBrush, 0, 0, style)
        behindBrush.Dispose()
        frontBrush.Dispose()
    End Sub
End Class
