Imports System.ComponentModel
Imports System.Linq
Imports Telbebex.Controls

''' <summary>
''' The skinned controls on a shown form, used as the user or the host uses them.
''' </summary>
Public Class ControlTests

    ''' <summary>
    ''' Types the text as the user does: each key goes through the box's KeyPress handlers, and a
    ''' key they let through lands in the box.
    ''' </summary>
    Private Shared Sub Press(ByVal box As TextBox, ByVal text As String)
        ' Each character is handled on its own, so a handler sees the text typed so far and the
        ' caret just after the previous character.
        For Each ch As Char In text
            ' A fresh event args for each key, so a Handled set for one key does not carry over to
            ' the next.
            Dim e As New KeyPressEventArgs(ch)
            Raise(box, "OnKeyPress", e)
            ' Assigning SelectedText inserts the KeyChar, possibly changed by a handler, at the
            ' caret and replaces any selection, as a real keystroke does.
            If Not e.Handled Then box.SelectedText = e.KeyChar
        Next
    End Sub

    <Fact>
    Public Sub NumbersOnlyBoxKeepsANumber()
        ' The box is put on a shown form so it has a window handle while the NumbersOnly filter
        ' acts on the keys.
        Using f As New Form, box As New MITextBox With {.NumbersOnly = True}
            f.Controls.Add(box)
            f.Show()
            ' Trace: "a" is refused; the first "-" is kept at the start; "1" is kept; the first
            ' "." is kept; "2" is kept; the second "." is refused because a number takes one
            ' point; "3" is kept; the last "-" is refused away from the start. That leaves
            ' "-1.23".
            Press(box, "a-1.2.3-")
            Assert.Equal("-1.23", box.Text)
            ' A lone minus is not a number, so validation turns it into 0 while EnableEmpty is
            ' off.
            box.Text = "-"
            Raise(box, "OnValidating", New CancelEventArgs())
            Assert.Equal("0", box.Text)
            ' With EnableEmpty on, an empty box passes validation and is not turned into 0.
            box.EnableEmpty = True
            box.Text = ""
            Raise(box, "OnValidating", New CancelEventArgs())
            Assert.Equal("", box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub InputHelperTakesOneDecimalSeparatorWhicheverIsTyped()
        Using box As New TextBox
            ' The helper is attached to a plain TextBox, so only the KeyPress handler is tested
            ' and no MITextBox behaviour.
            AddHandler box.KeyPress, AddressOf InputHelper.KeyPress_OnlyDigitsAndPoint
            ' Trace: "1" is kept, "x" is refused, "2" is kept, "," is taken as the separator, "5"
            ' is kept, "." is refused as a second separator, and "3" is kept.
            Press(box, "1x2,5.3")
            ' Index 2 is where the separator lands after "12". Reading it back lets the test
            ' accept either character the helper writes for the comma it was given.
            Dim separator As Char = box.Text(2)
            Assert.Equal("12" & separator & "53", box.Text)
            Assert.True(".,".Contains(separator))
        End Using
    End Sub

    <Fact>
    Public Sub CueShowsInItalicWhileTheBoxIsEmpty()
        Using f As New Form, box As New MITextBox
            f.Controls.Add(box)
            f.Show()
            ' The cue is set while the box is still empty, so the italic font applies at once.
            box.Cue = "Търсене"
            Assert.True(box.Font.Italic)
            ' Real text replaces the cue, and the font goes back to upright.
            box.Text = "ябълки"
            Assert.False(box.Font.Italic)
        End Using
    End Sub

    <Fact>
    Public Sub CheckedComboBoxShowsTheCheckedItems()
        Using f As New Form, combo As New MICheckedComboBox
            f.Controls.Add(combo)
            f.Show()
            combo.Items.AddRange(New Object() {"Склад 1", "Склад 2", "Склад 3"})
            Dim shown As String = Nothing
            ' ControlTextChanged passes the old and the new display text. Only the latest new text
            ' is kept.
            AddHandler combo.ControlTextChanged, Sub(before, after) shown = after
            ' Checking items 0 and 2 builds the display text from the checked items in list order,
            ' joined by ", ".
            combo.SetItemChecked(0, True)
            combo.SetItemChecked(2, True)
            Assert.Equal("Склад 1, Склад 3", shown)
            ' CheckedItems holds the checked items alone, in their list order.
            Assert.Equal(New Object() {"Склад 1", "Склад 3"}, combo.CheckedItems)
            ' With three items, index 3 is past the end, and GetItemChecked throws instead of
            ' returning False.
            Assert.Throws(Of IndexOutOfRangeException)(Function() combo.GetItemChecked(3))
        End Using
    End Sub

    <Fact>
    Public Sub EnterInTheOperationalBoxMovesTheFocusToTheNextBox()
        ' nextBox sits 30 pixels lower so the boxes do not overlap. It follows box in the tab
        ' order because it is added second.
        Using f As New Form, box As New MITextBox With {.IsOperational = True}, nextBox As New TextBox With {.Top = 30}
            f.Controls.AddRange({box, nextBox})
            f.Show()
            ' Focus makes box the form's ActiveControl, so Enter has a place to move from.
            box.Focus()
            ' Enter as the window hands it to the focused box.
            Dim enter As Message = Message.Create(box.Handle, &H100, New IntPtr(Keys.Enter), IntPtr.Zero)
            ' True means the operational box consumed Enter itself. The test then expects the
            ' focus to be on the next box.
            Assert.True(box.PreProcessMessage(enter))
            Assert.Same(nextBox, f.ActiveControl)
        End Using
    End Sub

    <Fact>
    Public Sub StatusBarShowsTheStatusAndTheProgress()
        Using f As New Form, bar As New MIStatusBar
            f.Controls.Add(bar)
            f.Show()
            bar.SetStatus("Готово")
            bar.SetObject("Обект 1")
            ' 150 is clamped to 100, and a percent in range shows the bar.
            bar.SetPercent(150)
            Assert.Equal("Готово", bar.GetStatus())
            Assert.Equal(100, bar.progressBar.Value)
            Assert.True(bar.progressBar.Visible)
            ' A negative percent hides the progress bar.
            bar.SetPercent(-1)
            Assert.False(bar.progressBar.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub TouchButtonPlacesItsTextFields()
        Using f As New Form, button As New MITouchButton With {.Size = New Size(140, 80), .Text = "Кафе"}
            f.Controls.Add(button)
            f.Show()
            ' HCenter_VTop puts the field's top at the top margin and centres its text.
            button.Field1 = New MITouchButton.TextField With {.Text = "2.40", .Font = button.Font, .Gravity = MITouchButton.TGravity.HCenter_VTop, .Visible = True}
            ' HReduced_VBottom puts the field's bottom at the bottom margin and aligns its text
            ' far.
            button.Field2 = New MITouchButton.TextField With {.Text = "№ 12", .Font = button.Font, .Gravity = MITouchButton.TGravity.HReduced_VBottom, .Visible = True}
            ' Refresh forces a paint, and the asserts read the field rectangles and formats that
            ' the paint leaves.
            button.Refresh()
            Assert.Equal(button.Margin.Top, button.Field1.Rectangle.Top)
            Assert.Equal(StringAlignment.Center, button.Field1.StringFormat.Alignment)
            ' For example, with a height of 80 and the default bottom margin of 3, Field2 ends at
            ' y 77.
            Assert.Equal(button.Height - button.Margin.Bottom, button.Field2.Rectangle.Bottom)
            Assert.Equal(StringAlignment.Far, button.Field2.StringFormat.Alignment)
        End Using
    End Sub

    <Fact>
    Public Sub SkinnedControlsAndMenusShowWithTheSystemLook()
        ' A classic MainMenu gives the MIMenuItem entries a menu bar on the MIForm.
        Using f As New MIForm With {.Size = New Size(600, 400), .Menu = New MainMenu()}
            Dim top As New MIMenuTopItem("Файл", Nothing)
            top.MenuItems.Add(New MIMenuItem("Отвори", Nothing) With {.MenuIcon = New Bitmap(16, 16), .Shortcut = Shortcut.CtrlO})
            f.Menu.MenuItems.Add(top)
            Dim strip As New MenuStrip
            ' Keys.Control Or Keys.D5 is Ctrl+5. GetMenuShortcut must print the digit as "5", not
            ' as the key name "D5".
            Dim report As New MIToolStripMenuItem With {.Text = "Продажби", .ShortcutKeys = Keys.Control Or Keys.D5}
            strip.Items.Add(New MIToolStripMenuItem With {.Text = "Справки"})
            CType(strip.Items(0), ToolStripMenuItem).DropDownItems.Add(report)
            Dim tabs As New MITabControl With {.Size = New Size(200, 100)}
            tabs.TabPages.Add("Първа")
            tabs.TabPages.Add("Втора")
            Dim group As New MIGroupBox With {.Text = "Група"}
            group.Controls.Add(New MIMaskedTextBox With {.Mask = "00/00/0000"})
            Dim flow As New MIFlowLayoutPanel
            flow.Controls.Add(New MIButton With {.Text = "Печат", .IsComboButton = True})
            Dim panel As New MIPanel
            panel.Controls.Add(New MIPictureBox)
            Dim combo As New MIComboBox
            combo.Items.Add("Първи")
            ' The skinned controls are all added at once and painted by Show and Refresh. Apart
            ' from the checks below, the test needs only that no control throws while drawing.
            f.Controls.AddRange(New Control() {strip, tabs, group, flow, panel, combo, New MILabel With {.Text = "Етикет"},
                                               New MICaptionLabel With {.Text = "Заглавие"}, New MILinkLabel With {.Text = "Връзка"},
                                               New MICheckBox With {.Text = "Отметка", .Checked = True}, New MIRadioButton With {.Text = "Избор"},
                                               New MISplitContainer, New MITableLayoutPanel, New MIProgressBar With {.Value = 60}})
            f.Show()
            f.Refresh()
            Assert.Equal("Ctrl+5", report.GetMenuShortcut())
            ' A user-painted tab control shows its tabs only as the skin manager draws them.
            Using picture As New Bitmap(tabs.Width, tabs.Height)
                ' DrawToBitmap renders the tab control as it paints, so the bitmap holds the
                ' captions drawn by the skin.
                tabs.DrawToBitmap(picture, New Rectangle(Point.Empty, tabs.Size))
                ' GetTabRect(1) is the caption of the second tab.
                Dim caption As Rectangle = tabs.GetTabRect(1)
                ' Every (x, y) in the caption is visited. A pixel darker than brightness 0.3
                ' counts as drawn text or border.
                Dim dark As Integer = (From x In Enumerable.Range(caption.Left, caption.Width), y In Enumerable.Range(caption.Top, caption.Height)
                                       Where picture.GetPixel(x, y).GetBrightness() < 0.3F).Count()
                Assert.True(dark > 0)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SkinnedControlsRaiseTheirEventsToTheHost()
        Using f As New MIForm, box As New MITextBox
            Dim raised As New List(Of String)
            Dim children As Control() = {New MILabel, New MILinkLabel, New MIPanel, New MIFlowLayoutPanel, New MITableLayoutPanel,
                                         New MISplitContainer, New MIPictureBox, New MIFileDialogToolBar}
            For Each child As Control In children
                ' Each handler records the type name of its control, so the list keeps the order
                ' in which the events were raised.
                AddHandler child.ParentChanged, Sub(sender, e) raised.Add(sender.GetType().Name)
            Next
            ' The form is shown first, so the children join a live window.
            f.Show()
            f.Controls.AddRange(children)
            f.Controls.Add(box)
            ' The recorded names must match the children in order: each child raised ParentChanged
            ' once, in the order AddRange added it.
            Assert.Equal(children.Select(Function(c) c.GetType().Name), raised)
            AddHandler f.Move, Sub() raised.Add("Move")
            AddHandler box.MouseEnter, Sub() raised.Add("MouseEnter")
            AddHandler box.MouseDown, Sub() raised.Add("MouseDown")
            ' Moving the form 20 pixels each way must raise its Move event.
            f.Location = New Point(f.Left + 20, f.Top + 20)
            ' A click into the unfocused box still selects all its text.
            box.Text = "ябълки"
            Raise(box, "OnMouseEnter", EventArgs.Empty)
            ' The box had no focus before this mouse-down, and its 6-character text is then fully
            ' selected.
            Raise(box, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0))
            Assert.Equal(6, box.SelectionLength)
            Assert.Contains("Move", raised)
            Assert.Contains("MouseEnter", raised)
            Assert.Contains("MouseDown", raised)
        End Using
    End Sub

    <Fact>
    Public Sub AnErrorInTheTextBoxWindowIsLogged()
        ' A new random folder under the temp path holds the log, so the *.Log file read at the end
        ' is the one written by this test.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        ErrorReport.AppPath = folder
        Using f As New Form, box As New MITextBox
            f.Controls.Add(box)
            f.Show()
            ' The handler throws, so the error comes up from inside the box's message handling.
            AddHandler box.KeyPress, Sub() Throw New InvalidOperationException("disk full")
            ' A message for the box's handle that carries the character "1". WndProc turns it into
            ' a KeyPress.
            Dim key As Message = Message.Create(box.Handle, &H102, New IntPtr(AscW("1"c)), IntPtr.Zero)
            ' WndProc is protected, so it is called by reflection. The test needs the box to catch
            ' and log the handler's exception, since an escaping one would fail Invoke.
            box.GetType().GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(box, {key})
        End Using
        ' The log names MITextBox.WndProc as the method where the error was caught.
        Assert.Contains("Method name: MITextBox.WndProc", File.ReadAllText(Directory.GetFiles(folder, "*.Log")(0)))
    End Sub

End Class
