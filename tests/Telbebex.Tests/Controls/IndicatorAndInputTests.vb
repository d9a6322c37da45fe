Imports System.ComponentModel
Imports System.Globalization
Imports System.Linq
Imports System.Threading
Imports Telbebex.Controls

''' <summary>
''' The bars that show progress and status, and the boxes, lists and calendar that take
''' the user's input, each on a shown form.
''' </summary>
Public Class IndicatorAndInputTests

    ''' <summary>
    ''' Busy-waits until the stopwatch's total elapsed time reaches the limit, pumping messages each
    ''' pass so the shown form's timers and painting keep running. The limit counts from the watch's
    ''' start, so a later call with 7000 after one with 1500 waits only the remaining 5500 ms.
    ''' </summary>
    Private Shared Sub Wait(ByVal watch As Stopwatch, ByVal milliseconds As Integer)
        Do While watch.ElapsedMilliseconds < milliseconds
            Application.DoEvents()
            Thread.Sleep(5)
        Loop
    End Sub

    ''' <summary>
    ''' Sends each character as a key press through the calendar's OnKeyPress, in order, as keyboard
    ''' typing would; an empty string sends nothing.
    ''' </summary>
    Private Shared Sub Type(ByVal calendar As MICalendar, ByVal text As String)
        For Each ch As Char In text
            Raise(calendar, "OnKeyPress", New KeyPressEventArgs(ch))
        Next
    End Sub

    <Fact>
    Public Sub ProgressBarKeepsItsValueWithinItsRange()
        ' The back and border colours are both white, so the drawing check below can tell filled
        ' pixels from empty ones by colour alone.
        Using f As New Form, bar As New MIProgressBar With {.Size = New Size(200, 40), .BarColor = Color.Red, .BackColor = Color.White, .BorderColor = Color.White}
            f.Controls.Add(bar)
            f.Show()
            ' Once Minimum is set the range is 50 to 150, and each pair of steps below checks
            ' clamping at one end: 20 rises to 50, a step from 145 and 140 + 30 both stop at 150,
            ' and a step back from 55 and 55 - 30 both stop at 50.
            bar.Maximum = 150
            bar.Minimum = 50
            bar.Value = 20
            Assert.Equal(50, bar.Value)
            bar.Value = 145
            bar.PerformStep()
            Assert.Equal(150, bar.Value)
            bar.Value = 140
            bar.Increment(30)
            Assert.Equal(150, bar.Value)
            bar.Value = 55
            bar.PerformStepBack()
            Assert.Equal(50, bar.Value)
            bar.Value = 55
            bar.Decrement(30)
            Assert.Equal(50, bar.Value)
            ' Halfway through the range fills the left half of the bar.
            bar.Value = 100
            ' At 100 the fill covers (100 - 50) / (150 - 50) = half the width, so the pixel in row
            ' 3 at a quarter of the width must be filled and the one at three quarters must stay
            ' white.
            Using picture As New Bitmap(bar.Width, bar.Height)
                bar.DrawToBitmap(picture, bar.ClientRectangle)
                Assert.NotEqual(Color.White.ToArgb(), picture.GetPixel(bar.Width \ 4, 3).ToArgb())
                Assert.Equal(Color.White.ToArgb(), picture.GetPixel(bar.Width * 3 \ 4, 3).ToArgb())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub StatusBarHoldsATemporaryMessageThenShowsTheStatusAgain()
        ' TempStatusTime is 2 here, and the test expects the temporary text still shown after 1.5
        ' s and the plain status back by 7 s.
        Using f As New Form With {.Size = New Size(600, 200)}, bar As New MIStatusBar With {.TempStatusTime = 2}
            f.Controls.Add(bar)
            f.Show()
            bar.SetStatus("Готово")
            bar.SetTempStatus("Записано")
            ' The watch starts after the temporary message is set, so both waits are measured from
            ' that moment.
            Dim watch As Stopwatch = Stopwatch.StartNew()
            Wait(watch, 1500)
            ' Within its time the message is still drawn in its full blue.
            Dim panel As Rectangle = bar.RectangleToScreen(New Rectangle(0, 0, bar.Panels(0).Width, bar.Height))
            Using shot As New Bitmap(panel.Width, panel.Height)
                Using g As Graphics = Graphics.FromImage(shot)
                    g.CopyFromScreen(panel.Location, Point.Empty, panel.Size)
                End Using
                ' For every pixel, blue minus red is taken as an Integer so that a red value above
                ' blue gives a negative number, not a Byte overflow. A maximum above 230 needs a
                ' nearly pure blue pixel (blue close to 255, red close to 0), so a faded or
                ' blended text colour fails.
                Dim blue As Integer = (From x In Enumerable.Range(0, shot.Width), y In Enumerable.Range(0, shot.Height)
                                       Select CInt(shot.GetPixel(x, y).B) - shot.GetPixel(x, y).R).Max()
                Assert.True(blue > 230)
            End Using
            ' The wait runs until 7000 ms after the start, not 7000 ms more.
            Wait(watch, 7000)
            Assert.Equal("Готово", bar.GetStatus())
        End Using
    End Sub

    <Fact>
    Public Sub RichTextBoxWritesItsTextAsHtml()
        Using f As New Form, box As New MIRichTextBox(New Container)
            f.Controls.Add(box)
            f.Show()
            ' Character positions are a=0, b=1, line feeds at 2 and 3, '1'=4, '<'=5 and '2'=6, so
            ' Select(5, 2) below covers "<2".
            box.Text = "ab" & vbLf & vbLf & "1<2" & vbLf
            box.Select(0, 1)
            box.SelectionFont = New Font(box.Font, FontStyle.Bold Or FontStyle.Italic)
            box.Select(5, 2)
            box.SelectionFont = New Font(box.Font, FontStyle.Bold)
            ' Both conversions must give the same pieces: "a" bold around italic ("em"), closed
            ' before its span, and "<" escaped as &lt; inside the bold run.
            For Each html As String In {box.GetHtml(), box.ConvertToHtml()}
                Assert.Contains("<b><em>a</em></b></span>", html)
                Assert.Contains("<b>&lt;2", html)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub CalendarPicksDaysAndMonthsAndTakesTypedDates()
        ' Saved so the Finally block puts the thread's culture back whatever fails.
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' The week begins on the culture's first day: Monday in the program's Bulgarian.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("bg-BG")
        Try
            Using f As New Form With {.Size = New Size(600, 400)}, calendar As New MICalendar With {.Size = New Size(280, 260), .ShowOtherMonthsDays = False},
                  typed As New MICalendar With {.Left = 300}, leap As New MICalendar With {.Left = 300, .Top = 200}
                f.Controls.AddRange({calendar, typed, leap})
                f.Show()
                ' Seven columns, with seven rows in the height left after two tenths are taken
                ' off. For 280 x 260: 280 \ 7 = 40 wide, and 260 - 26 * 2 = 208, 208 \ 7 = 29
                ' high.
                Dim cell As New Size(calendar.Width \ 7, (calendar.Height - (calendar.Height \ 10) * 2) \ 7)
                ' The month menu opens from the header; June has no 31st.
                calendar.Date = New Date(2024, 5, 31)
                ' A right press at mid-width 5 px down lands in the header band, the top tenth (26
                ' px), where the month menu opens.
                Raise(calendar, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, calendar.Width \ 2, 5, 0))
                ' Item index 5 gives June. Moving from 31 May keeps the day where it can, and
                ' June's last day is the 30th.
                calendar.ContextMenu.MenuItems(5).PerformClick()
                Assert.Equal(New Date(2024, 6, 30), calendar.Date)
                ' June 2024 begins on a Saturday, the sixth cell of the first date row.
                Using shown As New Bitmap(calendar.Width, calendar.Height)
                    calendar.DrawToBitmap(shown, calendar.ClientRectangle)
                End Using
                ' x = 40 * 5 + 5 = 205 is inside the sixth column (200 to 239). y = 26 + 29 + 5 =
                ' 60 is one cell below the header band, in the first date row. With Monday first,
                ' Saturday is column 5.
                Raise(calendar, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, cell.Width * 5 + 5, calendar.Height \ 10 + cell.Height + 5, 0))
                Assert.Equal(New Date(2024, 6, 1), calendar.Date)
                ' A typed date is day first in any culture; 29 February of a common year is the 28th.
                Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
                ' The digits 01, 02 and 2005 are read as day, month and year, giving 1 February.
                Type(typed, "01022005")
                Assert.Equal(New Date(2005, 2, 1), typed.Date)
                ' Six digits use a two-digit year: 05 becomes 2005. That is not a leap year, so
                ' day 29 falls back to the 28th.
                Type(leap, "290205")
                Assert.Equal(New Date(2005, 2, 28), leap.Date)
            End Using
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub CheckedComboBoxOpensAndTakesTheUsersChecks()
        Using f As New Form, combo As New MICheckedComboBox
            f.Controls.Add(combo)
            f.Show()
            combo.Items.AddRange(New Object() {"Склад 1", "Склад 12"})
            ' opened counts DropDown events, and checkedByUser records the indexes passed to
            ' ItemCheck.
            Dim opened As Integer, checkedByUser As New List(Of Integer)
            AddHandler combo.DropDown, Sub() opened += 1
            AddHandler combo.ItemCheck, Sub(sender, e) checkedByUser.Add(e.Index)
            Raise(combo, "OnDropDown", EventArgs.Empty)
            ' Last takes the most recently opened drop-down form, the one this combo has just
            ' shown.
            Dim list As DropDownForm = Application.OpenForms.OfType(Of DropDownForm)().Last()
            Try
                Raise(list, "OnActivated", EventArgs.Empty)
                ' The user's click on the second item.
                list.List.SetItemChecked(1, True)
                ' The check made on the list form reaches the combo's ItemCheck exactly once, with
                ' index 1.
                Assert.Equal({1}, checkedByUser)
                ' Hidden rather than closed, so the second opening below reuses the same form held
                ' in list.
                list.Hide()
                ' Items added after the list was first shown are there when it opens again.
                combo.Items.AddRange(New Object() {"Склад 2", "Склад 3"})
                Raise(combo, "OnDropDown", EventArgs.Empty)
                Raise(list, "OnActivated", EventArgs.Empty)
                ' Two DropDown events, one for each opening.
                Assert.Equal(2, opened)
                ' Unchecking an item takes its own name out of the text, not part of another's.
                combo.SetItemChecked(0, True)
                combo.SetItemChecked(0, False)
                ' "Склад 1" is also the start of "Склад 12". The expected text shows that only the
                ' whole name of item 0 is removed, leaving the other item's name intact.
                combo.UpdateItemsStringValue(0, False)
                Assert.Equal("Склад 12", combo.Text)
            Finally
                ' Closed in Finally so the drop-down form does not stay open after a failed
                ' assert.
                list.Close()
            End Try
        End Using
    End Sub

End Class
