' Extends the grid so keyboard moves skip read-only and hidden cells, a faded image is drawn
' behind the rows, and colours follow SkinManager. Keys reach ProcessDgvDialogKey (through
' ProcessDialogKey) or ProcessDataGridViewKey, which raise OwnKeyDown and then hand Tab, Enter and
' arrow moves to the recursive ProcessNavigation. ProcessNavigation sets CurrentCell and may raise
' AddNewRow so the host appends a row. OnEditingControlShowing sends the editor's Enter and Tab
' down the same path, and m_allowNewRow is shared by all these paths. OnCreateControl sets the
' layout, subscribes RepaintControl to SkinChanged and creates the header menu that OnColumnAdded
' hands out; Dispose undoes both.
Imports System.ComponentModel
Imports System.Security.Permissions

Public Class MIDataGridViewOperations
    Inherits MIDataGridView

#Region " Delegates and Events"

    ''' <summary>
    ''' Raised before the grid acts on a key; in ProcessDgvDialogKey a listener that sets Handled
    ''' stops the grid's own handling and the key counts as processed.
    ''' </summary>
    Public Delegate Sub OwnKeyDownEventHandler(ByVal sender As Object, ByVal e As KeyEventArgs)
    Public Event OwnKeyDown As OwnKeyDownEventHandler

    ''' <summary>
    ''' Raised by ProcessNavigation when a forward move runs past the last column of the last row
    ''' with adding allowed; if the handler appends no row, the follow-up move fails on the missing
    ''' row, the failure is caught, and the current cell stays put.
    ''' </summary>
    Public Delegate Sub AddNewRowEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Event AddNewRow As AddNewRowEventHandler

#End Region

#Region " Constants"

    ''' <summary>
    ''' Selects the branch in ProcessNavigation; Upward has no branch there, so a call with it
    ''' changes nothing and returns True.
    ''' </summary>
    Private Enum enDirection As Byte
        Forward = 0
        Backward = 1
        Downward = 2
        Upward = 3
    End Enum

#End Region

#Region " Variables"

    Private direction As enDirection
    Private previousRow, previousCol As Integer
    ''' <summary>
    ''' When True, Enter on the last editable cell of the last row raises AddNewRow; Tab, Right,
    ''' Down and PageDown pass False and never add.
    ''' </summary>
    Private m_allowNewRow As Boolean = True
    Friend WithEvents mnuColumns As ContextMenuStrip
    Private m_BackgroundImage As Image
    ''' <summary>
    ''' Gates all drawing in PaintBackground; False leaves the plain grid background.
    ''' </summary>
    Private m_IsBackgroundImage As Boolean = True
    ''' <summary>
    ''' Alpha scale for the image: 0.2 after creation, kept between 0.1 and 1 by Ctrl+wheel; below 1
    ''' the image goes through a colour matrix, at 1 or more it is drawn as is.
    ''' </summary>
    Private m_BackgroundImageOpacity As Single
#End Region

#Region " Properties"

    Public Property AllowNewRow() As Boolean
        Get
            Return m_allowNewRow
        End Get
        Set(ByVal value As Boolean)
            m_allowNewRow = value
        End Set
    End Property

    ''' <summary>
    ''' Lets code outside the grid read the protected scroll bar's visibility.
    ''' </summary>
    Public ReadOnly Property IsHorizontalScrollBar() As Boolean
        Get
            Return Me.HorizontalScrollBar.Visible
        End Get
    End Property

    Public ReadOnly Property HorizontalScrollBarHeight() As Integer
        Get
            Return Me.HorizontalScrollBar.Height
        End Get
    End Property

    ''' <summary>
    ''' Stored only in this class's field and never passed to the base property, so PaintBackground
    ''' is the only place the image appears.
    ''' </summary>
    <Browsable(True)> _
    Public Overrides Property BackgroundImage() As Image
        Get
            Return Me.m_BackgroundImage
        End Get
        Set(ByVal value As Image)
            Me.m_BackgroundImage = value
        End Set
    End Property

    <Browsable(True)> _
    Public Property IsBackgroundImage() As Boolean
        Get
            Return Me.m_IsBackgroundImage
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsBackgroundImage = value
        End Set
    End Property

    <Browsable(True)> _
    Public Property BackgroundImageOpacity() As Single
        Get
            Return Me.m_BackgroundImageOpacity
        End Get
        Set(ByVal value As Single)
            Me.m_BackgroundImageOpacity = value
        End Set
    End Property

    ''' <summary>
    ''' OnColumnAdded hands this menu to each new column header; setting it later does not update
    ''' headers already added, and Dispose disposes whatever menu is held here, including one set
    ''' from outside.
    ''' </summary>
    Public Property HeaderContextMenu() As ContextMenuStrip
        Get
            Return mnuColumns
        End Get
        Set(ByVal value As ContextMenuStrip)
            mnuColumns = value
        End Set
    End Property

#End Region

#Region " Functions"

    ''' <summary>
    ''' Runtime settings only; in design mode the designer keeps the default look.
    ''' </summary>
    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        Me.DoubleBuffered = True
        If Not Me.DesignMode Then

            Me.AutoGenerateColumns = False
            ' Users cannot add rows themselves, so new rows come only from AddNewRow handlers.
            Me.AllowUserToAddRows = False
            ' Each cell that becomes current opens its editor, so every move made by
            ' ProcessNavigation also starts editing.
            Me.EditMode = DataGridViewEditMode.EditOnEnter
            Me.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            Me.EnableHeadersVisualStyles = False
            Me.RowHeadersWidth = 21
            Me.RowTemplate.Height = 18
            Me.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            Me.AllowUserToResizeRows = False
            Me.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            ' The skinned branch sets header and selection colours; the plain branch sets only the
            ' alternating row and grid line colours.
            If SkinManager.ApplySkin Then
                Me.AlternatingRowsDefaultCellStyle.BackColor = SkinManager.DataGridAlternatingBackColor
                Me.ColumnHeadersDefaultCellStyle.BackColor = SkinManager.DataGridHeaderBackColor
                Me.ColumnHeadersDefaultCellStyle.ForeColor = SkinManager.DataGridHeaderForeColor
                Me.RowHeadersDefaultCellStyle.BackColor = SkinManager.DataGridHeaderBackColor
                Me.RowHeadersDefaultCellStyle.ForeColor = SkinManager.DataGridHeaderForeColor
                Me.RowHeadersDefaultCellStyle.SelectionBackColor = SkinManager.DataGridSelectionBackColor
                Me.RowHeadersDefaultCellStyle.SelectionForeColor = SkinManager.DataGridSelectionForeColor
                Me.GridColor = SkinManager.DataGridHeaderBackColor
                Me.DefaultCellStyle.SelectionBackColor = SkinManager.DataGridSelectionBackColor
                Me.DefaultCellStyle.SelectionForeColor = SkinManager.DataGridSelectionForeColor
            Else
                Me.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(235, 235, 235)
                Me.GridColor = Color.FromArgb(212, 208, 200)
            End If
            ' Goes through the overriding property into m_BackgroundImage, while opacity is
            ' written straight to its field.
            Me.BackgroundImage = My.Resources.telbebex
            Me.m_BackgroundImageOpacity = 0.2

            ' Dispose removes this same handler.
            AddHandler SkinManager.SkinChanged, AddressOf RepaintControl
            Me.ClearSelection()

            ' Keeps a menu supplied through HeaderContextMenu before the control was created.
            If Me.mnuColumns Is Nothing Then
                Me.mnuColumns = New ContextMenuStrip
            End If

        End If
    End Sub

    ''' <summary>
    ''' Columns added before OnCreateControl get whatever mnuColumns held at that time, possibly
    ''' Nothing.
    ''' </summary>
    Protected Overrides Sub OnColumnAdded(ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs)
        MyBase.OnColumnAdded(e)
        If Not Me.DesignMode Then
            e.Column.HeaderCell.ContextMenuStrip = Me.mnuColumns
        End If
    End Sub

    <UIPermission(SecurityAction.LinkDemand, Window:=UIPermissionWindow.AllWindows)> _
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' All dialog keys share the public ProcessDgvDialogKey, so host code can push a key
        ' through the same logic.
        Return ProcessDgvDialogKey(keyData)
    End Function

    <SecurityPermissionAttribute(SecurityAction.LinkDemand, Flags:=SecurityPermissionFlag.UnmanagedCode)> _
    Protected Overrides Function ProcessDataGridViewKey(ByVal e As System.Windows.Forms.KeyEventArgs) As Boolean

        ' Right and Down clear the flag for their single call and put this value back afterwards.
        Dim savedAllowNewRow As Boolean = m_allowNewRow

        ' Unlike ProcessDgvDialogKey, Handled set by listeners is not checked here, so the grid's
        ' handling below still runs.
        Select Case e.KeyCode
            Case Keys.Return, Keys.Enter, Keys.Escape, Keys.Space
            Case Else
                RaiseEvent OwnKeyDown(Me, e)
        End Select

        Try
            Select Case e.KeyCode
                Case Keys.Left
                    ' Backward skips read-only and hidden cells and wraps to the previous row's
                    ' last column; at the first cell of row 0 nothing moves but the key is still
                    ' consumed.
                    ProcessNavigation(Me.CurrentCell.RowIndex, Me.CurrentCell.ColumnIndex - 1, enDirection.Backward, Me.m_allowNewRow)
                    Return True

                Case Keys.Right
                    ' Right never appends a row; at the end of the last row ProcessNavigation
                    ' returns False and the key is still consumed.
                    Me.m_allowNewRow = False
                    ProcessNavigation(Me.CurrentCell.RowIndex, Me.CurrentCell.ColumnIndex + 1, enDirection.Forward, Me.m_allowNewRow)
                    Me.m_allowNewRow = savedAllowNewRow
                    Return True

                Case Keys.Down
                    Me.m_allowNewRow = False
                    ' Moves only when the cell below in the same column qualifies; on the last row
                    ' the target index is past the end and nothing changes.
                    ProcessNavigation(Me.CurrentCell.RowIndex + 1, Me.CurrentCell.ColumnIndex, enDirection.Downward, Me.m_allowNewRow)
                    Me.m_allowNewRow = savedAllowNewRow
                    Return True

                Case Keys.PageDown
                    ' Jumps to the last row, same column, without adding.
                    ProcessNavigation(Me.Rows.Count - 1, Me.CurrentCell.ColumnIndex, enDirection.Downward, False)
                    Me.m_allowNewRow = savedAllowNewRow
                    Return True

                Case Keys.Home, Keys.End
                    ' Consumed so the grid's own jump to the first or last cell does not happen.
                    Return True

                ' Under Mono, Enter and Tab typed into a cell editor come here instead of through
                ' ProcessDialogKey, so they take the same moves as ProcessDgvDialogKey. A Tab that
                ' finds no cell goes on to the base.
                Case Keys.Enter
                    ' Unlike Right, Enter passes the flag, so on the last editable cell of the
                    ' last row it can raise AddNewRow.
                    ProcessNavigation(Me.CurrentCell.RowIndex, Me.CurrentCell.ColumnIndex + 1, enDirection.Forward, Me.m_allowNewRow)
                    Return True

                Case Keys.Tab
                    If e.Shift Then
                        ProcessNavigation(Me.CurrentCell.RowIndex, Me.CurrentCell.ColumnIndex - 1, enDirection.Backward, Me.m_allowNewRow)
                        Return True
                    ElseIf ProcessNavigation(Me.CurrentCell.RowIndex, Me.CurrentCell.ColumnIndex + 1, enDirection.Forward, False) Then
                        Return True
                    End If
            End Select
        Catch
        End Try

        ' Reached for keys not handled above, for a forward Tab with nowhere to go, and when
        ' CurrentCell is Nothing and the code above threw.
        Return MyBase.ProcessDataGridViewKey(e)

    End Function

    ''' <summary>
    ''' Under Mono the cell editors keep Enter and Tab for themselves, so the grid takes them from
    ''' the editor's KeyDown. Mono also hands the editor the keys the grid itself gets; those are
    ''' left to the grid.
    ''' </summary>
    Protected Overrides Sub OnEditingControlShowing(ByVal e As DataGridViewEditingControlShowingEventArgs)
        MyBase.OnEditingControlShowing(e)
        ' The grid reuses one editor across cells; removing first keeps a single handler,
        ' otherwise each edit would add another and one key would move several cells.
        RemoveHandler e.Control.KeyDown, AddressOf EditingControl_KeyDown
        AddHandler e.Control.KeyDown, AddressOf EditingControl_KeyDown
    End Sub

    Private Sub EditingControl_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If (e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Tab) AndAlso CType(sender, Control).Focused Then
            ' Handled takes the result, so a forward Tab with no next cell carries the base grid's
            ' answer instead of a forced True.
            e.Handled = ProcessDataGridViewKey(e)
        End If
    End Sub

    ''' <summary>
    ''' Runs for both disposing values; the handler and menu go before the base tears down the
    ''' control.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        RemoveHandler SkinManager.SkinChanged, AddressOf RepaintControl

        If Me.mnuColumns IsNot Nothing Then
            Me.mnuColumns.Dispose()
            Me.mnuColumns = Nothing
        End If

        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Image is centred across the width and in the space below the displayed rows. Example: client
    ''' 400x300, header 20, three 18-pixel rows gives rowsHeight 74; a 200x100 image gives pt
    ''' (200,200), then X 100 and Y (74+200)/2 = 137, drawn at (100,137).
    ''' </summary>
    Protected Overrides Sub PaintBackground(ByVal graphics As Graphics, ByVal clipBounds As Rectangle, ByVal gridBounds As Rectangle) 'Full Control Redraw
        MyBase.PaintBackground(graphics, clipBounds, gridBounds)
        If Me.m_IsBackgroundImage AndAlso Me.m_BackgroundImage IsNot Nothing Then
            '------------------------------------------------------------------------------
            Dim rowsHeight As Integer = Me.ColumnHeadersHeight + Me.Rows.GetRowsHeight(DataGridViewElementStates.Displayed Or DataGridViewElementStates.Visible) 'Predefinim visochinata na raboten area
            Dim sz As SizeF = Me.BackgroundImage.Size 'Predefinim razmerite na kartinkata
            Dim pt As PointF

            If sz.Width > Me.Width Then 'Proverka daly shirochinata na kartinkata e pogolyama ot gridot
                ' Shrinks to the grid width keeping the aspect: an 800x200 image in a 400-wide
                ' grid gives zoom 0.5 and 400x100.
                Dim zoom As Single = Me.Width / sz.Width
                sz.Width = Me.Width
                sz.Height = sz.Height * zoom
            End If
            pt = Me.ClientSize - sz 'Razlika ot rasmerite na gridot i na logoto
            pt.X /= 2
            pt.Y = (rowsHeight + pt.Y) / 2
            ' When the centred spot would start above the bottom of the rows, the image is pinned
            ' to the control's bottom edge and may overlap rows: height 150 and a 100-high image
            ' give Y 62, below 74, so Y becomes 50.
            If pt.Y < rowsHeight Then pt.Y = Me.Height - Me.BackgroundImage.Height

            ' Drawing is skipped only when the image's bottom lands exactly on rowsHeight.
            If Not pt.Y + Me.BackgroundImage.Height = rowsHeight Then
                If Me.m_BackgroundImageOpacity < 1 Then
                    Using attrs As New Imaging.ImageAttributes
                        ' The matrix starts as identity, so only alpha is scaled: 0.2 draws each
                        ' pixel at a fifth of its alpha.
                        attrs.SetColorMatrix(New Imaging.ColorMatrix With {.Matrix33 = Me.m_BackgroundImageOpacity})
                        graphics.DrawImage(Me.BackgroundImage, New Rectangle(New SizeF(pt).ToSize, sz.ToSize), 0, 0, Me.BackgroundImage.Width, Me.BackgroundImage.Height, GraphicsUnit.Pixel, attrs)
                    End Using
                Else
                    graphics.DrawImage(Me.BackgroundImage, New Rectangle(New SizeF(pt).ToSize, sz.ToSize))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Public so callers outside the grid can route a key here; the mask strips modifiers for the
    ''' Select while args keeps them, so Shift+Tab gives keyCode Tab and args.Shift True.
    ''' </summary>
    Public Function ProcessDgvDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim keyCode As Keys = keyData And Keys.KeyCode
        Dim args As New KeyEventArgs(keyData)

        RaiseEvent OwnKeyDown(Me, args)

        ' A listener that set Handled makes this return True without any grid handling.
        If Not args.Handled Then
            Try
                Select Case keyCode
                    Case Keys.Tab
                        If args.Shift Then

                            ' Backward never adds rows, so the flag passed has no effect on
                            ' Shift+Tab.
                            ProcessNavigation(Me.CurrentCell.RowIndex, Me.CurrentCell.ColumnIndex - 1, enDirection.Backward, Me.m_allowNewRow)
                            Return True

                        ElseIf ProcessNavigation(Me.CurrentCell.RowIndex, Me.CurrentCell.ColumnIndex + 1, enDirection.Forward, False) Then

                            Return True
                        Else
                            ' A forward Tab past the last cell of the last row falls to the base
                            ' dialog key handling.
                            Exit Select
                        End If

                    Case Keys.Enter
                        ProcessNavigation(Me.CurrentCell.RowIndex, Me.CurrentCell.ColumnIndex + 1, enDirection.Forward, Me.m_allowNewRow)
                        Return True
                    Case Else
                        Exit Select
                End Select
            Catch
            End Try

            ' Reached for other keys, for a forward Tab with nowhere to go, and after a swallowed
            ' exception.
            Return MyBase.ProcessDialogKey(keyData)

        Else : Return args.Handled
        End If

    End Function

#Region "Navigate in datagrid"

    Private Sub MIDataGridViewOperations_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectionChanged
        ' Cell-only selections are dropped; only whole-row selections survive.
        If Me.SelectedRows.Count = 0 Then Me.ClearSelection()
        If Me.SelectedRows.Count > 0 Then
            ' With a row selected, the current cell goes back to that row's first column and the
            ' pending edit is committed.
            Me.CurrentCell = Me.Rows(Me.CurrentCell.RowIndex).Cells(0)
            Me.EndEdit()
        End If
    End Sub

    ''' <summary>
    ''' A press on a read-only cell is not passed to the base, so neither selection nor current cell
    ''' changes; headers and empty area (index -1) go through normally.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim r As Integer = Me.HitTest(e.X, e.Y).RowIndex
        Dim c As Integer = Me.HitTest(e.X, e.Y).ColumnIndex

        If r > -1 AndAlso c > -1 Then
            If Not Me.Rows(r).Cells(c).ReadOnly Then
                MyBase.OnMouseDown(e)
            End If
        Else
            MyBase.OnMouseDown(e)
        End If
    End Sub

#End Region

    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseWheel(e)
        ' Base scrolling still happens; with Ctrl held each wheel event also steps opacity by
        ' 0.05, e.g. 0.2 to 0.25 on one notch up.
        If (ModifierKeys And Keys.Control) <> 0 Then
            If e.Delta > 0 Then
                Me.m_BackgroundImageOpacity += 0.05F
                If Me.m_BackgroundImageOpacity > 1 Then Me.m_BackgroundImageOpacity = 1
            Else
                Me.m_BackgroundImageOpacity -= 0.05F
                If Me.m_BackgroundImageOpacity < 0.1 Then Me.m_BackgroundImageOpacity = 0.1
            End If
            ' Redraws so PaintBackground applies the new opacity.
            Me.Invalidate()
        End If


    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)
        ' Image position depends on the control size, so any resize repaints it.
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Rows.Count and Columns.Count stand for the counts with no filter, which Mono gives as 0.
    ''' Recursive, by column Index, not display order. Read-only or hidden cells are skipped,
    ''' and forward moves wrap to the next row. Results of inner recursive calls are not passed
    ''' up, so False comes back only when this call itself leaves the last column of the last
    ''' row without adding, or when something throws.
    ''' </summary>
    Private Function ProcessNavigation(ByVal currentRowIndex As Integer, ByVal currentColIndex As Integer, ByVal direction As enDirection, ByVal allowAdd As Boolean) As Boolean
        Try
            Select Case direction
                Case enDirection.Forward
                    ' Past the last column. Example with three columns: Right at (1,2) calls with
                    ' (1,3); row 1 is not the last, so the move goes to (2,0).
                    If currentColIndex > Me.Columns.Count - 1 Then
                        If currentRowIndex = Me.Rows.Count - 1 Then
                            If allowAdd Then
                                RaiseEvent AddNewRow(Me, EventArgs.Empty)
                                ' The next call starts at column 0 of the row the handler is
                                ' expected to have appended.
                                ProcessNavigation(currentRowIndex + 1, 0, enDirection.Forward, allowAdd)
                            Else
                                Return False
                            End If
                        Else
                            ProcessNavigation(currentRowIndex + 1, 0, enDirection.Forward, allowAdd)
                            Exit Select
                        End If
                    Else
                        ' One nested call per skipped cell, so a long run of read-only cells means
                        ' as many nested calls.
                        If Me.Rows(currentRowIndex).Cells(currentColIndex).ReadOnly OrElse Not Me.Rows(currentRowIndex).Cells(currentColIndex).Visible Then
                            ProcessNavigation(currentRowIndex, currentColIndex + 1, direction, allowAdd)
                            Exit Select
                        Else
                            Me.CurrentCell = Me.Rows(currentRowIndex).Cells(currentColIndex)
                            Exit Select
                        End If
                    End If
                    Exit Select

                Case enDirection.Backward
                    ' Column -1 wraps to the last column of the row above; from row 0 the call
                    ' stops without moving.
                    If currentColIndex >= 0 Then
                        If Me.Rows(currentRowIndex).Cells(currentColIndex).ReadOnly OrElse Not Me.Rows(currentRowIndex).Cells(currentColIndex).Visible Then
                            ProcessNavigation(currentRowIndex, currentColIndex - 1, direction, allowAdd)
                            Exit Select
                        Else
                            Me.CurrentCell = Me.Rows(currentRowIndex).Cells(currentColIndex)
                            Exit Select
                        End If
                    Else
                        If currentRowIndex > 0 Then
                            ProcessNavigation(currentRowIndex - 1, Me.Columns.Count - 1, direction, allowAdd)
                        End If
                    End If
                    Exit Select

                Case enDirection.Downward
                    ' A target row past the end leaves the cell unchanged and still returns True.
                    If currentRowIndex <= Me.Rows.Count - 1 AndAlso (Not Me.Rows(currentRowIndex).Cells(currentColIndex).ReadOnly OrElse Not Me.Rows(currentRowIndex).Cells(currentColIndex).Visible) Then
                        Me.CurrentCell = Me.Rows(currentRowIndex).Cells(currentColIndex)
                    End If
                    Exit Select

            End Select
            ' True after every branch that did not return False, even when CurrentCell did not
            ' change.
            Return True
        Catch
            ' Any exception, such as indexing a row that does not exist, gives False.
            Return False
        End Try
    End Function

    Private Sub RepaintControl(ByVal sender As Object, ByVal e As EventArgs)

        If Me.Parent IsNot Nothing Then
            ' Same skin colours as OnCreateControl, but the plain branch here also resets header
            ' and selection colours to system colours, which OnCreateControl leaves alone.
            If SkinManager.ApplySkin Then
                Me.AlternatingRowsDefaultCellStyle.BackColor = SkinManager.DataGridAlternatingBackColor

                Me.ColumnHeadersDefaultCellStyle.BackColor = SkinManager.DataGridHeaderBackColor
                Me.ColumnHeadersDefaultCellStyle.ForeColor = SkinManager.DataGridHeaderForeColor

                Me.RowHeadersDefaultCellStyle.BackColor = SkinManager.DataGridHeaderBackColor
                Me.RowHeadersDefaultCellStyle.ForeColor = SkinManager.DataGridHeaderForeColor
                Me.RowHeadersDefaultCellStyle.SelectionBackColor = SkinManager.DataGridSelectionBackColor
                Me.RowHeadersDefaultCellStyle.SelectionForeColor = SkinManager.DataGridSelectionForeColor

                Me.GridColor = SkinManager.DataGridHeaderBackColor

                Me.DefaultCellStyle.SelectionBackColor = SkinManager.DataGridSelectionBackColor
                Me.DefaultCellStyle.SelectionForeColor = SkinManager.DataGridSelectionForeColor
            Else
                Me.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(235, 235, 235)

                Me.ColumnHeadersDefaultCellStyle.BackColor = SystemColors.Control
                Me.ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.WindowText

                Me.RowHeadersDefaultCellStyle.BackColor = SystemColors.Control
                Me.RowHeadersDefaultCellStyle.ForeColor = SystemColors.WindowText
                Me.RowHeadersDefaultCellStyle.SelectionBackColor = SystemColors.Highlight
                Me.RowHeadersDefaultCellStyle.SelectionForeColor = SystemColors.HighlightText

                Me.GridColor = Color.FromArgb(212, 208, 200)

                Me.DefaultCellStyle.SelectionBackColor = SystemColors.Highlight
                Me.DefaultCellStyle.SelectionForeColor = SystemColors.HighlightText
            End If
        Else
            MyBase.Dispose()
        End If

        ' Repaints so the new colours show at once.
        Me.Invalidate()
    End Sub

#End Region

End Class
