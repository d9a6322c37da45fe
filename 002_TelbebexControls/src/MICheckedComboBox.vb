' Builds a multi-select combo box: the items live in a DropDownForm, and the combo's Text shows
' the checked item texts joined by ValueSeparator. Opening the drop-down sizes the form and places
' it beside the combo. A close goes through OnDropDownClosed, which raises SelectedIndexChanged
' and ControlTextChanged; the base DropDownClosed event then reaches DropDownItemsClosed, which
' hides the form unless the pointer is over it. Also here are a combo that reports the native
' close-up notification and a list box that reworks keys while operational.
Imports System.Collections.Generic

Public Class MICheckedComboBox
    Inherits MIComboBox
    Private separator As String
    Private dropDownForm As DropDownForm
    Public Event ItemCheck As System.Windows.Forms.ItemCheckEventHandler
    Public Event SelectedIndexChanged As EventHandler
    Public Event ControlTextChanged As TextChangedDelegate
    ''' <summary>
    ''' When False, the next ItemCheck from the list is not forwarded. CheckedListBox_ItemCheck
    ''' resets it to True after every event.
    ''' </summary>
    Dim isRaiseItemCheckEvent As Boolean = True
    Public Sub New()
        MyBase.New()
        Me.DrawMode = Windows.Forms.DrawMode.OwnerDrawVariable
        Me.separator = ", "
        ' Keeps the native drop-down at one pixel high; the items are shown in DropDownForm
        ' instead.
        Me.DropDownHeight = 1
        Me.DropDownStyle = ComboBoxStyle.DropDown
        dropDownForm = New DropDownForm(Me)
        Me.CheckOnClick = True
        Me.MaxDropDownItems = 5
        ' Forwarding the list's ItemCheck lets subscribers see checks made in the form. The
        ' DropDownClosed handler hides the form after each close.
        AddHandler dropDownForm.List.ItemCheck, AddressOf CheckedListBox_ItemCheck
        AddHandler DropDownClosed, AddressOf DropDownItemsClosed
    End Sub

    Public Property CheckOnClick() As Boolean
        Get
            Return dropDownForm.List.CheckOnClick
        End Get
        Set(ByVal value As Boolean)
            dropDownForm.List.CheckOnClick = value
        End Set
    End Property

    Public Property DisplayMember() As String
        Get
            Return dropDownForm.List.DisplayMember
        End Get
        Set(ByVal value As String)
            dropDownForm.List.DisplayMember = value
        End Set
    End Property

    Public ReadOnly Property Items() As CheckedListBox.ObjectCollection
        Get
            Return dropDownForm.List.Items
        End Get
    End Property

    Public ReadOnly Property CheckedItems() As Object()
        Get
            Dim checkedItemsList As List(Of Object) = New List(Of Object)
            For i As Integer = 0 To dropDownForm.List.Items.Count - 1
                If (dropDownForm.List.GetItemChecked(i) = True) Then
                    checkedItemsList.Add(dropDownForm.List.Items(i))
                End If
            Next
            Return checkedItemsList.ToArray
        End Get
    End Property

    Public Property ValueSeparator() As String
        Get
            Return Me.separator
        End Get
        Set(ByVal value As String)
            Me.separator = value
        End Set
    End Property

    Public ReadOnly Property IsSelectedValueChanged() As Boolean
        Get
            Return dropDownForm.IsSelectedValueChanged
        End Get
    End Property

    Private Sub CheckedListBox_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs)
        If isRaiseItemCheckEvent = True Then
            RaiseEvent ItemCheck(sender, e)
        End If
        isRaiseItemCheckEvent = True
    End Sub

    Private Sub DropDownItemsClosed(ByVal sender As Object, ByVal e As EventArgs)
        ' When the pointer lies strictly inside the form's screen bounds, focus goes back to the
        ' list and the form stays open.
        If ((Cursor.Position.X > dropDownForm.Location.X) AndAlso _
            (Cursor.Position.X < (dropDownForm.Location.X + dropDownForm.Width))) Then
            If ((Cursor.Position.Y > dropDownForm.Location.Y) AndAlso _
                (Cursor.Position.Y < (dropDownForm.Location.Y + dropDownForm.Height))) Then
                dropDownForm.List.Focus()
                Return
            End If
        End If
        ' Otherwise a separate thread uses Invoke to move the hide and the parent focus onto the
        ' UI thread, so they run after the current close handling returns. A disposing or disposed
        ' control skips this, and any exception is dropped.
        Dim oThread As New System.Threading.Thread(
                Sub()
                    Try
                        If (Disposing) OrElse (IsDisposed) Then
                            Return
                        End If
                        Invoke(Sub()

                                   dropDownForm.Hide()
                                   Me.Parent.Focus()
                               End Sub
                               )
                    Catch ex As Exception

                    End Try

                End Sub)
        oThread.Start()

    End Sub

    Protected Overrides Sub OnDropDown(ByVal e As EventArgs)
        MyBase.OnDropDown(e)
        DoDrowDown()
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        If (e.KeyCode = Keys.Down) OrElse (e.KeyCode = Keys.Up) Then
            OnDropDown(Nothing)
        End If
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        ' Marking every key press as handled keeps typed characters out of the text part, so Text
        ' changes only through checks.
        e.Handled = True
        MyBase.OnKeyPress(e)
    End Sub


    Private Sub DoDrowDown()
        If dropDownForm.Visible = False Then
            ' The form takes the combo's width and one row per visible item, each row the combo
            ' height plus one pixel. A height of 21 with 8 items and MaxDropDownItems 5 gives 22 *
            ' 5 = 110. An empty list still gets one row.
            Dim rect As Rectangle = Me.RectangleToScreen(Me.ClientRectangle)
            Dim deskrop As Rectangle = My.Computer.Screen.WorkingArea
            Dim maxItems As Integer = dropDownForm.List.Items.Count
            If (maxItems > Me.MaxDropDownItems) Then
                maxItems = Me.MaxDropDownItems
            ElseIf maxItems = 0 Then
                maxItems = 1
            End If

            dropDownForm.Size = New Size(Me.Width, (Me.Height + 1) * maxItems)
            ' Opens below the combo when the combo's bottom plus the form's height stays under the
            ' working area's height, and above it otherwise.
            If (((rect.Location.Y + rect.Height) + dropDownForm.Height) < deskrop.Height) Then

                dropDownForm.Location = New Point(rect.X, rect.Y + Me.Size.Height)
            Else
                dropDownForm.Location = New Point(rect.X, rect.Y - dropDownForm.Height)
            End If

            ' Showing the form with the combo as owner keeps it above the combo. Focus on the list
            ' sends keys to DropDownForm's KeyDown handler.
            dropDownForm.Show(Me)
            dropDownForm.List.Focus()
        End If
    End Sub


    Public Function GetItemChecked(ByVal index As Integer) As Boolean
        ' Indexes outside 0 to Count - 1 raise IndexOutOfRangeException before the list is
        ' touched.
        If (index < 0) OrElse (index >= dropDownForm.List.Items.Count) Then
            Throw New IndexOutOfRangeException
        End If
        Return Me.dropDownForm.List.GetItemChecked(index)
    End Function

    Public Sub SetItemChecked(ByVal index As Integer, ByVal isChecked As Boolean, Optional ByVal flag As Boolean = True)
        If (index < 0) OrElse (index >= dropDownForm.List.Items.Count) Then
            Throw New IndexOutOfRangeException
        End If
        ' Passing flag as False hides this change from ItemCheck subscribers. Text is then rebuilt
        ' from all checks, and ControlTextChanged reports the old and new text even when they
        ' match.
        Me.isRaiseItemCheckEvent = flag
        dropDownForm.List.SetItemChecked(index, isChecked)
        Dim oldText As String = Me.Text
        Me.Text = dropDownForm.GetCheckedItemsStringValue()
        RaiseEvent ControlTextChanged(oldText, Me.Text)
    End Sub

    ''' <summary>
    ''' Rebuilds Text, then prepends the item text and separator when checked, or removes the
    ''' item's own entry when unchecked.
    ''' </summary>
    Public Sub UpdateItemsStringValue(ByVal valueIndex As Integer, ByVal isChecked As Boolean)
        Me.Text = dropDownForm.GetCheckedItemsStringValue()
        Dim itemStrValue As String = dropDownForm.List.GetItemText(dropDownForm.List.Items(valueIndex))
        Select Case isChecked
            Case True
                Me.Text = (itemStrValue & Me.ValueSeparator) & Me.Text
            Case Else
                Dim entries As New List(Of String)(Me.Text.Split(New String() {Me.ValueSeparator}, StringSplitOptions.None))
                entries.Remove(itemStrValue)
                Me.Text = String.Join(Me.ValueSeparator, entries.ToArray())
        End Select
    End Sub

    ''' <summary>
    ''' Called by DropDownForm when it closes. MyBase raises DropDownClosed, which reaches
    ''' DropDownItemsClosed. SelectedIndexChanged fires only if the checks differ from the form's
    ''' snapshot. ControlTextChanged always fires, with the current text as both arguments.
    ''' </summary>
    Public Overloads Sub OnDropDownClosed(ByVal e As EventArgs)
        MyBase.OnDropDownClosed(e)

        If dropDownForm.IsSelectedValueChanged Then
            RaiseEvent SelectedIndexChanged(Me, e)
        End If
        RaiseEvent ControlTextChanged(Me.Text, Me.Text)

    End Sub
    Public Delegate Sub TextChangedDelegate(ByVal previousText As String, ByVal newText As String)
End Class

Friend Class CloseUpEventCombo
    Inherits ComboBox
    Private Const WM_USER As Integer = &H400
    Private Const WM_COMMAND As Integer = &H111
    ''' <summary>
    ''' OCM__BASE is 0x400 + 0x1C00 = 0x2000, so OCM_COMMAND is 0x2111, which is WM_COMMAND
    ''' reflected back to the child control.
    ''' </summary>
    Private Const OCM__BASE As Integer = WM_USER + &H1C00

    Private Const OCM_COMMAND As Integer = OCM__BASE + WM_COMMAND
    Public Event CloseUp()

    Private Function HIWORD(ByVal value As Integer) As Short
        ' Point(Integer) puts the low 16 bits in X and the high 16 bits in Y, so Y is the high
        ' word.
        Dim pnt As New Point(value)
        Return CShort(pnt.Y)
    End Function

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If (m.Msg = OCM_COMMAND) Then
            ' The high word of WParam holds the notification code; 8 is CBN_CLOSEUP, sent when the
            ' list closes.
            If HIWORD(m.WParam.ToInt32()) = 8 Then
                RaiseEvent CloseUp()
            End If
        End If
        MyBase.WndProc(m)
    End Sub

End Class

Friend Class CollapsedListBox
    Inherits ListBox
    Private m_IsOperational As Boolean = False
    Friend Event KeyPressed(ByVal Key As Keys)
    Dim sendKeysStopper As Boolean
    Friend Property IsOperational() As Boolean
        Get
            Return m_IsOperational
        End Get
        Set(ByVal value As Boolean)
            m_IsOperational = value
        End Set
    End Property

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Every command key is reported through KeyPressed, except the Tab that the Enter branch
        ' sends itself.
        If sendKeysStopper = False Then
            RaiseEvent KeyPressed(keyData)
        End If
        ' While operational, Up and Down go to OnKeyDown and Enter moves focus to the next
        ' control. The listed Shift and Control combinations are swallowed with no action, and
        ' every other key falls through to normal processing.
        If m_IsOperational = True Then
            Select Case (keyData)
                Case Keys.Down, Keys.Up
                    OnKeyDown(New KeyEventArgs(keyData))
                    Return True
                Case Keys.Enter
                    Try
                        ' Under Mono a sent Tab moves no focus, so the next control in tab order
                        ' is selected as the Tab would.
                        If NativeMethods.OnMono Then FindForm().SelectNextControl(Me, True, True, True, True) : Return True
                        sendKeysStopper = True
                        SendKeys.SendWait("{TAB}")
                        sendKeysStopper = False
                    Catch ex As Exception

                    End Try

                    Return True
                Case Keys.Control Or Keys.Shift
                Case Keys.Control Or Keys.A
                Case Keys.Control Or Keys.Home
                Case Keys.Control Or Keys.End
                Case Keys.Shift Or Keys.Up
                Case Keys.Shift Or Keys.Down
                Case Keys.Shift Or Keys.PageUp
                Case Keys.Shift Or Keys.PageDown
                Case Keys.Shift Or Keys.Home
                Case Keys.Shift Or Keys.End
                Case Keys.Control Or Keys.Shift Or Keys.PageUp
                Case Keys.Control Or Keys.Shift Or Keys.PageDown
                Case Keys.Control Or Keys.Shift Or Keys.Home
                Case Keys.Control Or Keys.Shift Or Keys.End
                Case Keys.Control Or Keys.Shift Or Keys.Up
                Case Keys.Control Or Keys.Shift Or Keys.Down
                Case Else
                    Return False
            End Select
            Return True
        End If
        Return False
    End Function

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        'Handle Tab key behaviour.
        If m_IsOperational = True Then
            ' While operational, any message whose WParam equals the Tab key code has it cleared
            ' before base handling.
            If m.WParam.ToInt32 = Keys.Tab Then
                m.WParam = IntPtr.Zero
            End If
        End If
        MyBase.WndProc(m)
    End Sub
End Class
