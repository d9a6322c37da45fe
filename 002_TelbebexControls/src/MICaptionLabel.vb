Imports Telbebex.Common

''' <summary>
''' Label that draws its text twice to give a drop shadow. It uses skin colors or fixed fallbacks.
''' </summary>
Public Class MICaptionLabel
    Inherits System.Windows.Forms.Label

    Public Sub New()
        'Prevent Flickering
        MyBase.New()
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.Selectable Or ControlStyles.SupportsTransparentBackColor Or ControlStyles.DoubleBuffer, True)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim gr As System.Drawing.Brush
        Dim tr As System.Drawing.Brush

        If SkinManager.ApplySkin Then
            gr = New SolidBrush(SkinManager.CaptionLabelBehindColor)
            tr = New SolidBrush(SkinManager.CaptionLabelFrontColor)
        Else
            gr = New SolidBrush(Color.Thistle)
            tr = New SolidBrush(Color.DimGray)
        End If

        Dim style As System.Drawing.StringFormat = StringFormat.GenericDefault
        style.Alignment = System.Drawing.StringAlignment.Near
        ' The shadow pass goes first, offset 2 px right and down, so the front pass at 0,0 covers
        ' it.
        e.Graphics.DrawString(Me.Text, Me.Font, gr, 2, 2, style)
        e.Graphics.DrawString(Me.Text, Me.Font, tr, 0, 0, style)
        ' Both brushes are created on every paint, so they are released here each time.
        gr.Dispose()
        tr.Dispose()
    End Sub
End Class
