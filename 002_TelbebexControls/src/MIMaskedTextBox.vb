''' <summary>
''' Represents a masked text box control
''' </summary>
Public Class MIMaskedTextBox : Inherits MaskedTextBox

    ''' <summary>
    ''' Creates a new instance of the MIMaskedTextBox class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        If SkinManager.ApplySkin Then
            Me.BackColor = SkinManager.TextBoxBackColor
            Me.ForeColor = SkinManager.TextBoxForeColor
        End If
        ' SkinChanged is shared. Dispose removes this handler so the event does not keep a
        ' disposed box alive.
        AddHandler SkinManager.SkinChanged, AddressOf RepaintControl
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler SkinManager.SkinChanged, AddressOf RepaintControl
        End If
        MyBase.Dispose(disposing)
    End Sub


    'Handles the control  adjustements from the Appearance Manager.
    Private Sub RepaintControl(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Without a skin the box falls back to a white background and black text.
        If SkinManager.ApplySkin = True Then
            Me.BackColor = SkinManager.TextBoxBackColor
            Me.ForeColor = SkinManager.TextBoxForeColor
        Else
            Me.BackColor = Color.White
            Me.ForeColor = Color.Black
        End If
        Me.Invalidate()
    End Sub

End Class
