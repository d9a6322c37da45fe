' A DataGridView text cell whose editor is MIDatagridViewTextBoxEditingControl and whose commit
' step can evaluate the edited text as a calculation. ParseFormattedValue checks the owning
' MIDataGridViewTextBoxColumn's flags: with PerformCalculation set it evaluates the editor's text
' through CommonModule.CalcString, otherwise it uses the base parser with the current date as a
' fallback. InitializeEditingControl loads the raw cell value into the editor. The editing control
' selects its text on focus and decides which keys it keeps from the grid.
Imports System.ComponentModel
Imports Telbebex.Common

Public Class TextBoxCalcCell
    Inherits DataGridViewTextBoxCell
    Private performCalculation As Boolean
    Public Overrides ReadOnly Property EditType() As System.Type

        Get
            Return GetType(MIDatagridViewTextBoxEditingControl)
        End Get
    End Property

    Public Sub New(ByVal performCalc As Boolean)
        performCalculation = performCalc
    End Sub

    Public Sub New()
        performCalculation = False
    End Sub

    Public Overrides Function ParseFormattedValue(ByVal formattedValue As Object, ByVal cellStyle As  _
        DataGridViewCellStyle, ByVal formattedValueTypeConverter As TypeConverter, ByVal valueTypeConverter As  _
        TypeConverter) As Object

        Dim val As Object
        ' The flags come from the owning column, not from this cell, and the cast requires the
        ' cell to sit in a MIDataGridViewTextBoxColumn. The calculation reads the live editor text
        ' rather than formattedValue.
        If CType(OwningColumn, MIDataGridViewTextBoxColumn).PerformCalculation = True Then
            If CType(OwningColumn, MIDataGridViewTextBoxColumn).IsWholeNumber = True Then
                ' Banker's rounding: a result of 2.5 stores 2 and 3.5 stores 4.
                val = Math.Round(CommonModule.CalcString(CType(DataGridView.EditingControl, TextBox).Text),  _
                    MidpointRounding.ToEven)
            Else
                val = CommonModule.CalcString(CType(DataGridView.EditingControl, TextBox).Text)
            End If
        Else

            Try
                val = MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter,  _
                    valueTypeConverter)
            Catch x As Exception
                ' If the text cannot be parsed for the cell's value type, today's date as
                ' dd-MM-yyyy is parsed instead, so the failure yields that value rather than an
                ' error.
                val = MyBase.ParseFormattedValue(Now.ToString("dd-MM-yyyy"), cellStyle, formattedValueTypeConverter,  _
                                                 valueTypeConverter)
            End Try
        End If

        Return val
    End Function

    'Overriden in order that cell were formated before editing
    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, _
            ByVal dataGridViewCellStyle As DataGridViewCellStyle)

        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)

        Dim editBox As TextBox = CType(DataGridView.EditingControl, TextBox)
        ' A DBNull value is replaced in the cell itself by 0 for Integer cells or an empty string
        ' otherwise, so CStr below has something it can convert.
        If IsDBNull(Value) Then
            If ValueType Is GetType(Integer) Then
                Value = 0
            Else
                Value = ""
            End If
        End If
        ' Copies the raw value, replacing the formatted text the base call put in the editor.
        editBox.Text = CStr(Value)
        editBox.BorderStyle = BorderStyle.Fixed3D
        editBox.Size = DataGridView.CurrentCell.Size
    End Sub
End Class

Friend Class MIDatagridViewTextBoxEditingControl
    Inherits DataGridViewTextBoxEditingControl
    Private dataGridViewControl As DataGridView
    Private valueIsChanged As Boolean
    Private rowIndexNum As Integer

    Public Sub New()
        valueIsChanged = False
    End Sub

    Private Sub MIDatagridViewTextBoxEditingControl_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        Me.SelectAll()
    End Sub
#Region " IDisposable Support "
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' Navigation keys stay with the editor while the caret can still move inside the text; when
    ''' all text is selected, or Left is pressed at position 0, or Right at the end, the grid gets
    ''' the key and moves to another cell. The grid's own preference argument is not consulted.
    ''' </summary>
    Public Overrides Function EditingControlWantsInputKey(ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean
        Select Case key And Keys.KeyCode
            Case Keys.Left, Keys.Right, Keys.Home, Keys.End, Keys.Prior, Keys.Next
                ' If all of the text is selected,
                ' let the DataGridView treat the key message
                If Me.SelectedText = Me.Text Then
                    Return False

                    ' If the caret is at the start of the text and is not
                    ' selecting all of the text, let the DataGridView treat
                    ' the LEFT ARROW key.
                ElseIf Me.SelectionStart = 0 And key = Keys.Left Then
                    Return False

                    ' If the caret is at the end of the text and is not
                    ' selecting all of the text, let the DataGridView treat
                    ' the RIGHT ARROW key.
                ElseIf Me.SelectionStart = Me.Text.Length And key = Keys.Right Then
                    Return False
                End If
                Return True
            ' Only these specific digit, punctuation and Q keys are claimed; every other key
            ' returns False and is left to the grid.
            Case Keys.D1, Keys.D3, Keys.D4, Keys.D5, Keys.D7, Keys.D9, Keys.Decimal, Keys.OemPeriod, Keys.OemQuestion, Keys.OemQuotes, Keys.Q
                Return True
            Case Else
                Return False
        End Select
    End Function
End Class
