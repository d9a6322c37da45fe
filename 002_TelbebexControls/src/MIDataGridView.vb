Imports System.ComponentModel

''' <summary>
''' Base of the Telbebex grids: a DataGridView whose Type says whether its cells can be edited,
''' and whose reader mode scrolls the rows while the middle mouse button is held and moved.
''' </summary>
Public Class MIDataGridView
    Inherits DataGridView

#Region " Constants"
    Public Enum DataGridViewType
        Editable = 0
        [ReadOnly] = 1
    End Enum
#End Region

#Region " Variables"
    Private m_type As DataGridViewType = DataGridViewType.Editable
    Private m_readerModeEnabled As Boolean
    ''' <summary>
    ''' Where the middle button went down and the first row shown then; -1 when not scrolling.
    ''' </summary>
    Private m_readerStartY As Integer
    Private m_readerFirstRow As Integer = -1
#End Region

    Public Sub New()
        MyBase.New()
        ' The grids add rows only through their own code, never through the built-in new row.
        Me.AllowUserToAddRows = False
    End Sub

#Region " Properties"
    <DefaultValue(GetType(DataGridViewType), "Editable")> _
    Public Property Type() As DataGridViewType
        Get
            Return m_type
        End Get
        Set(ByVal value As DataGridViewType)
            m_type = value
            Me.ReadOnly = (value = DataGridViewType.ReadOnly)
        End Set
    End Property

    <DefaultValue(False)> _
    Public Property ReaderModeEnabled() As Boolean
        Get
            Return m_readerModeEnabled
        End Get
        Set(ByVal value As Boolean)
            m_readerModeEnabled = value
        End Set
    End Property
#End Region

#Region " Reader mode"
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        If m_readerModeEnabled AndAlso e.Button = MouseButtons.Middle Then
            m_readerStartY = e.Y
            m_readerFirstRow = Me.FirstDisplayedScrollingRowIndex
        End If
        MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' The rows move by one for every row height the pointer moves, down for a downward move.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        If m_readerFirstRow >= 0 AndAlso e.Button = MouseButtons.Middle AndAlso Me.RowTemplate.Height > 0 Then
            Me.FirstDisplayedScrollingRowIndex = Math.Max(0, Math.Min(Me.RowCount - 1, _
                m_readerFirstRow + (e.Y - m_readerStartY) \ Me.RowTemplate.Height))
        End If
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Middle Then m_readerFirstRow = -1
        MyBase.OnMouseUp(e)
    End Sub
#End Region

    ''' <summary>
    ''' Mono opens no header cell's menu and sorts on a click of any button: there a right click
    ''' on a column header shows that header's menu instead.
    ''' </summary>
    Protected Overrides Sub OnColumnHeaderMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
        Dim menu As ContextMenuStrip = Me.Columns(e.ColumnIndex).HeaderCell.ContextMenuStrip
        If NativeMethods.OnMono AndAlso e.Button = MouseButtons.Right AndAlso menu IsNot Nothing Then
            Dim cell As Rectangle = Me.GetCellDisplayRectangle(e.ColumnIndex, -1, False)
            menu.Show(Me, cell.X + e.X, cell.Y + e.Y)
        Else
            MyBase.OnColumnHeaderMouseClick(e)
        End If
    End Sub
End Class
