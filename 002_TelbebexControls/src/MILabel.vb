''' <summary>
''' A double-buffered label that owns a SkinManager and follows the shared SkinChanged event. On
''' each change it takes its fore colour from the skin, or falls back to the system control-text
''' colour, then invalidates. Reparenting with skinning on also reapplies the skin colour. Dispose
''' unhooks the event and disposes the SkinManager.
''' </summary>
Public Class MILabel
    Inherits System.Windows.Forms.Label
    Private mySkinManager As SkinManager

    Public Sub New()
        MyBase.New()
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.Selectable Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
        mySkinManager = New SkinManager(Me)
        'add handler
        AddHandler SkinManager.SkinChanged, AddressOf RepaintControl
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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

    Private Sub RepaintControl(ByVal sender As Object, ByVal e As EventArgs)
        If (SkinManager.ApplySkin) Then
            mySkinManager.SetLabelForeColor()
        Else
            Me.ForeColor = SystemColors.ControlText
        End If
        ' Repaints at once so the new fore colour shows without waiting for another invalidation.
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
        If SkinManager.ApplySkin Then
            Me.FlatStyle = FlatStyle.Standard
            ' mySkinManager is Nothing after Dispose, which can still raise a parent change.
            If (mySkinManager IsNot Nothing) Then
                mySkinManager.SetLabelForeColor()
            End If
        End If
        MyBase.OnParentChanged(e)
    End Sub

End Class
