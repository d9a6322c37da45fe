' Hosts the checkable item list for an MICheckedComboBox in its own top-level form. Each
' activation snapshots every item's check state. Enter and losing activation commit the edits:
' when any check differs from the snapshot, the checked item texts, joined by the parent's
' separator, go into the parent's Text. Escape rolls the checks back to the snapshot. Each close
' through CloseDropDownForm then calls the parent's OnDropDownClosed.
Partial Public Class DropDownForm
    Inherits Form

    Private m_Parent As MICheckedComboBox
    ''' <summary>
    ''' Holds each item's check state as it stood at the last activation. It stays Nothing until the
    ''' first activation and is the baseline for change detection and for Escape rollback.
    ''' </summary>
    Dim valuesCheckedStatus() As Boolean

    Public Sub New(ByRef checkedComboBox As MICheckedComboBox)
        MyBase.New()
        m_Parent = checkedComboBox
        Me.InitializeComponent()
        Me.ShowInTaskbar = False
        valuesCheckedStatus = Nothing
    End Sub

    Public ReadOnly Property List() As CheckedListBox
        Get
            Return Me.listBox
        End Get
    End Property

    Public ReadOnly Property IsSelectedValueChanged() As Boolean
        Get
            ' Before the first activation there is no baseline, so nothing counts as changed.
            If valuesCheckedStatus Is Nothing Then
                Return False
            End If
            ' Compares item by item: a snapshot of {True, False} and live states of {True, True}
            ' return True at index 1.
            For i As Integer = 0 To listBox.Items.Count - 1
                If Not (valuesCheckedStatus(i) = listBox.GetItemChecked(i)) Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property CheckedItemsIndexes() As Integer()
        Get
            Dim checkedIndexes As List(Of Integer) = New List(Of Integer)
            For i As Integer = 0 To listBox.Items.Count - 1
                If (listBox.GetItemChecked(i) = True) Then
                    checkedIndexes.Add(i)
                End If
            Next
            Return checkedIndexes.ToArray
        End Get
    End Property

    Protected Overrides Sub OnActivated(ByVal e As EventArgs)
        MyBase.OnActivated(e)
        If valuesCheckedStatus Is Nothing OrElse valuesCheckedStatus.Length < listBox.Items.Count Then
            ' Allocated on the first activation and again once items outnumber the slots. A VB
            ' upper bound of Count gives Count + 1 slots, so 3 items give indexes 0..3.
            ReDim valuesCheckedStatus(listBox.Items.Count)
        End If
        ' Refilled on every activation, so each opening compares against the states shown when the
        ' form appeared.
        For i As Integer = 0 To listBox.Items.Count - 1
            valuesCheckedStatus(i) = listBox.GetItemChecked(i)
        Next
    End Sub

    Protected Overrides Sub OnDeactivate(ByVal e As EventArgs)
        MyBase.OnDeactivate(e)
        ' Clicking outside the form commits the edits just as Enter does.
        CloseDropDownForm(True)
    End Sub

    Public Function GetCheckedItemsStringValue() As String
        Dim checkedItemsStringValue As String = String.Empty
        ' Puts the separator only between entries: checked "A" and "C" with ", " give "A, C", and
        ' no checked items give an empty string.
        For i As Integer = 0 To listBox.CheckedItems.Count - 1
            checkedItemsStringValue = (checkedItemsStringValue & listBox.GetItemText(listBox.CheckedItems(i)))
            If (i < (listBox.CheckedItems.Count - 1)) Then
                checkedItemsStringValue = (checkedItemsStringValue & m_Parent.ValueSeparator)
            End If
        Next
        Return checkedItemsStringValue
    End Function

    Public Sub CloseDropDownForm(ByVal isChanged As Boolean)
        ' Does nothing while hidden. A commit writes Text only if some check changed; a cancel
        ' restores every item from the snapshot.
        If (Me.Visible = True) Then
            If (isChanged = True) Then
                If (Me.IsSelectedValueChanged = True) Then
                    m_Parent.Text = Me.GetCheckedItemsStringValue
                End If
            Else
                For i As Integer = 0 To listBox.Items.Count - 1

                    listBox.SetItemChecked(i, valuesCheckedStatus(i))
                Next

            End If
            ' The parent raises its closed events here, and its DropDownClosed handler hides this
            ' form.
            m_Parent.OnDropDownClosed(New EventArgs)
        End If
    End Sub

    Private Sub CheckedListBox_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles listBox.MouseMove
        ' Hovering selects the item under the pointer, so Backspace acts on it. IndexFromPoint
        ' gives -1 when the pointer is off the items.
        Dim itemIndex As Integer = Me.listBox.IndexFromPoint(e.Location)
        If (itemIndex >= 0) Then
            listBox.SetSelected(itemIndex, True)
        End If
    End Sub

    Private Sub CheckedListBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles listBox.KeyDown
        Select Case (e.KeyCode)
            Case Keys.Enter
                Me.CloseDropDownForm(True)
                e.Handled = True
                Return
            Case Keys.Escape
                Me.CloseDropDownForm(False)
                e.Handled = True
                Return
            ' Backspace unchecks the selected item and Delete unchecks all of them. The parent's
            ' Text changes only when the edits are committed.
            Case Keys.Back
                Dim selIdx As Integer = listBox.SelectedIndex
                If (selIdx > -1) Then
                    listBox.SetItemChecked(selIdx, False)
                End If
                e.Handled = True
                Return
            Case Keys.Delete
                For i As Integer = 0 To listBox.Items.Count - 1
                    listBox.SetItemChecked(i, False)
                Next
                e.Handled = True
                Return
        End Select
    End Sub

End Class
