' Paints a check box through SkinManager when skinning is on, and otherwise leaves painting to the
' base CheckBox. A Style flag set tracks the enabled, focused, hovered and checked states. Each
' state event sets its flag with Or when the state turns on and applies Xor when it turns off,
' then invalidates, so OnPaint passes the current flags to DrawControl.
Option Explicit On

Partial Public Class MICheckBox
    Inherits CheckBox
    Dim Style As SkinManager.Style
    Private mySkinManager As SkinManager

    Public Sub New()
        ' UserPaint and AllPaintingInWmPaint send all drawing through OnPaint, and DoubleBuffer
        ' avoids flicker. SupportsTransparentBackColor permits the zero-alpha back color that is
        ' set when the control becomes visible.
        SetStyle(ControlStyles.SupportsTransparentBackColor Or _
                ControlStyles.Selectable Or _
                ControlStyles.AllPaintingInWmPaint Or _
                ControlStyles.ResizeRedraw Or _
                ControlStyles.UserPaint Or _
                ControlStyles.DoubleBuffer, _
                True)
        SetStyle(ControlStyles.Opaque, False)
        InitializeComponent()
        If Me.Enabled = True Then
            Style = Style Or SkinManager.Style.Enabled
        Else
            Style = Style Xor SkinManager.Style.Enabled
        End If

        mySkinManager = New SkinManager(Me)
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)
        Style = Style Or SkinManager.Style.Selected
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        MyBase.OnLostFocus(e)
        Style = Style Xor SkinManager.Style.Selected
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        MyBase.OnMouseEnter(e)
        Style = Style Or SkinManager.Style.Hover
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        Style = Style Xor SkinManager.Style.Hover
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' With skinning off the base CheckBox draws itself; with it on, none of the base painting
        ' runs.
        If SkinManager.ApplySkin = False Then
            MyBase.OnPaint(e)
            Return
        End If
        mySkinManager.DrawControl(Style, e.Graphics)
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        MyBase.OnEnabledChanged(e)
        If Me.Enabled = True Then
            Style = Style Or SkinManager.Style.Enabled
        Else
            Style = Style Xor SkinManager.Style.Enabled
        End If
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnCheckedChanged(ByVal e As EventArgs)
        MyBase.OnCheckedChanged(e)
        If Me.Checked = True Then
            Style = Style Or SkinManager.Style.Checked
        Else
            Style = Style Xor SkinManager.Style.Checked
        End If
        Me.Invalidate()
    End Sub

    Private Sub MICheckBox_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Only when skinning is on does the control get a standard flat style and a fully
        ' transparent copy of its back color.
        If SkinManager.ApplySkin = False Then Return
        Me.FlatStyle = FlatStyle.Standard
        Me.BackColor = Color.FromArgb(0, Me.BackColor)
    End Sub


End Class
