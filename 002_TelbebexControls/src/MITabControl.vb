''' <summary>
''' Tab control that lets the base class paint first and then draws the skin over it.
''' </summary>
Public Class MITabControl
    Public Sub New()
        MyBase.New()
        SetStyle(ControlStyles.UserPaint Or _
                 ControlStyles.AllPaintingInWmPaint Or _
                 ControlStyles.OptimizedDoubleBuffer, True)

        InitializeComponent()
        ' Enabled is read only once, at construction.
        If Enabled Then
            style = style Or SkinManager.Style.Enabled
        Else
            style = style Xor SkinManager.Style.Enabled
        End If
        mySkinManager = New SkinManager(Me) 'Initialize the skin manager helper
    End Sub

    Private Style As SkinManager.Style 'Declare the ctrl to paint as the base class SkinManager
    Dim mySkinManager As SkinManager 'Declare the skin manager helper 

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e) 'definning the default painting

        mySkinManager.DrawControl(style, e.Graphics) 'The specific code of the current control
    End Sub

    ''' <summary>
    ''' Returns the tab page under the current mouse cursor, or Nothing if there is none. It reads
    ''' Cursor.Position at call time, not from event arguments.
    ''' </summary>
    Public Function TestTab() As TabPage
        For i As Integer = 0 To TabCount - 1
            If GetTabRect(i).Contains(PointToClient(Cursor.Position)) Then
                Return TabPages(i)
            End If
        Next
        Return Nothing
    End Function
End Class
