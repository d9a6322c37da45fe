' A FlowLayoutPanel that paints itself through its own SkinManager when SkinManager.ApplySkin is
' set, and uses the system control color when it is not. In both cases it then fills an optional
' highlight rectangle with a brush supplied by the caller. When the panel gets a parent, it
' restyles its MIButton and MILabel children to fit the skin. The SkinManager is created in the
' constructor and released in Dispose.
Imports System.Drawing.Drawing2D

Public Class MIFlowLayoutPanel
    Inherits FlowLayoutPanel
    ''' ***********************************************************************************************
    ''' ********   Skin properties   ******************************************************************
    ''' ***********************************************************************************************
    Private Style As SkinManager.Style
    Private mySkinManager As SkinManager

    ''' ***********************************************************************************************
    ''' ********   Control properties   ***************************************************************
    ''' ***********************************************************************************************

    Public Property Brush As System.Drawing.Drawing2D.LinearGradientBrush
    ''' <summary>
    ''' Drawn only when Brush is also set, in the panel's client coordinates; set to Nothing to hide
    ''' the highlight.
    ''' </summary>
    Public Property SelectedRectangle As Rectangle?

    Public Sub New()
        ' Change control style to hendle custom draw
        If SkinManager.ApplySkin Then
            ' UserPaint with AllPaintingInWmPaint makes OnPaint draw the background too, so the
            ' skin covers the whole surface; ResizeRedraw repaints all of it on resize.
            SetStyle(ControlStyles.UserPaint Or _
                     ControlStyles.AllPaintingInWmPaint Or _
                     ControlStyles.ResizeRedraw Or _
                     ControlStyles.Selectable Or _
                     ControlStyles.DoubleBuffer, True)
            SetStyle(ControlStyles.Opaque, False)
        End If
        mySkinManager = New SkinManager(Me)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (mySkinManager Is Nothing) Then
                mySkinManager.Dispose()
                ' Cleared so a second Dispose call skips it.
                mySkinManager = Nothing
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If SkinManager.ApplySkin Then
            mySkinManager.DrawControl(Style, e.Graphics)
            ' Base painting runs after the skin, so Paint handlers draw over it.
            MyBase.OnPaint(e)
        Else
            Me.BackColor = SystemColors.Control
            MyBase.OnPaint(e)
        End If
        ' Filled last, so the highlight sits above the skin and any Paint handler output.
        If Brush IsNot Nothing AndAlso SelectedRectangle.HasValue Then
            e.Graphics.FillRectangle(Brush, SelectedRectangle.GetValueOrDefault)
        End If
    End Sub

    Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
        If SkinManager.ApplySkin Then
            ' Only children present at this moment are restyled; controls added later keep their
            ' own settings.
            For Each Child As Control In Me.Controls
                If TypeOf Child Is MIButton Then
                    If mySkinManager.IsButtonTransparent Then
                        ' Keeps the RGB but sets alpha to 0, e.g. (255,200,100,50) becomes
                        ' (0,200,100,50), so the skin shows through.
                        DirectCast(Child, MIButton).BackColor = Color.FromArgb(0, Child.BackColor)
                    End If
                    DirectCast(Child, MIButton).FlatStyle = System.Windows.Forms.FlatStyle.Standard
                End If
                If TypeOf Child Is MILabel Then
                    DirectCast(Child, MILabel).FlatStyle = System.Windows.Forms.FlatStyle.Standard
                    DirectCast(Child, MILabel).BackColor = Color.FromArgb(0, Child.BackColor)
                End If
            Next
        End If
        MyBase.OnParentChanged(e)
    End Sub

End Class
