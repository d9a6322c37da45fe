' Adds skinning to a table layout panel. When SkinManager.ApplySkin is on, the control paints
' itself through a SkinManager it creates in the constructor and disposes along with itself, then
' lets the base class draw; when it is off, the back color resets to the system control color.
' Each time the panel is reparented, MILabel children take a zero-alpha copy of their back color,
' and so do MIButton children when the skin marks buttons transparent.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Public Class MITableLayoutPanel
    Inherits TableLayoutPanel

    Private Style As SkinManager.Style
    Private mySkinManager As SkinManager

    Public Sub New()
        MyBase.New()
        If SkinManager.ApplySkin Then
            Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable Or ControlStyles.DoubleBuffer, True)
            Me.SetStyle(ControlStyles.Opaque, False)
        End If
        mySkinManager = New SkinManager(Me)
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
            MyBase.OnPaint(e)
        Else
            Me.BackColor = SystemColors.Control
            MyBase.OnPaint(e)
        End If
    End Sub

    Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
        If SkinManager.ApplySkin Then
            For Each c As Control In Me.Controls
                If TypeOf (c) Is MIButton Then
                    ' Buttons keep their color unless the skin asks for transparency, but they
                    ' always switch to the standard flat style.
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
