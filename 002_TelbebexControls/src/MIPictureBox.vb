' Skins a picture box the same way the panel controls do. With SkinManager.ApplySkin on, its own
' SkinManager draws the background before the base class paints the image; otherwise the back
' color reverts to the system control color. On reparenting, MIButton and MILabel children get the
' standard flat style and a zero-alpha back color so the skin shows through.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Public Class MIPictureBox
    Inherits PictureBox

    Private Style As SkinManager.Style
    Private mySkinManager As SkinManager

    Public Sub New()
        MyBase.New()
        If SkinManager.ApplySkin Then
            Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable Or ControlStyles.DoubleBuffer, True)
            Me.SetStyle(ControlStyles.Opaque, False)
        End If
        mySkinManager = New SkinManager(Me)
        ' Double buffering is turned on here in both cases, unlike the skin-only control styles
        ' above.
        Me.DoubleBuffered = True
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not mySkinManager Is Nothing Then
                mySkinManager.Dispose()
                mySkinManager = Nothing
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If SkinManager.ApplySkin Then
            mySkinManager.DrawControl(Style, e.Graphics)
        Else
            Me.BackColor = SystemColors.Control
        End If
        ' The base paint runs after the skin, so the image is drawn on top of the skinned
        ' background.
        MyBase.OnPaint(e)
    End Sub

    Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
        If SkinManager.ApplySkin Then
            For Each c As Control In Me.Controls
                If TypeOf (c) Is MIButton Then
                    If mySkinManager.IsButtonTransparent Then
                        CType(c, MIButton).BackColor = System.Drawing.Color.FromArgb(0, c.BackColor)
                    End If
                    CType(c, MIButton).FlatStyle = FlatStyle.Standard
                End If
                If TypeOf (c) Is MILabel Then
                    CType(c, MILabel).FlatStyle = FlatStyle.Standard
                    CType(c, MILabel).BackColor = System.Drawing.Color.FromArgb(0, c.BackColor)
                End If
            Next
        End If
        MyBase.OnParentChanged(e)
    End Sub

End Class
