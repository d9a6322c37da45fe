''' <summary>
''' A ComboBox that, while the shared SkinManager skin is on, draws its own items and paints the
''' skin's combo box style over the control after each WM_PAINT. When the skin is off, it returns to
''' default drawing and colors. It creates its own SkinManager when the control is created and
''' subscribes to the static SkinChanged event to recolor and invalidate. On Dispose it unsubscribes
''' and disposes that manager and its tooltip. The drop-down widens to fit the widest item text, and
''' hovering shows a tooltip only when the text is wider than the visible area.
''' </summary>
Public Class MIComboBox
    Inherits ComboBox

    Private mySkinManager As SkinManager
    Private myToolTip As New ToolTip With {.InitialDelay = 0}

    Protected Overrides Sub OnCreateControl()
        Me.mySkinManager = New SkinManager(Me)
        ' Owner-draw mode sends item painting to OnDrawItem only while skinning; otherwise the
        ' system draws the items.
        If SkinManager.ApplySkin Then Me.DrawMode = DrawMode.OwnerDrawFixed Else Me.DrawMode = DrawMode.Normal
        Me.ItemHeight = Me.PreferredHeight - 6

        AddHandler SkinManager.SkinChanged, AddressOf RepaintControl
        ' Applies the current colors at once instead of waiting for the first skin change.
        Me.RepaintControl(Nothing, EventArgs.Empty)
    End Sub

    <DebuggerStepThrough()>
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Base processing runs first, so the skin drawing in the WM_PAINT case lands on top of the
        ' default painting.
        MyBase.WndProc(m)

        Const WM_PAINT As Integer = &HF

        Select Case m.Msg

            Case WM_PAINT
                If Me.DropDownStyle = ComboBoxStyle.Simple OrElse Not SkinManager.ApplySkin Then Exit Select
                Using g As Graphics = Me.CreateGraphics()
                    mySkinManager.DrawControl(SkinManager.Style.ComboBox, g) : End Using

        End Select
    End Sub

    Private Sub RepaintControl(sender As Object, e As EventArgs)
        ' In a single-line If, the colon puts both color assignments under Else, so ForeColor is
        ' reset only when the skin is off.
        If SkinManager.ApplySkin Then Me.BackColor = SkinManager.TextBoxBackColor Else Me.BackColor = Color.White : Me.ForeColor = Color.Black
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
        e.DrawBackground()

        ' Index is -1 when there is no item to draw, and the check keeps Items(e.Index) in range.
        If e.Index > -1 AndAlso e.Index < Items.Count Then
            Dim text As String = Nothing
            Dim foreColor As Color = If(Me.Enabled, e.ForeColor, Color.LightGray)
            Dim alignment As StringAlignment = If(Me.RightToLeft = RightToLeft.Yes, StringAlignment.Far, StringAlignment.Near)

            ' FilterItemOnProperty resolves DisplayMember, so the drawn text matches what a bound
            ' list would show.
            Dim d As Object = FilterItemOnProperty(Items(e.Index), Me.DisplayMember) : If d IsNot Nothing Then text = d.ToString()

            Using b As New SolidBrush(foreColor) : Using s As New StringFormat(StringFormat.GenericDefault) With {.Alignment = alignment}
                    e.Graphics.DrawString(text, e.Font, b, e.Bounds, s) : End Using : End Using
        End If

        e.DrawFocusRectangle()
    End Sub

    Protected Overrides Sub OnMouseHover(e As EventArgs)
        ' With a 120-pixel client width and a 17-pixel scroll bar, text measuring 104 pixels gets
        ' a tooltip, while text measuring 100 pixels clears it.
        myToolTip.SetToolTip(Me, If(Math.Ceiling(Common.GraphicsHelper.MeasureString(Me.Text, Me.Font).Width) > Me.ClientSize.Width - SystemInformation.VerticalScrollBarWidth, Me.Text, String.Empty))
        MyBase.OnMouseHover(e)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            ' Detaching from the static event stops it from keeping this disposed control alive.
            RemoveHandler SkinManager.SkinChanged, AddressOf RepaintControl
            If mySkinManager IsNot Nothing Then mySkinManager.Dispose() : mySkinManager = Nothing
            If myToolTip IsNot Nothing Then myToolTip.Dispose() : myToolTip = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Overrides Sub OnDropDown(e As EventArgs)
        Dim space As Integer = If(SkinManager.ApplySkin, 3, 0)
        Dim scrollBarWidth As Integer = If(Me.Items.Count > Me.MaxDropDownItems, SystemInformation.VerticalScrollBarWidth, 0)
        Dim longestItemSize As SizeF

        Dim d As Object, text As String = Nothing
        ' Starting from the control width means the drop-down is never narrower than the control.
        Dim maxWidth As Single = Me.Width - scrollBarWidth

        For Each item In Me.Items
            d = FilterItemOnProperty(item, Me.DisplayMember) : If d IsNot Nothing Then text = d.ToString()

            longestItemSize = Common.GraphicsHelper.MeasureString(text, Me.Font)
            If longestItemSize.Width + space > maxWidth Then maxWidth = longestItemSize.Width + space
        Next item

        ' For example, width 100 with more items than MaxDropDownItems and a 17-pixel bar starts
        ' at 83; a 120-pixel item plus 3 gives 123, so the drop-down width becomes 140.
        Me.DropDownWidth = Math.Ceiling(maxWidth) + scrollBarWidth
        MyBase.OnDropDown(e)
    End Sub
End Class
