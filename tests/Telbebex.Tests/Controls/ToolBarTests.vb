Imports System.Globalization
Imports System.Threading
Imports Telbebex.Controls

''' <summary>
''' The dockable tool bar in a form: clicks, docking by dragging, and the customize dialog.
''' </summary>
Public Class ToolBarTests

    ''' <summary>
    ''' Registers three buttons: btn0 and btn1 are defaults (i &lt; 2), but the bar is given btn0
    ''' and btn2, so a reset visibly changes the set. The bar is moved to (200, 150) after the form
    ''' is shown, and pending messages are pumped before it is returned.
    ''' </summary>
    Private Shared Function ShowBar(ByVal f As Form) As MIDockableToolBar
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("bg-BG")
        f.Size = New Size(600, 400)
        Dim images As New ImageList With {.ImageSize = New Size(32, 32), .ColorDepth = ColorDepth.Depth32Bit}
        Dim bar As New MIDockableToolBar With {.Text = "Инструменти"}
        f.Controls.Add(bar)
        For i As Integer = 0 To 2
            images.Images.Add(New Bitmap(32, 32))
            bar.AllButtons.Add(New MIToolBarButton With {.Name = "btn" & i, .CategoryName = "Файл", .DisplayText = "Бутон " & i, .ImageIndex = i, .IsDefault = i < 2})
        Next
        bar.ImageList = images
        bar.AddButton("btn0")
        bar.AddButton("btn2")
        f.Show()
        bar.Location = New Point(200, 150)
        Pump()
        Return bar
    End Function

    ''' <summary>
    ''' A drag from (x, y) of the bar by (dx, dy), the pointer moving in ten steps.
    ''' </summary>
    Private Shared Sub Drag(ByVal bar As Control, ByVal x As Integer, ByVal y As Integer, ByVal dx As Integer, ByVal dy As Integer)
        ' The real cursor is moved, and every move event is given a client point recomputed from
        ' it, because the bar itself can move or redock during the drag. With dy = -150 the steps
        ' are -15, -30 and so on, ending exactly at -150.
        Dim start As Point = bar.PointToScreen(New Point(x, y))
        Cursor.Position = start
        Raise(bar, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        For i As Integer = 1 To 10
            Cursor.Position = New Point(start.X + dx * i \ 10, start.Y + dy * i \ 10)
            Dim p As Point = bar.PointToClient(Cursor.Position)
            Raise(bar, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, p.X, p.Y, 0))
        Next
        Dim q As Point = bar.PointToClient(Cursor.Position)
        Raise(bar, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, q.X, q.Y, 0))
    End Sub

    <Fact>
    Public Sub ButtonsRaiseButtonClickAndTheBarDocksAtAnEdgeAndFloatsAway()
        Using f As New Form
            Dim bar As MIDockableToolBar = ShowBar(f)
            Dim clicked As New List(Of String)
            AddHandler bar.ButtonClick, Sub(s, e) clicked.Add(e.Button.Name)
            Dim tb As ToolBar = bar.ToolBar
            ' The bar holds btn0 and btn2, so Buttons(1) is btn2, and a press and release 5 px
            ' inside it must report that name.
            Dim r As Rectangle = tb.Buttons(1).Rectangle
            Raise(tb, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, r.X + 5, r.Y + 5, 0))
            Raise(tb, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, r.X + 5, r.Y + 5, 0))
            Assert.Equal({"btn2"}, clicked.ToArray)

            ' Dragging up 150 from y = 150 brings the bar to the form's top edge, where it docks
            ' and stretches to the client width.
            Drag(bar, 60, 8, 0, -150)
            Assert.Equal(DockStyle.Top, bar.Dock)
            Assert.Equal(f.ClientSize.Width, bar.Width)
            ' Dragging 200 right and 200 down takes the bar away from the edge; it floats again at
            ' its default floating width.
            Drag(bar, 2, 10, 200, 200)
            Assert.Equal(DockStyle.None, bar.Dock)
            Assert.Equal(bar.DefaultFloatingSize.Width, bar.Width)
        End Using
    End Sub

    ''' <summary>
    ''' A bar in a panel of a form away from the screen's corner docks at the panel's top.
    ''' </summary>
    <Fact>
    Public Sub BarInAPanelDocksAtThePanelsEdge()
        ' Placing the form away from the screen corner makes the panel's, form's and screen's
        ' coordinates all differ, so docking must use the panel's edge.
        Using f As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(150, 120)}
            Dim bar As MIDockableToolBar = ShowBar(f)
            Dim panel As New Panel With {.Bounds = New Rectangle(20, 20, 540, 320)}
            f.Controls.Add(panel)
            panel.Controls.Add(bar)
            bar.Location = New Point(200, 150)
            Pump()
            ' The bar moves from y = 150 up by 150 to the panel's top, not the form's.
            Drag(bar, 60, 8, 0, -150)
            Assert.Equal(DockStyle.Top, bar.Dock)
        End Using
    End Sub

    <Fact>
    Public Sub CustomizeDialogChangesDockSizeVisibilityTooltipsAndResetsTheButtons()
        Using f As New Form
            Dim bar As MIDockableToolBar = ShowBar(f)
            ' This handler applies the dialog's visibility itself; the hidden bar checked after
            ' unticking chbShowToolBar comes through it.
            AddHandler bar.VisibleChangedFromCustomize, Sub(s, e) bar.Visible = e.Visible
            Dim resets As Integer
            AddHandler bar.ToolBarReset, Sub(s, e) resets += 1
            bar.ShowCustomizeForm()
            Pump()
            Dim dlg As Form = Application.OpenForms("CustomizeButtonsForm")

            ' Dock index 1 is Bottom.
            CType(Find(dlg, "cmbDock"), ComboBox).SelectedIndex = 1
            Assert.Equal(DockStyle.Bottom, bar.Dock)
            CType(Find(dlg, "chbSmallIcons"), CheckBox).Checked = True
            ' Small icons switch the images to 16 x 16 and make the bar 24 high.
            Assert.Equal(New Size(16, 16), bar.ToolBar.ImageSize)
            Assert.Equal(24, bar.Height)
            CType(Find(dlg, "chbShowTooltips"), CheckBox).Checked = False
            Assert.False(bar.ToolBar.ShowToolTips)
            CType(Find(dlg, "chbShowToolBar"), CheckBox).Checked = False
            Assert.False(bar.Visible)

            ' Reset fires ToolBarReset once and restores the default buttons btn0 and btn1 in
            ' place of btn0 and btn2.
            Click(dlg, "btnReset")
            Assert.Equal(1, resets)
            Assert.Equal({"btn0", "btn1"}, bar.ToolBar.Buttons.Cast(Of ToolBarButton).Select(Function(b) b.Name).ToArray)
            Click(dlg, "btnClose")
            Pump()
            ' Once closed, the dialog is no longer among the open forms.
            Assert.Null(Application.OpenForms("CustomizeButtonsForm"))
        End Using
    End Sub

    ''' <summary>
    ''' The drop and the drag off the bar that the dialog's list and text ask for: a dropped
    ''' button goes before the button under the pointer, once only; a bar button released off the
    ''' bar is removed and reported.
    ''' </summary>
    <Fact>
    Public Sub DroppedButtonIsInsertedOnceAndADraggedOffButtonIsRemoved()
        Using f As New Form
            Dim bar As MIDockableToolBar = ShowBar(f)
            Dim resets As Integer
            AddHandler bar.ToolBarReset, Sub(s, e) resets += 1
            Dim tb As ToolBar = bar.ToolBar
            bar.ShowCustomizeForm()
            Pump()
            ' AllButtons(1) is btn1, which is not on the bar. The drop point, in screen
            ' coordinates, is 3 px into btn2, so btn1 goes in before it.
            Dim dropped As MIToolBarButton = bar.AllButtons(1)
            Dim target As Point = tb.PointToScreen(New Point(tb.Buttons(1).Rectangle.X + 3, 5))
            ' The same drop twice must still leave a single btn1.
            For i As Integer = 1 To 2
                Raise(tb, "OnDragDrop", New DragEventArgs(New DataObject(dropped), 0, target.X, target.Y, DragDropEffects.Move, DragDropEffects.Move))
            Next
            Assert.Equal({"btn0", "btn1", "btn2"}, tb.Buttons.Cast(Of ToolBarButton).Select(Function(b) b.Name).ToArray)

            Dim r As Rectangle = tb.Buttons(0).Rectangle
            Raise(tb, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, r.X + 3, r.Y + 3, 0))
            ' The release is 40 px below the bar, off it, so btn0 is removed, and the removal is
            ' reported as one ToolBarReset.
            Raise(tb, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, r.X + 3, tb.Height + 40, 0))
            Assert.Equal({"btn1", "btn2"}, tb.Buttons.Cast(Of ToolBarButton).Select(Function(b) b.Name).ToArray)
            Assert.Equal(1, resets)
            ' The dialog is closed explicitly, since it stays open after the form's own controls
            ' are handled.
            Application.OpenForms("CustomizeButtonsForm").Close()
        End Using
    End Sub

End Class
