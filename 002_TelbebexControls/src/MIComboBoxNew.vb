' Combo box that paints itself: creating the control sets up owner drawing and a SkinManager,
' which paints the control in OnPaint, while DrawItem draws each item as plain text; the back
' colour is reapplied whenever SkinManager.SkinChanged fires.
Imports Telbebex.Common

Public Class MIComboBoxNew
    Inherits ComboBox

    Private mySkinManager As SkinManager

    Protected Overrides Sub OnCreateControl()
        mySkinManager = New SkinManager(Me)

        SetStyle(ControlStyles.UserPaint Or ControlStyles.DoubleBuffer, True)

        ' Fixed owner draw gives every item the 13 px height and sends item painting to the
        ' DrawItem handler below.
        DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
        ItemHeight = 13

        AddHandler SkinManager.SkinChanged, AddressOf RepaintControl
        ' Called once here so the colour matches the current skin before any change event.
        RepaintControl(Nothing, EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        mySkinManager.DrawControl(SkinManager.Style.SimpleStyle, e.Graphics)
    End Sub

    Private Sub RepaintControl(ByVal sender As Object, ByVal e As EventArgs)
        If SkinManager.ApplySkin Then
            BackColor = SkinManager.TextBoxBackColor
        Else
            BackColor = System.Drawing.SystemColors.Window
        End If
    End Sub

    Private Sub MIComboBoxNew_DrawItem(ByVal sender As System.Object, _
        ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles Me.DrawItem

        ' Index is -1 when no item is to be drawn, so nothing is painted then.
        If e.Index > -1 Then
            Dim brush As New SolidBrush(ForeColor)
            ''fill background
            e.DrawBackground()

            ' draw current  text
            e.Graphics.DrawString(Items(e.Index).ToString(), _
                                   Font, _
                                   brush, _
                                   New RectangleF(e.Bounds.X, e.Bounds.Y, _
                                   e.Bounds.Width, e.Bounds.Height))

            ' draw a focus rectangle if the item has the focus
            e.DrawFocusRectangle()

            ''dispose brush
            brush.Dispose()
        End If
    End Sub
End Class
