''' <summary>
''' Two skinnable wrappers for the WinForms SplitContainer and Splitter. If SkinManager.ApplySkin is
''' true at construction, each switches to double-buffered user painting, and each keeps a
''' SkinManager bound to itself that it disposes with the control. The container draws through the
''' skin manager before the base paint. When it gets a new parent, it makes its MIButton and MILabel
''' children transparent with standard flat style. The splitter only takes its back color from the
''' skin setting on each paint.
''' </summary>
Public Class MISplitContainer
    Inherits SplitContainer
    Public Sub New()
        MyBase.New()
        ' ApplySkin is read here only once, so changing it later leaves these style bits alone,
        ' while OnPaint checks it again on every call.
        If SkinManager.ApplySkin Then
            SetStyle(ControlStyles.UserPaint Or _
                     ControlStyles.ResizeRedraw Or _
                     ControlStyles.Selectable Or _
                     ControlStyles.AllPaintingInWmPaint Or _
                     ControlStyles.DoubleBuffer, True)
            SetStyle(ControlStyles.Opaque, False)
        End If

        mySkinManager = New SkinManager(Me)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The helper is released only on an explicit Dispose, and clearing the field makes a
        ' second call skip it.
        If disposing AndAlso mySkinManager IsNot Nothing Then
            mySkinManager.Dispose()
            mySkinManager = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If SkinManager.ApplySkin Then
            ' The skin is drawn first so whatever the base paint draws lands on top of it.
            mySkinManager.DrawControl(style, e.Graphics)
            MyBase.OnPaint(e)
        Else
            BackColor = SystemColors.Control
            MyBase.OnPaint(e)
        End If
    End Sub
    Private Style As SkinManager.Style 'Declare the ctrl to paint as the base class SkinManager
    Dim mySkinManager As SkinManager 'Declare the skin manager helper 

    Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
        'This handles the OnParentChanged event	
        If SkinManager.ApplySkin Then
            ' Only direct children are visited, so controls nested deeper keep their colors and
            ' styles.
            For Each ctrl As Control In Controls
                If TypeOf ctrl Is MIButton Then
                    If mySkinManager.IsButtonTransparent Then
                        ' FromArgb(0, color) keeps the red, green and blue of the current back
                        ' color and sets alpha to 0, which makes it fully transparent over the
                        ' skinned background.
                        DirectCast(ctrl, MIButton).BackColor = Color.FromArgb(0, ctrl.BackColor)
                    End If
                    DirectCast(ctrl, MIButton).FlatStyle = FlatStyle.Standard
                End If
                If TypeOf ctrl Is MILabel Then
                    DirectCast(ctrl, MILabel).FlatStyle = FlatStyle.Standard
                    DirectCast(ctrl, MILabel).BackColor = Color.FromArgb(0, ctrl.BackColor)
                End If
            Next
        End If
        MyBase.OnParentChanged(e)
    End Sub

End Class



Public Class MISplitter
    Inherits Splitter
    Public Sub New()
        MyBase.New()
        If SkinManager.ApplySkin Then
            SetStyle(ControlStyles.UserPaint Or _
                     ControlStyles.ResizeRedraw Or _
                     ControlStyles.Selectable Or _
                     ControlStyles.AllPaintingInWmPaint Or _
                     ControlStyles.DoubleBuffer, True)
            SetStyle(ControlStyles.Opaque, False)
        End If

        mySkinManager = New SkinManager(Me)

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso mySkinManager IsNot Nothing Then
            mySkinManager.Dispose()
            mySkinManager = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If SkinManager.ApplySkin Then
            ' The back color is set again on every paint, so a value a caller assigns is replaced
            ' the next time the splitter draws.
            BackColor = SkinManager.DataGridHeaderBackColor
        Else
            BackColor = SystemColors.Control
        End If
        MyBase.OnPaint(e)
    End Sub

    Private Style As SkinManager.Style  'Declare the ctrl to paint as the base class SkinManager
    Dim mySkinManager As SkinManager 'Declare the skin manager helper 
End Class
