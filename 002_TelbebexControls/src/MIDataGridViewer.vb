' A reusable control that shows report data in a grid, with a toolbar, an export drop-down menu
' and a task pane on the right. Toolbar and menu clicks are not acted on here; they become events
' (close, print, export with a format string, MDI toggle) that the host handles. The task pane's
' VisibleChanged handler drives the layout, which keeps the grid and pane side by side and keeps
' the pane's toolbar button in step. Each column that is visible when added gets a header menu
' with a Freeze item. Cell formatting shades total rows and can blank zero values.
Imports Telbebex.Common.CommonModule
Imports Telbebex.Common
Imports System.ComponentModel.Design

''' <summary>Preview grid report</summary>
<System.ComponentModel.Description("Telbebex DataGrid Viewer"), ToolboxBitmap(GetType(PrintPreviewDialog))> _
Partial Public Class MIDataGridViewer

#Region "Constants"
    ''' <summary>
    ''' Flipped by the MDI toolbar button. It is read only when the toolbar is built, to enable that
    ''' button.
    ''' </summary>
    Private m_mdiChildMode As Boolean 'indicates the current mdi mode
#End Region

#Region "Events"
    Public Event m_Close()
    ''' <summary>
    ''' The argument is one of "Excel2003", "Excel2010", "Word", "CSV", "TextFile", "PDF", "XML",
    ''' "HTML" or "OpenOffice", as raised by the menu handlers below.
    ''' </summary>
    Public Event Export_Click(ByVal exportType As String)
    Public Event m_MakeMDIChild()
    Public Event m_PrintGrid()
    Public Event Print(ByVal e As EventArgs)
#End Region

#Region "Forms Controls Declaration"
    ''' <summary>
    ''' Created in code during Load, not by the designer, so it stays Nothing until the Load event
    ''' has run.
    ''' </summary>
    Private WithEvents m_toolBar As MISkinnedToolBar
#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The pane is hidden before the VisibleChanged handler is attached. This keeps
        ' LayoutControls from running here, before Load has built the toolbar whose fifth button
        ' it reads.
        TaskPane.Visible = False
        m_mdiChildMode = False
        AddHandler tskReport.VisibleChanged, AddressOf ChangeTaskPaneButtonState
        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Properties"
    ''' <summary>Grid control that contains report data</summary>
    ''' <value> </value>
    ''' <returns> </returns>
    ''' <remarks> </remarks>
    Public Property Grid() As MIDataGridView
        Get
            Return dgView
        End Get
        Set(ByVal value As MIDataGridView)
            ' dgView has Handles clauses, so it is a WithEvents field; assigning a new grid moves
            ' the formatting and column handlers onto that grid.
            dgView = value
        End Set
    End Property

    ''' <summary> Used to access the report toolbar </summary>
    ''' <value> </value>
    ''' <returns> </returns>
    ''' <remarks> </remarks>
    Public ReadOnly Property ReportToolBar() As MISkinnedToolBar
        Get
            Return m_toolBar
        End Get
    End Property

    ''' <summary> Gets reference to the task pane control </summary>
    ''' <value> </value>
    ''' <returns> </returns>
    ''' <remarks> </remarks>
    Public ReadOnly Property TaskPane() As Telbebex.Controls.TaskPane.MITaskPane
        Get
            Return tskReport
        End Get
    End Property

    ''' <summary>
    ''' Read for every cell in CellFormatting, so a change affects cells that are formatted after
    ''' it.
    ''' </summary>
    Public Property HideZeroValues() As Boolean
        Get
            Return m_HideZeroValues
        End Get
        Set(ByVal value As Boolean)
            m_HideZeroValues = value
        End Set
    End Property
#End Region

#Region "Forms Control Event Handlers"
    Private Sub MIDataGridViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The toolbar must exist before LayoutControls runs at the end of this handler, because
        ' LayoutControls sets the Pushed state of toolbar button 4.
        InitToolBar()

        ' The Index values fix the order of the items in the export drop-down, from 0 to 8. Format
        ' names are literal text; the other captions come from the resource dictionary.
        mnuItemExcel.Index = 0
        mnuItemExcel.Text = "Excel 97-2003"

        mnuItemExcel2010.Index = 1
        mnuItemExcel2010.Text = GetResourceString("strToExcel")

        mnuItemWord.Index = 2
        mnuItemWord.Text = GetResourceString("strToWord")

        mnuItemCSV.Index = 3
        mnuItemCSV.Text = "CSV"

        mniItemText.Index = 4
        mniItemText.Text = GetResourceString("strToTextFile")

        mnuItemXML.Index = 5
        mnuItemXML.Text = GetResourceString("strToXML")

        mnuItemPDF.Index = 6
        mnuItemPDF.Text = "PDF"

        mnuItemHTML.Index = 7
        mnuItemHTML.Text = GetResourceString("strToHTML")

        mnuItemOpenOffice.Index = 8
        mnuItemOpenOffice.Text = "Open Office"

        ' Lays out the grid and pane once for the initial hidden-pane state. After this, layout
        ' runs only when the pane's visibility changes.
        LayoutControls()
    End Sub
    Private Sub dgView_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgView.CellFormatting
        Dim dtr As DataRowView
        ' A negative row index means the column header, which is skipped. Data rows must be bound
        ' to DataRowView items, because DataBoundItem is cast without a check.
        If e.RowIndex > -1 Then
            ' A row is styled as a total only when the bound table has an IsTotal column and that
            ' row's value converts to 1. Every cell of such a row is drawn white on slate gray.
            If CType(dgView.Rows(e.RowIndex).DataBoundItem, System.Data.DataRowView).DataView.Table.Columns.Contains("IsTotal") Then
                dtr = CType(dgView.Rows(e.RowIndex).DataBoundItem, System.Data.DataRowView)
                If CInt(dtr("IsTotal")) = 1 Then
                    e.CellStyle.BackColor = Color.SlateGray
                    e.CellStyle.ForeColor = Color.White
                End If
            End If
            ' Only the display value is blanked; the bound data is unchanged. The test compares
            ' text, so an integer 0 (text "0") is blanked, but a decimal 0.00, whose text is
            ' "0.00", still shows.
            If m_HideZeroValues Then
                If IsDBNull(e.Value) OrElse e.Value Is Nothing Then
                    e.Value = String.Empty
                Else
                    If e.Value.ToString = "0" Then
                        e.Value = String.Empty
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub dgView_ColumnAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles dgView.ColumnAdded
        If Me.DesignMode Then Return
        ' Columns hidden when added get no header menu and are not put in visibleColumns, so the
        ' freeze logic never shows them again.
        If Not e.Column.Visible Then Return
        e.Column.HeaderCell.ContextMenuStrip = New ContextMenuStrip()
        InitializeHeaderContextMenu(e.Column)

    End Sub


    Private Sub ViewerToolbar_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles m_toolBar.ButtonClick
        Busy(True)
        ' Button positions match the order in which InitToolBar adds them. Busy(True) and
        ' Busy(False) wrap whichever event is raised.
        Select Case m_toolBar.Buttons.IndexOf(e.Button)
            Case 0 'Изход
                RaiseEvent m_Close()
            Case 1 'Печат
                RaiseEvent Print(EventArgs.Empty)
            Case 2 'Експорт към EXCEL
                RaiseEvent Export_Click("Excel2003")
            Case 3 'Инсталация като дъщерен прозорец
                m_mdiChildMode = Not m_mdiChildMode
                RaiseEvent m_MakeMDIChild()
            Case 4 ' показва или крие дясната странична лента
                ' Only the visibility is toggled here; the resulting VisibleChanged runs
                ' LayoutControls, which resizes the grid and sets the button's pushed state.
                TaskPane.Visible = Not TaskPane.Visible
        End Select
        Busy(False)
    End Sub

#End Region

#Region "Methods"
    Private Sub LayoutControls()
        If TaskPane.Visible Then
            ' Example: with the control 800 wide and the pane 200 wide, the grid becomes 600 wide
            ' and the pane is placed at x = 600, with the grid's top and height.
            dgView.Width = Width - TaskPane.Width
            ' Mono does not move an anchored control while it is hidden, so the pane is put
            ' beside the grid here.
            TaskPane.SetBounds(dgView.Width, dgView.Top, TaskPane.Width, dgView.Height)
        Else
            dgView.Width = Width
        End If
        ' Syncs the toggle button to the pane's real visibility, so it stays correct even when the
        ' pane is shown or hidden from code.
        m_toolBar.MIButtons(4).Pushed = TaskPane.Visible
        dgView.Refresh()
    End Sub

    Private Sub ChangeTaskPaneButtonState(ByVal sender As Object, ByVal e As EventArgs)
        LayoutControls()
    End Sub

#End Region

#Region "ToolBar Control Event Handlers"
    Private Sub mnuItemExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItemExcel.Click
        RaiseEvent Export_Click("Excel2003")
    End Sub
    Private Sub mnuItemExcel2010_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItemExcel2010.Click
        RaiseEvent Export_Click("Excel2010")
    End Sub
    Private Sub mnuItemWord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItemWord.Click
        RaiseEvent Export_Click("Word")
    End Sub
    Private Sub mnuItemCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItemCSV.Click
        RaiseEvent Export_Click("CSV")
    End Sub
    Private Sub mniItemText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniItemText.Click
        RaiseEvent Export_Click("TextFile")
    End Sub
    Private Sub mnuItemPDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItemPDF.Click
        RaiseEvent Export_Click("PDF")
    End Sub
    Private Sub mnuItemXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItemXML.Click
        RaiseEvent Export_Click("XML")
    End Sub
    Private Sub mnuItemHTML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItemHTML.Click
        RaiseEvent Export_Click("HTML")
    End Sub
    Private Sub mnuItemOpenOffice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItemOpenOffice.Click
        RaiseEvent Export_Click("OpenOffice")
    End Sub
#End Region

#Region "Initialize Context Menu"
    ''' <summary>
    ''' Holds each column that received a header menu. Clearing a freeze makes all of them visible
    ''' again.
    ''' </summary>
    Private visibleColumns As New List(Of DataGridViewColumn)
    ''' <summary>
    ''' Rebuilt on every Freeze click: the columns that should stay visible while the clicked column
    ''' is frozen.
    ''' </summary>
    Private visibleColumnsFrozen As New List(Of DataGridViewColumn)

    Private Sub InitializeHeaderContextMenu(ByRef dgColumn As DataGridViewColumn)
        Dim itemTexts As Dictionary(Of String, String)
        Try
            itemTexts = New Dictionary(Of String, String)
            itemTexts.Add("Freeze", GetResourceString("strFreeze"))
            For Each item As KeyValuePair(Of String, String) In itemTexts
                AddMenuItem(dgColumn.HeaderCell.ContextMenuStrip, item.Key, Font, item.Value, AddressOf mnuColumns_Click, dgColumn, True, dgColumn.Frozen)
            Next
            visibleColumns.Add(dgColumn)
        Catch ex As Exception
            WriteError(ex, "MIDataGridViewer.InitializeHeaderContextMenu")
        End Try
    End Sub

    Private m_HideZeroValues As Boolean

    Private Sub mnuColumns_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' CheckOnClick has already flipped Checked before Click fires. A checked item
            ' therefore means freeze, and an unchecked one means only clear the current freeze.
            ' The Tag holds the column that AddMenuItem stored.
            Dim item As MIToolStripMenuItem = DirectCast(sender, MIToolStripMenuItem)
            Dim dgColumn As DataGridViewColumn = DirectCast(item.Tag, DataGridViewColumn)

            ' Freezing is refused for a column at or right of the last column on screen, because a
            ' frozen block that wide could not scroll.
            ' Mono's GetLastColumn always gives Nothing, so the last displayed column is looked up
            ' here.
            Dim pinnedIndex As Integer = -1
            ' pinnedIndex becomes the largest DisplayIndex among columns on screen, that is, the
            ' rightmost one shown. Example: display indexes 0 to 9 with 3 to 7 on screen give 7,
            ' so freezing display index 7 or 9 is refused and freezing 5 is allowed.
            For Each col As DataGridViewColumn In dgView.Columns
                If col.Displayed AndAlso col.DisplayIndex > pinnedIndex Then pinnedIndex = col.DisplayIndex
            Next
            visibleColumnsFrozen.Clear()
            For Each col As DataGridViewColumn In dgView.Columns
                ' Keeps columns now on screen and visible columns after the clicked one by Index.
                ' Columns scrolled off to the left, up to the clicked one, are left out, so
                ' freezing hides them.
                If (col.State And DataGridViewElementStates.Displayed) <> 0 OrElse _
                    (col.Visible AndAlso col.Index > dgColumn.Index) Then
                    visibleColumnsFrozen.Add(col)
                End If
            Next
            ' Undoes any earlier freeze: the divider mark is removed and every tracked column is
            ' shown again.
            For Each col As DataGridViewColumn In visibleColumns
                col.DividerWidth = 0
                col.Visible = True
            Next

            For Each col As DataGridViewColumn In dgView.Columns
                If col.Visible Then
                    ' In a DataGridView, setting Frozen on a column applies it to the columns
                    ' before it in display order, and clearing it applies to the columns after.
                    ' Setting and clearing it on the first visible column therefore unfreezes the
                    ' whole grid.
                    col.Frozen = True : col.Frozen = False
                    Exit For
                End If
            Next
            If item.Checked Then
                If dgColumn.DisplayIndex >= pinnedIndex Then
                    item.Checked = False
                Else
                    dgColumn.Frozen = True
                    ' The wide divider marks the edge of the frozen block. The earlier reset
                    ' clears it to 0 on the next click.
                    dgColumn.DividerWidth = 10
                    dgView.Invalidate()
                    ' Every column is hidden and then only the kept set is shown, so the frozen
                    ' block starts from the first column visible at the time of the click.
                    For Each col As DataGridViewColumn In dgView.Columns
                        col.Visible = False
                    Next
                    For Each col As DataGridViewColumn In visibleColumnsFrozen
                        col.Visible = True
                    Next
                End If
            End If

            ' Only one Freeze item may be checked at a time, so the items on every other column's
            ' header menu are cleared. They are found by the "Freeze" name set in AddMenuItem.
            For Each col As DataGridViewColumn In dgView.Columns
                If Not col.Index = dgColumn.Index Then
                    If col.HeaderCell.ContextMenuStrip IsNot Nothing Then
                        If col.HeaderCell.ContextMenuStrip.Items.ContainsKey("Freeze") Then
                            DirectCast(col.HeaderCell.ContextMenuStrip.Items("Freeze"), MIToolStripMenuItem).Checked = False
                        End If
                    End If

                End If
            Next
        Catch ex As Exception
            WriteError(ex, "MIDataGridViewer.mnuColumns_Click")
        End Try

    End Sub

    Private Sub AddMenuItem(Of T)(ByRef menu As ContextMenuStrip, ByVal name As String, ByRef mnuFont As Font, ByVal text As String, ByRef [event] As EventHandler, Optional ByRef tag As T = Nothing, Optional ByVal isCheckOnClick As Boolean = False, Optional ByVal isChecked As Boolean = False)
        Dim mnu As New MIToolStripMenuItem
        mnu.Name = name
        ' The Name is the key later looked up by ContainsKey, and the Tag carries the column back
        ' to mnuColumns_Click. The width is measured from the text in the menu font.
        mnu.CheckOnClick = True
        mnu.Checked = isChecked
        mnu.Tag = tag
        mnu.Font = mnuFont
        mnu.TextAlign = ContentAlignment.MiddleLeft
        mnu.Padding = New Padding(mnu.Padding.Left)

        mnu.Text = text
        mnu.Width = CInt(GraphicsHelper.MeasureString(mnu.Text, mnu.Font).Width)
        AddHandler mnu.Click, [event]
        menu.Items.Add(mnu)
    End Sub
#End Region

#Region "Toolbar methods"
    'Initializes toolbar
    Private Sub InitToolBar()
        m_toolBar = New MISkinnedToolBar
        m_toolBar.Name = "myToolBar"

        m_toolBar.Dock = DockStyle.Top

        m_toolBar.CustomizeModeEnabled = False

        ' The ImageList order sets the image indexes 0 to 4 used by the buttons below. The images
        ' are 24 by 24, drawn on buttons of 32 by 32.
        m_toolBar.ImageList = ToolBarIconsImageList()
        m_toolBar.ButtonSize = New Size(32, 32)
        Controls.Add(m_toolBar)

        Dim button As MIToolBarButton
        'Exit
        button = New MIToolBarButton
        button.ToolTipText = GetResourceString("strExitStatus")
        button.ImageIndex = 0
        button.IsDefault = True
        m_toolBar.MIButtons.Add(button)
        'Preview
        button = New MIToolBarButton
        button.ToolTipText = GetResourceString("strPrint")
        button.ImageIndex = 1
        button.IsDefault = True
        m_toolBar.MIButtons.Add(button)
        'Export
        button = New MIToolBarButton
        button.ToolTipText = GetResourceString("strExport")
        button.ImageIndex = 2
        button.IsDefault = True
        button.Style = ToolBarButtonStyle.DropDownButton
        button.DropDownMenu = mnuExport
        m_toolBar.MIButtons.Add(button)

        'MDI child mode
        button = New MIToolBarButton
        button.ToolTipText = GetResourceString("strMDIReport")
        button.ImageIndex = 3
        button.IsDefault = True
        ' Evaluated only once, during Load, while m_mdiChildMode is still False, so the button
        ' starts enabled.
        button.Enabled = Not m_mdiChildMode
        m_toolBar.MIButtons.Add(button)

        'Show/hide taskpane
        button = New MIToolBarButton
        button.ToolTipText = GetResourceString("strShowHideTaskPane")
        button.ImageIndex = 4
        button.IsDefault = True
        ' A toggle button shows a pushed state. LayoutControls sets it from the pane's visibility
        ' and does not rely on the click alone.
        button.Style = ToolBarButtonStyle.ToggleButton
        m_toolBar.MIButtons.Add(button)

    End Sub


    Private Function ToolBarIconsImageList() As ImageList
        'Local variables
        Dim ImList As ImageList
        Dim Img As Image

        'Local initializations
        ImList = New ImageList
        ImList.ColorDepth = ColorDepth.Depth32Bit
        ImList.ImageSize = New Size(24, 24)

        'Exit
        Img = New Bitmap(GetType(MIDataGridViewer), "ReportExit.png")
        ImList.Images.Add(Img)

        'Printing
        Img = New Bitmap(GetType(MIDataGridViewer), "ReportPrint.png")
        ImList.Images.Add(Img)

        'Export
        Img = New Bitmap(GetType(MIDataGridViewer), "ReportExport.png")
        ImList.Images.Add(Img)

        'winMode
        Img = New Bitmap(GetType(MIDataGridViewer), "ReportMDI.png")
        ImList.Images.Add(Img)

        'Taskpane
        Img = New Bitmap(GetType(MIDataGridViewer), "TaskPane.png")
        ImList.Images.Add(Img)

        Return ImList
    End Function

#End Region

#Region "Deal with resources"
    Private Function GetResourceString(ByVal s As String) As String
        ' In the designer a placeholder is returned, so the resource dictionary is not touched at
        ' design time.
        If Me.DesignMode Then
            Return "***"
        End If
        Return Telbebex.Resources.Dictionary.GetResource(s)
    End Function
#End Region

#Region "Designer checking"

    ''' <summary>
    ''' Checks the site's services for a designer host instead of reading the DesignMode property.
    ''' </summary>
    Protected Function DesignModeDetected() As Boolean
        ' When VS is active this will be true
        Return CType(GetService(GetType(IDesignerHost)), IDesignerHost) IsNot Nothing
    End Function
#End Region

    Private Sub dgView_ColumnRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles dgView.ColumnRemoved
        Dim item As Object
        If e.Column.HeaderCell.ContextMenuStrip IsNot Nothing Then
            ' Detaches the Freeze click handler from each item and empties the removed column's
            ' header menu, so its items no longer call mnuColumns_Click.
            For Each item In e.Column.HeaderCell.ContextMenuStrip.Items
                RemoveHandler DirectCast(item, ToolStripItem).Click, AddressOf mnuColumns_Click
            Next
            e.Column.HeaderCell.ContextMenuStrip.Items.Clear()
        End If
    End Sub


End Class
