Imports System.Globalization
Imports System.Linq
Imports System.Threading
Imports Telbebex.Controls
Imports Telbebex.Resources
Imports Buttons = Telbebex.Controls.MIMessageBox.MIMessageBoxButtons
Imports Icons = Telbebex.Controls.MIMessageBox.MIMessageBoxIcon
Imports Result = Telbebex.Controls.MIMessageBox.DialogResult

''' <summary>
''' The dialogs as a user meets them: each runs modally while a timer plays the user's part, one
''' step a tick on the form on top (the dialog, or a message box it has opened).
''' </summary>
Public Class DialogTests
    Implements IDisposable

    ''' <summary>
    ''' Texts of the message boxes answered by Answer, in the order they appeared. The server and
    ''' file dialog tests compare them with resource strings.
    ''' </summary>
    Private ReadOnly m_Messages As New List(Of String)
    ''' <summary>
    ''' The thread's cultures at construction are kept for Dispose. xUnit builds a new instance for
    ''' each test, so each test sets them and puts them back.
    ''' </summary>
    Private ReadOnly m_Culture As CultureInfo = Thread.CurrentThread.CurrentCulture
    Private ReadOnly m_UICulture As CultureInfo = Thread.CurrentThread.CurrentUICulture

    ''' <summary>
    ''' The dialogs run in the Bulgarian culture of the program: the calendar reads typed dates
    ''' with it, and its help lookup needs a named UI culture.
    ''' </summary>
    Public Sub New()
        ' The setting is per thread, and ShowDialog runs its dialog on the calling thread, so the
        ' dialogs see it.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("bg-BG")
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("bg-BG")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Restoring keeps the Bulgarian culture out of later tests that run on the same thread.
        Thread.CurrentThread.CurrentCulture = m_Culture
        Thread.CurrentThread.CurrentUICulture = m_UICulture
    End Sub

    Private Sub Answer(ByVal box As Form)
        ' A Drive step for a message box opened by a dialog. The steps that follow it act on the
        ' dialog again.
        m_Messages.Add(TakeMessage(box))
    End Sub

    ''' <summary>
    ''' Builds a Drive step: set the text of one named box, then click one named button, on the form
    ''' that is on top at that tick.
    ''' </summary>
    Private Function Fill(ByVal box As String, ByVal text As String, ByVal button As String) As Action(Of Form)
        Return Sub(f)
                   Find(f, box).Text = text
                   Click(f, button)
               End Sub
    End Function

    ''' <summary>
    ''' Each row pairs a button set and an icon with a key and the result that key gives. Escape
    ''' gives Cancel where there is a Cancel button, and No or OK otherwise. A letter picks its
    ''' button, as F picks Cancel in the RetryCancel box.
    ''' </summary>
    <Theory>
    <InlineData(Buttons.YesNoCancel, Icons.Question, Keys.N, Result.No)>
    <InlineData(Buttons.YesNoCancel, Icons.Question, Keys.Escape, Result.Cancel)>
    <InlineData(Buttons.YesNo, Icons.Exclamation, Keys.Escape, Result.No)>
    <InlineData(Buttons.OK, Icons.Information, Keys.Escape, Result.OK)>
    <InlineData(Buttons.OKCancel, Icons.Warning, Keys.D, Result.OK)>
    <InlineData(Buttons.AbortRetryIgnore, Icons.Error, Keys.R, Result.Retry)>
    <InlineData(Buttons.RetryCancel, Icons.Stop, Keys.F, Result.Cancel)>
    <InlineData(Buttons.YesYestoAllNoNotoAll, Icons.Delete, Keys.Y, Result.Yes)>
    <InlineData(Buttons.RegCancel, Icons.Printer, Keys.Escape, Result.Cancel)>
    <InlineData(Buttons.OK, Icons.Disk, Keys.O, Result.OK)>
    Public Sub MessageBoxReturnsTheButtonTheKeyPresses(ByVal buttons As Buttons, ByVal icon As Icons, ByVal key As Keys, ByVal expected As Result)
        ' IsTopMost is a shared setting, so it stays set for the message boxes shown later.
        MIMessageBox.IsTopMost = True
        ' The key goes to the box's OnKeyDown. Drive hands back the value Show returns once the
        ' box has closed.
        Assert.Equal(expected, Drive(Function() MIMessageBox.Show("Да продължа ли?", "Въпрос", buttons, icon), Sub(box) Raise(box, "OnKeyDown", New KeyEventArgs(key))))
    End Sub

    <Fact>
    Public Sub MessageBoxTellsTheCheckBoxAfterClosing()
        ' Button2 makes No the default. The text has a line feed, so the label must grow to two
        ' lines, and the last two arguments add a check box with its caption.
        Dim answer As Result = Drive(Function() MIMessageBox.Show("Изтриване?" & vbLf & "Файлът не може да се възстанови.", "", Buttons.YesNo, Icons.Question, MIMessageBox.MessageBoxDefaultButtonEx.Button2, "Не питай повече", False),
                                     Sub(box)
                                         ' The label is two lines high, and the check box sits below it.
                                         Dim label As Control = Find(box, "lblMessage")
                                         ' At least twice the font height shows that the line feed
                                         ' made a second line rather than being cut off.
                                         Assert.True(label.Height >= 2 * label.Font.Height, "one line high")
                                         ' The check box must not overlap the grown label.
                                         Assert.True(Find(box, "chbMessage").Top >= label.Bottom)
                                         CType(Find(box, "chbMessage"), CheckBox).Checked = True
                                         ' Clicking Yes overrides the default No.
                                         Click(box, "btnYes")
                                     End Sub)
        Assert.Equal(Result.Yes, answer)
        ' CheckBoxChecked is shared and is read after the box has closed, so the check box state
        ' outlives the form.
        Assert.True(MIMessageBox.CheckBoxChecked)
    End Sub

    ''' <summary>
    ''' Digits are typed as ddMMyyyy, and parts out of range are clamped. Day 35 of December gives
    ''' the 31st, month 13 gives December, 31 April gives the 30th, 29 February 2023 gives the 28th,
    ''' and a year before the calendar's range gives 1 January 1900.
    ''' </summary>
    <Theory>
    <InlineData("35122024", "2024-12-31")>
    <InlineData("15131999", "1999-12-15")>
    <InlineData("31042024", "2024-04-30")>
    <InlineData("29022023", "2023-02-28")>
    <InlineData("01011850", "1900-01-01")>
    Public Sub CalendarTakesATypedDateWithinTheCalendar(ByVal typed As String, ByVal expected As String)
        Using calendar As New CalendarForm
            Dim result As DialogResult = Drive(Function() calendar.ShowDialog(),
                                               Sub(f)
                                                   ' Each digit goes straight to the calendar's
                                                   ' KeyPress handler, in typing order and without
                                                   ' needing focus.
                                                   For Each ch As Char In typed
                                                       calendar.MyCalendar.MICalendar_KeyPress(calendar.MyCalendar, New KeyPressEventArgs(ch))
                                                   Next
                                                   Click(f, "btnOK")
                                               End Sub)
            Assert.Equal(DialogResult.OK, result)
            ' OK leaves the clamped date in MyCalendar.Date.
            Assert.Equal(expected, calendar.MyCalendar.Date.ToString("yyyy-MM-dd"))
        End Using
    End Sub

    <Fact>
    Public Sub CalendarClosesWithThePickedDayOrToday()
        Using calendar As New CalendarForm
            Dim cal As MICalendar = calendar.MyCalendar
            ' December 2024 begins on a Sunday: with Monday first, the third week row starts on the
            ' 9th. The calendar maps a cell to its day by what it last painted.
            Drive(Function() calendar.ShowDialog(),
                  Sub(f)
                      ' Setting the date brings December 2024 into the grid.
                      cal.Date = New Date(2024, 12, 1)
                      ' Drawing into a throwaway bitmap makes the calendar paint, and the paint
                      ' sets the cell-to-day map the click needs.
                      Using shown As New Bitmap(cal.Width, cal.Height)
                          cal.DrawToBitmap(shown, cal.ClientRectangle)
                      End Using
                      ' x: a column is Width\7 wide, so (Width\7)*2+5 is 5 pixels into the third
                      ' column, Wednesday. y: a band of Height\10 comes off the top and another
                      ' off the bottom, and the rest is split into 7 rows. The point lies 5 pixels
                      ' into row 3 counted from 0, the week of the 9th, whose Wednesday is the
                      ' 11th.
                      Raise(cal, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, (cal.Width \ 7) * 2 + 5, cal.Height \ 10 + ((cal.Height - (cal.Height \ 10) * 2) \ 7) * 3 + 5, 0))
                      Click(f, "btnOK")
                  End Sub)
            ' The click moved the date from the 1st to the 11th, and OK kept it.
            Assert.Equal(New Date(2024, 12, 11), cal.Date)
        End Using
        Using calendar As New CalendarForm
            ' btnToday closes the dialog with OK by itself, with no separate OK click.
            Assert.Equal(DialogResult.OK, Drive(Function() calendar.ShowDialog(), Sub(f) Click(f, "btnToday")))
            ' Only the date part is compared.
            Assert.Equal(Date.Today, calendar.MyCalendar.Date.Date)
        End Using
    End Sub

    <Fact>
    Public Sub DateFilterPresetsSetTheRangeAndTellTheHost()
        Using f As New Form, filter As New MIDateFilter, mdi As New Form With {.IsMdiContainer = True}
            Dim created As Integer
            ' Counting HandleCreated shows whether the filter's window is rebuilt.
            AddHandler filter.HandleCreated, Sub() created += 1
            f.Controls.Add(filter)
            f.Show()
            ' Made an MDI child, the form and the filter get new handles.
            mdi.Show()
            f.MdiParent = mdi
            ' Pump lets the pending messages of the re-parenting run before the count is read.
            Pump()
            ' Two handles: one from f.Show and one after the form moved under the MDI parent.
            Assert.Equal(2, created)
            ' The period combo box holds six presets.
            Assert.Equal(6, filter.MyCmbPeriod.Items.Count)
            Dim told As Integer
            AddHandler filter.DateFilterChanged, Sub() told += 1
            ' MonthAgo sets the range from one month before today to today, both formatted
            ' yyyy-MM-dd.
            filter.DateRangeSelectedIndex = Telbebex.Common.CommonModule.DateFilterRange.MonthAgo
            Assert.Equal({Date.Today.AddMonths(-1).ToString("yyyy-MM-dd"), Date.Today.ToString("yyyy-MM-dd")}, {filter.FormattedDateFrom, filter.FormattedDateTo})
            ' All leaves both bounds as Nothing.
            filter.DateRangeSelectedIndex = Telbebex.Common.CommonModule.DateFilterRange.All
            Assert.Null(filter.FormattedDateFrom)
            Assert.Null(filter.FormattedDateTo)
            filter.DateRangeSelectedIndex = Telbebex.Common.CommonModule.DateFilterRange.Custom
            ' MonthAgo and All raised DateFilterChanged. Choosing Custom raised nothing more.
            Assert.Equal(2, told)
            ' Custom opens the boxes; the browse button of a box picks its date in the calendar.
            Drive(Sub() filter.DateTo_Object.Browse_Button.PerformClick(), Sub(calendar) Click(calendar, "btnToday"))
            ' The picked date raises one more change.
            Assert.Equal(3, told)
            Assert.Equal(Date.Today.ToString("yyyy-MM-dd"), filter.FormattedDateTo)
        End Using
    End Sub

    <Fact>
    Public Sub ServerDialogOpensOnlyAListedDatabase()
        ' In Open mode a name must be one of AvailableDatabases.
        Using d As New MIServerDialog(MIServerDialog.WindowType.Open) With {.AvailableDatabases = New List(Of String) From {"shop", "warehouse"}}
            ' An empty name brings the message asking for a name, and "stock" brings the
            ' not-exists message. "Shop" is accepted though the list holds "shop", so the check
            ' ignores case.
            Dim result As DialogResult = Drive(Function() d.ShowDialog(), Fill("tbDatabaseName", "", "btnOK"), AddressOf Answer,
                                               Fill("tbDatabaseName", "stock", "btnOK"), AddressOf Answer, Fill("tbDatabaseName", "Shop", "btnOK"))
            Assert.Equal(DialogResult.OK, result)
            Assert.Equal({Dictionary.GetResource("strEnterDatabaseName"), Dictionary.GetResource("strDatabaseNotExists")}, m_Messages)
            ' DatabaseName keeps the text as typed, not the list's spelling.
            Assert.Equal("Shop", d.DatabaseName)
        End Using
    End Sub

    <Fact>
    Public Sub ServerDialogNamesANewDatabaseOnlyWhenFreeAndValid()
        ' In New mode a name already in the list is refused, and so is an invalid name.
        Using d As New MIServerDialog(MIServerDialog.WindowType.New) With {.AvailableDatabases = New List(Of String) From {"shop"}}
            ' "shop" is taken and "1shop" is refused as invalid, while "shop2", with its digit at
            ' the end, is accepted.
            Dim result As DialogResult = Drive(Function() d.ShowDialog(), Fill("tbDatabaseName", "shop", "btnOK"), AddressOf Answer,
                                               Fill("tbDatabaseName", "1shop", "btnOK"), AddressOf Answer, Fill("tbDatabaseName", "shop2", "btnOK"))
            Assert.Equal(DialogResult.OK, result)
            Assert.Equal({Dictionary.GetResource("strDatabaseExists"), Dictionary.GetResource("strInvalidDatabaseName")}, m_Messages)
            Assert.Equal("shop2", d.DatabaseName)
        End Using
    End Sub

    ''' <summary>
    ''' A folder of files for the file dialog: a.xml, notes.txt and the folder "sub" with b.xml.
    ''' </summary>
    Private Shared Function MakeFolder() As String
        ' A random name under the temp folder keeps runs apart. The caller deletes the folder.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(folder, "sub"))
        File.WriteAllText(Path.Combine(folder, "a.xml"), "<a/>")
        File.WriteAllText(Path.Combine(folder, "notes.txt"), "")
        File.WriteAllText(Path.Combine(folder, "sub", "b.xml"), "<b/>")
        Return folder
    End Function

    Private Shared Function Listed(ByVal f As Form) As String
        ' Item texts joined by spaces in list order, so a whole listing compares as one string.
        Return String.Join(" ", CType(Find(f, "lvFiles"), ListView).Items.Cast(Of ListViewItem)().Select(Function(item) item.Text))
    End Function

    <Fact>
    Public Sub FileDialogBrowsesFiltersAndOpensAFile()
        Dim folder As String = MakeFolder()
        ' The current directory is saved and restored in Finally, as browsing in the dialog may
        ' change it.
        Dim current As String = Directory.GetCurrentDirectory()
        Dim seen As New List(Of String)
        Try
            ' Open mode with two filters. The first, *.xml, is the one in effect at the start.
            Using d As New MIFileDialog(MIFileDialog.WindowType.Open, "Отваряне", folder) With {.FileTypes = {"*.xml", "*.txt"}}
                Dim result As DialogResult = Drive(Function() d.ShowDialog(),
                    Fill("tbFileName", "missing.xml", "btnSave"), AddressOf Answer,
                    Sub(f)
                        Dim files As ListView = CType(Find(f, "lvFiles"), ListView)
                        ' Folders come first, then the files of the filter: "sub a.xml" under
                        ' *.xml, then "sub notes.txt" under *.txt.
                        seen.Add(Listed(f))
                        CType(Find(f, "cbSaveAsType"), ComboBox).SelectedIndex = 1
                        seen.Add(Listed(f))
                        files.Items(0).Selected = True
                        ' Enter on the selected first item opens the folder "sub". It holds only
                        ' b.xml, which *.txt hides, so the listing is empty.
                        Raise(files, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                        seen.Add(Listed(f))
                        ' Backspace goes up to the parent folder and lists it again.
                        Raise(files, "OnKeyDown", New KeyEventArgs(Keys.Back))
                        seen.Add(Listed(f))
                        ' A new folder named with nothing selected.
                        Dim bar As ToolBar = CType(Find(f, "tlbrTopNavigation"), ToolBar)
                        ' The third tool bar button makes a new folder, and the label edit that
                        ' follows names it.
                        Raise(bar, "OnButtonClick", New ToolBarButtonClickEventArgs(bar.Buttons(2)))
                        ' The new folder is the last item, so naming it "Drafts" creates that
                        ' folder on disk.
                        Raise(files, "OnAfterLabelEdit", New LabelEditEventArgs(files.Items.Count - 1, "Drafts"))
                    End Sub,
                    Fill("tbFileName", "notes", "btnSave"))
                Assert.Equal(DialogResult.OK, result)
                Assert.Equal({Dictionary.GetResource("strFileNotExists")}, m_Messages)
                Assert.Equal({"sub a.xml", "sub notes.txt", "", "sub notes.txt"}, seen)
                Assert.Equal(Path.Combine(folder, "notes.txt"), d.FileName)
                Assert.True(Directory.Exists(Path.Combine(folder, "Drafts")))
            End Using
        Finally
            Directory.SetCurrentDirectory(current)
            ' The recursive delete also removes the folders the dialog created.
            Directory.Delete(folder, True)
        End Try
    End Sub

    ''' <summary>
    ''' A typed pattern lists its files; a new folder is named while a file is selected.
    ''' </summary>
    <Fact>
    Public Sub FileDialogListsAPatternMakesAFolderRefusesABadNameAndAsksBeforeOverwriting()
        Dim folder As String = MakeFolder()
        Dim current As String = Directory.GetCurrentDirectory()
        Dim seen As String = Nothing
        Try
            Using d As New MIFileDialog(MIFileDialog.WindowType.Save, "Запис", folder) With {.FileTypes = {"*.xml"}}
                Dim result As DialogResult = Drive(Function() d.ShowDialog(),
                    Fill("tbFileName", "*.txt", "btnSave"),
                    Sub(f)
                        Dim files As ListView = CType(Find(f, "lvFiles"), ListView)
                        Dim bar As ToolBar = CType(Find(f, "tlbrTopNavigation"), ToolBar)
                        seen = Listed(f)
                        ' Item 0 is "sub", so item 1 is a file. A folder made while a file is
                        ' selected must still be created.
                        files.Items(1).Selected = True
                        Raise(bar, "OnButtonClick", New ToolBarButtonClickEventArgs(bar.Buttons(2)))
                        Raise(files, "OnAfterLabelEdit", New LabelEditEventArgs(files.Items.Count - 1, "Reports"))
                    End Sub,
                    Fill("tbFileName", "a" & Path.DirectorySeparatorChar & "b", "btnSave"), AddressOf Answer,
                    Fill("tbFileName", "a", "btnSave"), AddressOf Answer)
                Assert.Equal(DialogResult.OK, result)
                Assert.Equal("sub notes.txt", seen)
                Assert.True(Directory.Exists(Path.Combine(folder, "Reports")))
                ' Listing by pattern left the files on disk untouched.
                Assert.True(File.Exists(Path.Combine(folder, "notes.txt")))
                Assert.Equal(Dictionary.GetResource("strInvalidCharactersFile"), m_Messages(0))
                ' EndsWith, because the resource string is only the end of the overwrite question.
                Assert.EndsWith(Dictionary.GetResource("strFileExist2"), m_Messages(1))
                Assert.Equal(Path.Combine(folder, "a.xml"), d.FileName)
            End Using
        Finally
            Directory.SetCurrentDirectory(current)
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
