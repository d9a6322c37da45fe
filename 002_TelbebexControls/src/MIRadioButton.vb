' A radio button that is painted by a SkinManager built for it whenever SkinManager.ApplySkin is
' set, and by the base class otherwise. Its Style flags record the enabled, focus, hover and
' checked states. Event overrides set each flag with Or and clear it with Xor, then invalidate, so
' the next OnPaint gets the current state. When skinning is on, making the button visible switches
' it to the standard flat style and a fully transparent back colour.
Imports System.Windows.Forms

Partial Public Class MIRadioButton
    Inherits RadioButton

#Region " Member Variables "

    'Характерни състояния на бутона - видим, позволено е ввеждане, избран, ...
    Dim Style As SkinManager.Style
    'Member for SkinManager class
    Private mySkinManager As SkinManager

#End Region

#Region " Private "

    Private Sub MIRadioButton_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If SkinManager.ApplySkin Then
            Me.FlatStyle = Windows.Forms.FlatStyle.Standard
            'Задава прозрачен фон
            Me.BackColor = Color.FromArgb(0, BackColor)
        End If
    End Sub

#End Region

#Region " Public "

    Public Sub New()
        MyBase.New()

        ' UserPaint routes all painting through OnPaint, so the skinned drawing replaces the
        ' system look.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable _
        Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
        'Блокира прерисуването на фона на контрола
        SetStyle(ControlStyles.Opaque, False)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        If Enabled Then
            Style = Style Or SkinManager.Style.Enabled
        Else
            Style = Style Xor SkinManager.Style.Enabled
        End If

        'Initialize SkinManager object
        mySkinManager = New SkinManager(Me)
    End Sub

#End Region

#Region " Protected "
    Protected Overloads Overrides Sub OnGotFocus(ByVal e As EventArgs)
        MyBase.OnGotFocus(e)
        Style = Style Or SkinManager.Style.Selected
        Me.Invalidate()
    End Sub
    Protected Overloads Overrides Sub OnLostFocus(ByVal e As EventArgs)
        MyBase.OnLostFocus(e)
        ' Xor clears the Selected bit only because OnGotFocus set it, so this relies on focus
        ' events arriving in pairs. The same holds for Hover on mouse leave.
        Style = Style Xor SkinManager.Style.Selected
        Me.Invalidate()
    End Sub
    Protected Overloads Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        MyBase.OnMouseEnter(e)
        Style = Style Or SkinManager.Style.Hover
        Me.Invalidate()
    End Sub
    Protected Overloads Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        MyBase.OnMouseLeave(e)
        Style = Style Xor SkinManager.Style.Hover
        Me.Invalidate()
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        If Not SkinManager.ApplySkin Then
            MyBase.OnPaint(e)
            Exit Sub
        Else
            ' SkinManager draws the whole control from the Style flags passed here, so the flags
            ' must be up to date before each repaint.
            mySkinManager.DrawControl(Style, e.Graphics)
            Exit Sub
        End If

    End Sub
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        If Enabled Then
            Style = Style Or SkinManager.Style.Enabled
        Else
            Style = Style Xor SkinManager.Style.Enabled
        End If
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Сетва бит Checked
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnCheckedChanged(ByVal e As System.EventArgs)
        'Сет и remove бита на Checked
        If Checked Then
            Style = Style Or SkinManager.Style.Checked
        Else
            Style = Style Xor SkinManager.Style.Checked
        End If
        Me.Invalidate()
        ' The base call comes after the Checked bit is updated, so CheckedChanged handlers run
        ' with Style already matching the new state.
        MyBase.OnCheckedChanged(e)
    End Sub

#End Region

End Class
