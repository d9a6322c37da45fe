' Shows a date picker dialog built around MyCalendar that returns OK when Today is clicked or a
' date is double-clicked. Load restores saved state from "Calendar.dat" and then reads the date
' back from the calendar's tag. Closing runs the same steps in reverse, so the date is written to
' the tag before saving. Arrow keys are caught in ProcessCmdKey and sent to the KeyDown handler,
' which moves the date by one day or one week.
Imports Telbebex.Common.Serialization
Imports Telbebex.Common.CommonModule
Imports Telbebex.Resources.Dictionary
Public Class CalendarForm
    Inherits MIForm

    Public Sub New()
        InitializeComponent()
        MyCalendar.SetCalendarColors()
    End Sub

    Private Sub CalendarForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Clears the busy state once the dialog is shown, then focuses the calendar so its KeyDown
        ' handler receives keys.
        Common.CommonModule.Busy(False)
        MyCalendar.Focus()
    End Sub

    Private Sub btnToday_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToday.Click
        MyCalendar.Date = DateTime.Now
        ' On a modal form, setting DialogResult closes it, so Today both picks the date and ends
        ' the dialog.
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub CalendarForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        MyCalendar.PutDateIntoTag()
        Save("Calendar.dat", Me, MyCalendar)
    End Sub

    Private Sub CalendarForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SetHelpKeyword(Me, GetResource("strCalendarToolbar"))
        Restore("Calendar.dat", Me, MyCalendar)
        MyCalendar.GetDateFromTag()
    End Sub

    Private Sub MyCalendar_DoubleClickDate() Handles MyCalendar.DoubleClickDate
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        ' Returning True marks the arrow key as handled, so the default focus navigation never
        ' sees it and it only moves the date.
        If keyData = Keys.Left Or keyData = Keys.Right Or keyData = Keys.Up Or keyData = Keys.Down Then
            MyCalendar_KeyDown(msg, New KeyEventArgs(keyData))
            Return True
        Else
            Return False
        End If


    End Function

    Private Sub MyCalendar_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyCalendar.KeyDown
        Select Case e.KeyData
            Case Keys.Left
                MyCalendar.Date = MyCalendar.Date.AddDays(-1)
            Case Keys.Right
                MyCalendar.Date = MyCalendar.Date.AddDays(+1)
            Case Keys.Up
                ' Up and Down step seven days, so the selection stays on the same weekday in the
                ' row above or below.
                MyCalendar.Date = MyCalendar.Date.AddDays(-7)
            Case Keys.Down
                MyCalendar.Date = MyCalendar.Date.AddDays(+7)
            ' Escape does not pass through ProcessCmdKey and reaches this branch only through the
            ' calendar's own KeyDown event.
            Case Keys.Escape
                Me.Close()

        End Select

    End Sub
End Class
