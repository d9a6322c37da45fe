''' <summary>
''' A group box that, while skinning is on, switches to user painting and lets its own SkinManager
''' draw it. Otherwise it copies its parent's background colour and paints as a normal group box. It
''' subscribes to the shared SkinChanged event in the constructor, and Dispose unsubscribes and
''' disposes the SkinManager.
''' </summary>
Public Class MIGroupBox
    Inherits System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Passed as is to DrawControl in OnPaint.
    ''' </summary>
    Private Style As SkinManager.Style
    Private mySkinManager As SkinManager

    Public Sub New()
        If (SkinManager.ApplySkin) Then
            SetStyle(ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
            SetStyle(ControlStyles.Opaque, False)
        End If
        mySkinManager = New SkinManager(Me)
        'add handler
        AddHandler SkinManager.SkinChanged, AddressOf RepaintControl
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Removing the handler from the shared event keeps the event from holding a reference to
        ' this disposed control.
        If disposing Then
            'remove handler
            RemoveHandler SkinManager.SkinChanged, AddressOf RepaintControl
            If Not (mySkinManager Is Nothing) Then
                mySkinManager.Dispose()
                mySkinManager = Nothing
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Runs on each SkinChanged event. It sets the owner-paint styles only when skinning is on, and
    ''' leaves them as they are otherwise.
    ''' </summary>
    Private Sub RepaintControl(ByVal sender As Object, ByVal e As EventArgs)
        If (SkinManager.ApplySkin) Then
            SetStyle(ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
            SetStyle(ControlStyles.Opaque, False)
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        If (SkinManager.ApplySkin) Then
            mySkinManager.DrawControl(Style, e.Graphics)
        Else
            ' Copied before every unskinned paint, so a Parent must be set by the time the box
            ' paints.
            Me.BackColor = Me.Parent.BackColor
            MyBase.OnPaint(e)
        End If
    End Sub

    ''' <summary>
    ''' With skinning on, reparenting resets FlatStyle to Standard.
    ''' </summary>
    Private Sub MIGroupBox_ParentChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ParentChanged
        If SkinManager.ApplySkin Then
            Me.FlatStyle = FlatStyle.Standard
        End If
    End Sub

End Class
