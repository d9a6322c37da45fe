''' <summary>
''' A link label that follows the shared SkinChanged event. With skinning on it uses the Standard
''' flat style and the skin's label colour; otherwise it uses a blue link colour. The same choice is
''' made whenever its parent changes. It owns a SkinManager, which Dispose releases.
''' </summary>
Public Class MILinkLabel
    Inherits System.Windows.Forms.LinkLabel
    Private mySkinManager As SkinManager

    Public Sub New()
        MyBase.New()
        mySkinManager = New SkinManager(Me)
        'add handler
        AddHandler SkinManager.SkinChanged, AddressOf RepaintControl
    End Sub

    Private Sub RepaintControl(ByVal sender As Object, ByVal e As EventArgs)
        If (SkinManager.ApplySkin) Then
            Me.FlatStyle = FlatStyle.Standard
            mySkinManager.SetLabelForeColor()
        Else
            ' Only the link colour is reset here, and FlatStyle stays as the skinned branch left
            ' it.
            Me.LinkColor = Color.Blue
        End If
        Me.Invalidate()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (mySkinManager Is Nothing) Then
                mySkinManager.Dispose()
                mySkinManager = Nothing
                ' The handler is removed only while mySkinManager is still set, so a repeated
                ' Dispose does nothing.
                RemoveHandler SkinManager.SkinChanged, AddressOf RepaintControl
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Shadows the base property and passes reads and writes straight through to it.
    ''' </summary>
    Public Shadows Property LinkColor() As System.Drawing.Color
        Get
            Return MyBase.LinkColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.LinkColor = value
        End Set
    End Property

    Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
        If SkinManager.ApplySkin Then
            Me.FlatStyle = FlatStyle.Standard
            ' mySkinManager is Nothing after Dispose, which takes the label from its parent.
            If mySkinManager IsNot Nothing Then mySkinManager.SetLabelForeColor()
        Else
            Me.LinkColor = Color.Blue
        End If
        MyBase.OnParentChanged(e)
    End Sub
End Class
