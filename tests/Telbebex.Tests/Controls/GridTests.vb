Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Threading
Imports Telbebex.Controls

''' <summary>
''' The report grid viewer, its task pane, grid printing and preview, and the data-entry grids,
''' each shown on a form under Xvfb.
''' </summary>
Public Class GridTests

    ''' <summary>
    ''' Two plain rows and a total row flagged by IsTotal = 1. The 0 in Pears' Qty is for the
    ''' zero-hiding check.
    ''' </summary>
    Private Shared Function ReportTable() As DataTable
        Dim t As New DataTable("Report")
        t.Columns.Add("Name", GetType(String))
        t.Columns.Add("Qty", GetType(Integer))
        t.Columns.Add("IsTotal", GetType(Integer))
        t.Rows.Add("Apples", 3, 0)
        t.Rows.Add("Pears", 0, 0)
        t.Rows.Add("Total", 3, 1)
        Return t
    End Function

    Private Shared Function ShowViewer(ByVal f As Form, Optional ByVal source As Object = Nothing) As MIDataGridViewer
        ' The viewer fills a 700x400 form.
        Dim v As New MIDataGridViewer With {.Dock = DockStyle.Fill}
        f.Size = New Size(700, 400)
        f.Controls.Add(v)
        ' If() uses source unless it is Nothing, and otherwise a fresh report table.
        v.Grid.DataSource = If(source, ReportTable())
        f.Show()
        ' Pump runs the pending messages before the caller reads sizes or pixels.
        Pump()
        Return v
    End Function

    <Fact>
    Public Sub ViewerShowsRowsAndTotalsAndRaisesItsToolBarRequests()
        Using f As New Form
            Dim v As MIDataGridViewer = ShowViewer(f)
            ' HideZeroValues blanks zero cells on screen, so Pears' Qty shows as "".
            v.HideZeroValues = True
            Dim raised As New List(Of String)
            AddHandler v.m_Close, Sub() raised.Add("Exit")
            AddHandler v.Print, Sub(e) raised.Add("Print")
            AddHandler v.Export_Click, Sub(t) raised.Add(t)
            AddHandler v.m_MakeMDIChild, Sub() raised.Add("MDI")
            ' Exactly the three data rows, with no extra line for adding a row.
            Assert.Equal(3, v.Grid.Rows.Count)
            Assert.Equal("", v.Grid.Rows(1).Cells("Qty").FormattedValue)
            Using bmp As New Bitmap(v.Grid.Width, v.Grid.Height)
                v.Grid.DrawToBitmap(bmp, New Rectangle(Point.Empty, bmp.Size))
                ' The total row, index 2, is painted SlateGray. The pixel 3 in from the top-right
                ' corner of its first cell lies away from the text.
                Dim r As Rectangle = v.Grid.GetCellDisplayRectangle(0, 2, False)
                Assert.Equal(Color.SlateGray.ToArgb, bmp.GetPixel(r.Right - 3, r.Top + 3).ToArgb)
            End Using

            Dim bar As ToolBar = v.ReportToolBar
            ' Buttons 0 to 4 are clicked, and their requests come out as Exit, Print, the export
            ' text Excel2003, and MDI. Button 4 shows the task pane instead, so five clicks give
            ' four entries.
            For i As Integer = 0 To 4
                Raise(bar, "OnButtonClick", New ToolBarButtonClickEventArgs(bar.Buttons(i)))
            Next
            Assert.Equal({"Exit", "Print", "Excel2003", "MDI"}, raised.ToArray)
            Assert.True(v.TaskPane.Visible)
            ' The pane takes its width from the right, and the grid keeps the rest.
            Assert.Equal(v.Width - v.TaskPane.Width, v.Grid.Width)
            Assert.Equal(v.Grid.Width, v.TaskPane.Left)
        End Using
    End Sub

    ''' <summary>
    ''' Right-clicks the column's header, as the user does, and chooses Freeze in the menu it opens.
    ''' </summary>
    Private Shared Function FreezeFromHeader(ByVal g As DataGridView, ByVal column As Integer) As ToolStripMenuItem
        ' Row index -1 gives the rectangle of the header cell, and the click lands 5 pixels inside
        ' it.
        Dim header As Rectangle = g.GetCellDisplayRectangle(column, -1, False)
        Raise(g, "OnMouseClick", New MouseEventArgs(MouseButtons.Right, 1, header.X + 5, header.Y + 5, 0))
        ' The right click opens the header cell's own ContextMenuStrip.
        Dim menu As ContextMenuStrip = g.Columns(column).HeaderCell.ContextMenuStrip
        Assert.True(menu.Visible)
        FreezeFromHeader = CType(menu.Items("Freeze"), ToolStripMenuItem)
        ' The item's Checked tells whether freezing took. The menu is closed so the next call
        ' opens it afresh.
        FreezeFromHeader.PerformClick()
        menu.Close()
    End Function

    <Fact>
    Public Sub HeaderMenuFreezesTheColumnsUpToItButNotTheLastOnScreen()
        ' Ten extra columns make the grid wider than the form, so some columns are off screen.
        Dim t As DataTable = ReportTable()
        For i As Integer = 1 To 10
            t.Columns.Add("Extra" & i, GetType(Integer))
        Next
        Using f As New Form
            Dim g As DataGridView = ShowViewer(f, t).Grid
            ' Freezing column 1 does not sort the grid. DataGridView freezes every column left of
            ' a frozen one, so column 0 is frozen too.
            Assert.True(FreezeFromHeader(g, 1).Checked)
            Assert.Null(g.SortedColumn)
            Assert.True(g.Columns(1).Frozen)
            Assert.False(g.Columns(2).Frozen)
            ' A 10-pixel divider marks the edge of the frozen part.
            Assert.Equal(10, g.Columns(1).DividerWidth)

            ' The last column displayed at all.
            Dim lastOnScreen As Integer = g.Columns.Cast(Of DataGridViewColumn).Last(Function(c) c.Displayed).Index
            ' Freezing the last displayed column is refused: the item stays unchecked and the
            ' column unfrozen.
            Assert.False(FreezeFromHeader(g, lastOnScreen).Checked)
            Assert.False(g.Columns(lastOnScreen).Frozen)
        End Using
    End Sub

    <Fact>
    Public Sub TaskPaneCrossHidesThePaneOrCollapsesItsSplitPanel()
        Using f As New Form
            Dim v As MIDataGridViewer = ShowViewer(f)
            ' The pane is shown by hand, and Pump lays it out before the caption's size is read.
            v.TaskPane.Visible = True
            Pump()
            Dim caption As Control = v.TaskPane.Controls(0)
            ' Controls(0) is the pane's caption. A point 7 pixels in from its bottom-right corner
            ' hits the close cross.
            Dim cross As New MouseEventArgs(MouseButtons.Left, 1, caption.Width - 7, caption.Height - 7, 0)
            Raise(caption, "OnMouseClick", cross)
            Assert.False(v.TaskPane.Visible)
            ' With the pane hidden, the grid gets the full width again and the tool bar's pane
            ' button is released.
            Assert.Equal(v.Width, v.Grid.Width)
            Assert.False(v.ReportToolBar.Buttons(4).Pushed)

            Dim split As New SplitContainer With {.Dock = DockStyle.Fill}
            Dim pane As New Telbebex.Controls.TaskPane.MITaskPane With {.Dock = DockStyle.Fill}
            f.Controls.Add(split)
            split.Panel2.Controls.Add(pane)
            Pump()
            caption = pane.Controls(0)
            Raise(caption, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, caption.Width - 7, caption.Height - 7, 0))
            ' A pane that sits in Panel2 of a SplitContainer collapses that panel instead of
            ' hiding itself.
            Assert.True(split.Panel2Collapsed)
        End Using
    End Sub

    ''' <summary>
    ''' Mono's preview controller refuses to start without an installed printer, so the pages
    ''' are drawn as a preview does it: BeginPrint, then PrintPage onto a page bitmap while more
    ''' pages follow.
    ''' </summary>
    Private Shared Function PrintPages(ByVal doc As PrintDocument) As List(Of Bitmap)
        PrintPages = New List(Of Bitmap)
        Raise(doc, "OnBeginPrint", New PrintEventArgs)
        Dim more As Boolean = True
        ' At most 5 pages, so a document that keeps asking for more cannot loop forever.
        While more AndAlso PrintPages.Count < 5
            Dim page As New Bitmap(850, 1100)
            Using gr As Graphics = Graphics.FromImage(page)
                gr.Clear(Color.White)
                ' The margin bounds are 750x1000 at (50, 50) inside an 850x1100 page, so columns
                ' start at x 50.
                Dim ev As New PrintPageEventArgs(gr, New Rectangle(50, 50, 750, 1000), New Rectangle(0, 0, 850, 1100), doc.DefaultPageSettings)
                Raise(doc, "OnPrintPage", ev)
                more = ev.HasMorePages
            End Using
            PrintPages.Add(page)
        End While
    End Function

    ''' <summary>
    ''' The second grid of the document follows on its own page, with its own columns, each time
    ''' the document is printed.
    ''' </summary>
    <Fact>
    Public Sub PrintedPagesHaveTitleHeaderRowsInDisplayOrderTotalsAndASecondColumnBlock()
        Using f As New Form
            ' AutoGenerateColumns is off, so only the columns added below appear, in the order
            ' given.
            Dim g As New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False}
            f.Controls.Add(g)
            Dim widths() As Integer = {300, 200, 250, 150}
            For Each name As String In {"B", "A", "C", "D"}
                ' widths(g.Columns.Count) pairs each column with its width as it is added: B 300,
                ' A 200, C 250, D 150.
                g.Columns.Add(New DataGridViewTextBoxColumn With {.Name = name, .DataPropertyName = name, .HeaderText = name, .Width = widths(g.Columns.Count)})
            Next
            ' A hidden column bound to IsTotal tells the printer which row is a total.
            g.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "IsTotal", .Visible = False})
            ' Pick is put between B and A. It is 500 wide but hidden, and counting it would push A
            ' off the first page.
            g.Columns.Insert(1, New DataGridViewCheckBoxColumn With {.Name = "Pick", .Width = 500, .Visible = False})
            Dim t As New DataTable("Report")
            For Each name As String In {"A", "B", "C", "D"}
                t.Columns.Add(name, GetType(String))
            Next
            t.Columns.Add("IsTotal", GetType(Integer))
            ' Twelve words in A are too wide for its 200 pixels, so this row must wrap.
            t.Rows.Add(String.Join(" ", Enumerable.Repeat("aaaa", 12)), "b", "c", "d", 0)
            ' IsTotal = 1 makes this row print as a total, in Gainsboro.
            t.Rows.Add("ta", "tb", "tc", "td", 1)
            g.DataSource = t.DefaultView
            Dim cash As New DataTable("Cash")
            cash.Columns.Add("E", GetType(String))
            cash.Rows.Add("e")
            ' A second grid with its own column E. It prints on a page after the first grid.
            Dim g2 As New DataGridView With {.AutoGenerateColumns = False}
            g2.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "E", .HeaderText = "E"})
            f.Controls.Add(g2)
            g2.DataSource = cash.DefaultView
            f.Show()
            Pump()

            Dim pages As List(Of Bitmap)
            Using doc As New MIPrintDataGridView(g, g2, Nothing, "Stock")
                pages = PrintPages(doc)
                ' A second print gives three pages again, so the page count does not depend on an
                ' earlier run.
                Assert.Equal(3, PrintPages(doc).Count)
            End Using

            ' B (300) and A (200) fit from x 50 to 550; C would reach 800 and starts the second
            ' block, with D after it. The hidden column between B and A takes no room.
            Assert.Equal(3, pages.Count)
            Dim headerY As Integer = -1
            For y As Integer = 60 To 200
                ' Scans down the left edge of the margin for the first black pixel below the
                ' title, the top line of the header.
                If pages(0).GetPixel(51, y).ToArgb = Color.Black.ToArgb Then headerY = y : Exit For
            Next
            Assert.True(headerY > 60, "no header under the title")
            Assert.True(HasDark(pages(0), 50, 50, 600, 15), "no title")
            ' 5 pixels below that line is inside the header row.
            Dim rowY As Integer = headerY + 5
            ' x 350 is the line between B and A (50 + 300), and x 550 is A's right edge (350 +
            ' 200). At x 600 there is no line, since C moved to the second page.
            Assert.Equal(Color.Black.ToArgb, pages(0).GetPixel(350, rowY).ToArgb)
            Assert.Equal(Color.Black.ToArgb, pages(0).GetPixel(550, rowY).ToArgb)
            Assert.NotEqual(Color.Black.ToArgb, pages(0).GetPixel(600, rowY).ToArgb)
            ' On the second page C spans 50 to 300 and D 300 to 450.
            Assert.Equal(Color.Black.ToArgb, pages(1).GetPixel(300, rowY).ToArgb)
            Assert.Equal(Color.Black.ToArgb, pages(1).GetPixel(450, rowY).ToArgb)
            ' Both column blocks repeat the total row.
            For Each page As Bitmap In pages.Take(2)
                Assert.True(HasColor(page, Color.Gainsboro), "no total row")
            Next
            ' The first row is as high as A's two lines: its top, its bottom and the total row's.
            Dim lines() As Integer = Enumerable.Range(headerY + 1, 300).Where(Function(y) pages(0).GetPixel(100, y).ToArgb = Color.Black.ToArgb).Take(3).ToArray
            ' The first gap must exceed 1.5 times the second. For example, 40 against 20 passes,
            ' and 25 against 20 fails as a one-line row.
            Assert.True(lines(1) - lines(0) > (lines(2) - lines(1)) * 3 \ 2, "the first row is one line high")
        End Using
    End Sub

    Private Shared Function HasDark(ByVal bmp As Bitmap, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As Boolean
        For i As Integer = x To x + w - 1
            For j As Integer = y To y + h - 1
                ' True at the first pixel darker than brightness 0.5 in the w by h box at (x, y).
                If bmp.GetPixel(i, j).GetBrightness < 0.5 Then Return True
            Next
        Next
        Return False
    End Function

    Private Shared Function HasColor(ByVal bmp As Bitmap, ByVal c As Color) As Boolean
        ' Samples every third column and the top 301 rows, enough to meet a filled row background.
        For i As Integer = 0 To bmp.Width - 1 Step 3
            For j As Integer = 0 To 300
                If bmp.GetPixel(i, j).ToArgb = c.ToArgb Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' The preview shows the grid's pages; its tool bar's print button asks for the printer first
    ''' and then prints the pages there. CUPS's PDF printer (set up by .ci/run) keeps them as a
    ''' file in the PDF folder of the user's home.
    ''' </summary>
    <Fact>
    Public Sub PreviewShowsTheGridAndPrintsItToTheChosenPrinter()
        ' Set before the dialog is built, so its tool bar texts come from the Bulgarian resources.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("bg-BG")
        Dim pdfFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        ' One second back, so a PDF written in the same second as the start still counts despite
        ' the file system's time resolution.
        Dim started As Date = Date.Now.AddSeconds(-1)
        Using f As New Form, dlg As New MIPrintPreviewDialog
            Dim doc As New MIPrintDataGridView(ShowViewer(f, ReportTable().DefaultView).Grid, Nothing, "Stock")
            Dim printed As Integer
            ' Counts PrintPage across both the preview and the real print.
            AddHandler doc.PrintPage, Sub() printed += 1
            dlg.Document = doc
            Dim tooltip As String = Nothing
            Dim chosen As String = Nothing
            Drive(Function() dlg.ShowDialog(),
                  Sub(top)
                      ' Showing the preview printed the single page once.
                      Assert.Equal(1, printed)
                      Dim bar As ToolBar = dlg.Controls.OfType(Of ToolBar).First
                      tooltip = bar.Buttons(0).ToolTipText
                      ' The print button opens the printer chooser modally. The next Drive step
                      ' answers it, and only then does the preview close.
                      Raise(bar, "OnButtonClick", New ToolBarButtonClickEventArgs(bar.Buttons(0)))
                      dlg.Close()
                  End Sub,
                  Sub(cp)
                      ' SelectedPrinter starts at the system default printer, as the assert below
                      ' shows.
                      chosen = CType(cp, ChoosePrinterForm).SelectedPrinter
                      Click(cp, "btnOK")
                  End Sub)
            Assert.Equal("Печат", tooltip)
            Assert.Equal(New PrinterSettings().PrinterName, chosen)
            ' The chosen name ends up in the document's settings.
            Assert.Equal(chosen, doc.PrinterSettings.PrinterName)
            ' Two pages in all: one for the preview and one sent to the printer.
            Assert.Equal(2, printed)
        End Using
        ' Waits up to 100 times 200 ms (20 s) for a PDF newer than the start.
        For i As Integer = 1 To 100
            If Directory.Exists(pdfFolder) AndAlso Directory.GetFiles(pdfFolder, "*.pdf").Any(Function(p) File.GetLastWriteTime(p) >= started) Then Return
            Thread.Sleep(200)
        Next
        Assert.Fail("no PDF in " & pdfFolder)
    End Sub

    Private Shared Function DataEntryGrid(ByVal f As Form) As MIDataGridViewOperations
        Dim g As New MIDataGridViewOperations With {.Dock = DockStyle.Fill}
        f.Controls.Add(g)
        ' Code is editable and Name is read-only. Qty is the calculation column.
        g.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "Code"})
        g.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "Name", .ReadOnly = True})
        g.Columns.Add(New MIDataGridViewTextBoxColumn(True) With {.Name = "Qty"})
        g.Rows.Add("A", "x", 1)
        g.Rows.Add("B", "y", 2)
        f.Show()
        ' Editing starts at row 0, column 0, and Pump lets the editor appear.
        g.CurrentCell = g.Rows(0).Cells(0)
        Pump()
        Return g
    End Function

    ''' <summary>
    ''' A key typed into the cell editor, as it comes to the editor under Mono.
    ''' </summary>
    Private Shared Sub Press(ByVal g As DataGridView, ByVal key As Keys)
        ' The editor gets focus first, so the key comes from a cell being edited.
        g.EditingControl.Focus()
        Raise(g.EditingControl, "OnKeyDown", New KeyEventArgs(key))
    End Sub

    <Fact>
    Public Sub EnterAndTabMoveOverEditableCellsAndAddARowAtTheEnd()
        Using f As New Form
            Dim g As MIDataGridViewOperations = DataEntryGrid(f)
            ' The grid asks the host for a new row through AddNewRow, and this handler adds it.
            AddHandler g.AddNewRow, Sub(s, e) g.Rows.Add("", "", 0)
            ' Enter from Code skips the read-only Name and lands on Qty at (2, 0).
            Press(g, Keys.Enter)
            Assert.Equal(New Point(2, 0), g.CurrentCellAddress)
            ' Tab from the last cell goes to the first cell of the next row.
            Press(g, Keys.Tab)
            Assert.Equal(New Point(0, 1), g.CurrentCellAddress)
            ' The first Enter goes to (2, 1) and the second goes past the last row. AddNewRow then
            ' adds a third row, and the current cell moves to its first cell.
            Press(g, Keys.Enter)
            Press(g, Keys.Enter)
            Assert.Equal(3, g.Rows.Count)
            Assert.Equal(New Point(0, 2), g.CurrentCellAddress)
        End Using
    End Sub

    <Fact>
    Public Sub TextColumnEditsThroughTheBrowseBoxAndKeepsTheText()
        Using f As New Form
            Dim g As MIDataGridViewOperations = DataEntryGrid(f)
            ' The 10 given to the column becomes the editor's MaxLength.
            g.Columns.Add(New MIDataGridViewOperationsTextBoxColumn(10) With {.Name = "Note"})
            g.CurrentCell = g.Rows(0).Cells("Note")
            Pump()
            ' This column edits through an MITextBox that carries its browse button.
            Dim box As MITextBox = Assert.IsAssignableFrom(Of MITextBox)(g.EditingControl)
            Assert.True(box.Controls.Contains(box.Browse_Button))
            Assert.Equal(10, box.MaxLength)
            box.Text = "note 42"
            ' Note is the last column, so Enter commits the text and moves to the next row's first
            ' cell.
            Press(g, Keys.Enter)
            Assert.Equal(New Point(0, 1), g.CurrentCellAddress)
            Assert.Equal("note 42", g.Rows(0).Cells("Note").Value)
        End Using
    End Sub

    <Fact>
    Public Sub CalculationColumnTurnsTheTypedExpressionIntoItsValue()
        Using f As New Form
            Dim g As MIDataGridViewOperations = DataEntryGrid(f)
            g.CurrentCell = g.Rows(0).Cells(2)
            Pump()
            ' The expression is typed as raw text into the editor.
            g.EditingControl.Text = "2*3+1"
            Press(g, Keys.Enter)
            ' Enter evaluates "2*3+1" and stores the number 7 in the cell.
            Assert.Equal(7.0, g.Rows(0).Cells(2).Value)
        End Using
    End Sub

End Class
