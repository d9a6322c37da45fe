''' <summary>
''' Supplies a grid column whose cells are edited in an MITextBox with its browse button turned on.
''' The column's constructors build a TextBoxCell template, optionally with a maximum input length,
''' and the CellTemplate setter rejects other cell types. When editing starts, the grid creates the
''' cell's EditType control; InitializeEditingControl loads the cell value into it, sizes it to the
''' current cell and places the browse button, joining it to the grid itself on Mono.
''' DetachEditingControl clears autocomplete before the shared control moves to another cell. The
''' editor marks the cell dirty on each text change and decides which keys it keeps.
''' </summary>
Public Class MIDataGridViewOperationsTextBoxColumn
    Inherits DataGridViewColumn
    Public Sub New(ByVal maxInputLength As Integer)
        MyBase.New(New TextBoxCell(maxInputLength))
    End Sub

    Public Sub New()
        MyBase.New(New TextBoxCell())
    End Sub

    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            ' Nothing is accepted, as are cells derived from TextBoxCell.
            If value IsNot Nothing AndAlso Not GetType(TextBoxCell).IsAssignableFrom(value.GetType()) Then
                Throw New InvalidCastException("Must be a TextBoxCell")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property
End Class

Public Class TextBoxCell
    Inherits DataGridViewTextBoxCell

    Public Event OwnKeyDown As EventHandler(Of KeyEventArgs)

    Public Sub New(ByVal inputLength As Integer)
        MyBase.New()
        ' On Mono this value is copied to the editor's MaxLength when editing starts.
        MaxInputLength = inputLength
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The grid creates one control of this type and reuses it for every cell with the same
    ''' EditType.
    ''' </summary>
    Public Overrides ReadOnly Property EditType() As Type
        Get
            Return GetType(MITextBoxEditingControl)
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType() As Type
        Get
            Return GetType(String)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            ' New rows start with an empty string instead of Nothing.
            Return String.Empty
        End Get
    End Property

    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        ' Mono's base puts its own text editor in place of the grid's MITextBox, so there the
        ' editor is joined to the grid here.
        If Not NativeMethods.OnMono Then MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        ' The cast holds because EditType creates an MITextBoxEditingControl, which inherits
        ' MITextBox.
        Dim ctl As MITextBox = DirectCast(DataGridView.EditingControl, MITextBox)
        If NativeMethods.OnMono Then
            ' Set before Text is written, so OnTextChanged has a grid to notify.
            DirectCast(ctl, IDataGridViewEditingControl).EditingControlDataGridView = DataGridView
            ctl.MaxLength = MaxInputLength
        End If
        If IsDBNull(Value) Then
            ' This writes "" into the cell itself, not only into the editor.
            Value = ""
        End If
        ctl.Text = Value
        ctl.BorderStyle = BorderStyle.Fixed3D
        ctl.Size = DataGridView.CurrentCell.Size
        ctl.SetBrowseButtonLocation()
        If (ctl.Controls.Contains(ctl.Browse_Button)) Then
            ' With an 18-pixel editor and a top margin of 3, the button is 11 pixels high.
            ctl.Browse_Button.Height = ctl.Height - 4 - ctl.Margin.Top
        End If

    End Sub

    Public Overrides Sub DetachEditingControl()
        ' The grid reuses one editing control across cells. Clearing the autocomplete list
        ' stops it carrying over to the next cell. It is cleared first, as Mono's base removes
        ' the grid's editing control.
        DirectCast(DataGridView.EditingControl, TextBox).AutoCompleteCustomSource = Nothing
        DirectCast(DataGridView.EditingControl, TextBox).AutoCompleteMode = AutoCompleteMode.None
        MyBase.DetachEditingControl()
    End Sub
End Class

''' <summary>
''' Exposes the MITextBox's Text as the cell's edited value through the grid's editing interface.
''' </summary>
Friend Class MITextBoxEditingControl
    Inherits MITextBox
    Implements IDataGridViewEditingControl

    Dim dataGridViewControl As DataGridView
    ''' <summary>
    ''' Set True by each text change; the grid can reset it through EditingControlValueChanged.
    ''' </summary>
    Dim valueIsChanged As Boolean = False
    Private rowIndexNum As Integer

    Public Sub New()

        MyBase.New()
        ' Turns on the browse button that InitializeEditingControl sizes when it is among the
        ' editor's controls.
        Me.BrowseButton = True
    End Sub

    Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return Text
        End Get
        Set(ByVal value As Object)
            ' Non-string values are ignored and the text stays as it was.
            If TypeOf value Is String Then
                Text = CStr(value)
            End If
        End Set
    End Property

    Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return rowIndexNum
        End Get
        Set(ByVal value As Integer)
            rowIndexNum = value
        End Set
    End Property

    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            ' The grid does not move or resize the editor when its value changes.
            Return False
        End Get
    End Property

    Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return dataGridViewControl
        End Get
        Set(ByVal value As DataGridView)
            dataGridViewControl = value
        End Set
    End Property

    Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return valueIsChanged
        End Get
        Set(ByVal value As Boolean)
            valueIsChanged = value
        End Set
    End Property

    Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        ' Notify the DataGridView that the contents of the cell have changed.
        valueIsChanged = True
        Me.EditingControlDataGridView.NotifyCurrentCellDirty(True)
        MyBase.OnTextChanged(e)
    End Sub

    Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return Text
    End Function

    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        ' Only font and back colour carry over; alignment and fore colour stay the editor's own.
        Font = dataGridViewCellStyle.Font
        BackColor = dataGridViewCellStyle.BackColor
    End Sub

    ''' <summary>
    ''' True keeps the key in the editor, False lets the grid act on it; dataGridViewWantsInputKey
    ''' is not consulted.
    ''' </summary>
    Public Function EditingControlWantsInputKey(ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey

        Select Case key And Keys.KeyCode
            Case Keys.PageDown, Keys.PageUp, Keys.Home, Keys.End, Keys.Left, Keys.Right
                ' Let the DataGridView handle the keys listed above.
                If Me.SelectedText = Me.Text Then
                    Return False
                ElseIf Me.SelectionStart = 0 And key = Keys.Left Then
                    Return False
                ElseIf Me.SelectionStart = Me.Text.Length And key = Keys.Right Then
                    Return False
                Else
                    Return True
                End If
            Case Keys.OemQuestion, Keys.OemPeriod, Keys.Decimal, Keys.OemQuotes, Keys.D7, Keys.D4, Keys.D3, Keys.Q, Keys.D1, Keys.D9, Keys.D5
                ' These keys are kept in the editor, so the grid does not act on them.
                Return True
            Case Else
                ' Up, Down, Enter, Tab and every key not listed are left to the grid.
                Return False
        End Select
    End Function

    ''' <summary>
    ''' selectAll is ignored, so entering a cell selects nothing here.
    ''' </summary>
    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
    End Sub
End Class
