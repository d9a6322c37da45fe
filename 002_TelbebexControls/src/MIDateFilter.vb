' Builds a date-range filter from a period combo box and two From/To text boxes inside a group
' box. Choosing a preset runs SetDateFilter, which fills and locks both boxes, then raises
' DateFilterChanged for every preset except Custom, which unlocks the boxes instead. Typing in a
' box is blocked; Delete clears it, and F4 or a double-click picks a date from CalendarForm, each
' raising the event. Each box keeps its date twice: a short-date string in Tag, which the getters
' read, and display text formatted with SystemDTFI.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports Telbebex.Common
Imports Telbebex.Common.CommonModule
Imports Telbebex.Resources


Public Class MIDateFilter

    Private Const dateFormat As String = "yyyy-MM-dd"
    Private m_isSidePanel As Boolean = False

    Public Event DateFilterChanged As EventHandler

    ''' <summary>
    ''' Returns Nothing when no date is stored. A Tag that converts to the default Date also returns
    ''' Nothing and, as a side effect of reading, blanks the box's text. Otherwise the stored
    ''' short-date string is parsed with CDate and rewritten in the fixed yyyy-MM-dd form, whatever
    ''' the display culture.
    ''' </summary>
    Public ReadOnly Property FormattedDateFrom() As String
        Get
            If tbDateFrom.Tag Is Nothing Then
                Return Nothing
            ElseIf CDate(tbDateFrom.Tag) = Nothing Then
                tbDateFrom.Text = ""
                Return Nothing
            Else
                Return CDate(tbDateFrom.Tag).ToString(dateFormat)
            End If
        End Get
    End Property

    Public ReadOnly Property FormattedDateTo() As String
        Get
            If tbDateTo.Tag Is Nothing Then
                Return Nothing
            ElseIf CDate(tbDateTo.Tag) = Nothing Then
                tbDateTo.Text = ""
                Return Nothing
            Else
                Return CDate(tbDateTo.Tag).ToString(dateFormat)
            End If
        End Get
    End Property

    Public ReadOnly Property SelectedDateRange() As ComboItem
        Get
            Return CType(cmbPeriod.SelectedItem, ComboItem)
        End Get
    End Property

    Public Property DateRangeSelectedIndex() As Integer
        Get
            Return cmbPeriod.SelectedIndex
        End Get
        Set(ByVal value As Integer)
            cmbPeriod.SelectedIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Converts the Tag string back to a DateTime; with no stored date, converting Nothing yields
    ''' the default Date rather than failing. The setter updates Tag and text together but neither
    ''' locks the box nor raises DateFilterChanged.
    ''' </summary>
    Public Property DateFrom() As DateTime
        Get
            Return CType(tbDateFrom.Tag, DateTime)
        End Get
        Set(ByVal value As DateTime)
            tbDateFrom.Text = value.ToString("d", SystemDTFI)
            tbDateFrom.Tag = value.ToShortDateString
        End Set
    End Property

    Public Property DateTo() As DateTime
        Get
            Return CType(tbDateTo.Tag, DateTime)
        End Get
        Set(ByVal value As DateTime)
            tbDateTo.Text = value.ToString("d", SystemDTFI)
            tbDateTo.Tag = value.ToShortDateString
        End Set
    End Property

    Public Property LabelDate() As MILabel
        Get
            Return lblDate
        End Get
        Set(ByVal value As MILabel)
            lblDate = value
        End Set
    End Property

    Public Property LabelPeriod() As MILabel
        Get
            Return lblPeriod
        End Get
        Set(ByVal value As MILabel)
            lblPeriod = value
        End Set
    End Property

    Public Property MyCmbPeriod() As MIComboBox
        Get
            Return cmbPeriod
        End Get
        Private Set(ByVal value As MIComboBox)
            cmbPeriod = value
        End Set
    End Property

    Public Property DateTo_Object() As MITextBox
        Get
            Return tbDateTo
        End Get
        Private Set(ByVal value As MITextBox)
            tbDateTo = value
        End Set
    End Property

    Public Property DateFrom_Object() As MITextBox
        Get
            Return tbDateFrom
        End Get
        Private Set(ByVal value As MITextBox)
            tbDateFrom = value
        End Set
    End Property

    ''' <summary>
    ''' Only read by LocalizeControls during handle creation, so it must be set before the handle
    ''' exists to skip localizing and resizing the labels.
    ''' </summary>
    Public WriteOnly Property isSidePanel() As Boolean
        Set(ByVal value As Boolean)
            m_isSidePanel = value
        End Set
    End Property

    Public Property MyGrpFilter() As MIGroupBox
        Get
            Return grpFilter
        End Get
        Set(ByVal value As MIGroupBox)
            grpFilter = value
        End Set
    End Property


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The add order fixes the indexes used by DateRangeSelectedIndex: 0 All, 1 Today, 2 WeekAgo, 3
    ''' MonthAgo, 4 YearAgo, 5 Custom. Each item carries its DateFilterRange as the value
    ''' SetDateFilter switches on.
    ''' </summary>
    Private Sub FillFilterPresets()
        cmbPeriod.Items.Add(New ComboItem(DateFilterRange.All, Dictionary.GetResource("strAll"), ""))
        cmbPeriod.Items.Add(New ComboItem(DateFilterRange.Today, Dictionary.GetResource("strToday"), ""))
        cmbPeriod.Items.Add(New ComboItem(DateFilterRange.WeekAgo, Dictionary.GetResource("strWeekAgo"), ""))
        cmbPeriod.Items.Add(New ComboItem(DateFilterRange.MonthAgo, Dictionary.GetResource("strMonthAgo"), ""))
        cmbPeriod.Items.Add(New ComboItem(DateFilterRange.YearAgo, Dictionary.GetResource("strYearAgo"), ""))
        cmbPeriod.Items.Add(New ComboItem(DateFilterRange.Custom, Dictionary.GetResource("strCustom"), ""))
    End Sub

    Private Sub LocalizeControls()
        If m_isSidePanel = False Then
            lblPeriod.Text = Dictionary.GetResource("lblPeriod.Text")
            lblDate.Text = Dictionary.GetResource("lblDate.Text")
            ' Only the Armenian culture ("hy") gets the wider layout: labels become 140 pixels,
            ' the combo and From box move to x 146, and the combo fills the rest of the group,
            ' e.g. a 400-pixel group leaves a 248-pixel combo.
            Select Case Dictionary.Culture.TwoLetterISOLanguageName.ToLower
                Case "hy"
                    lblPeriod.Width = 140
                    lblDate.Width = 140
                    cmbPeriod.Width = grpFilter.Width - 152
                    cmbPeriod.Location = New Drawing.Point(146, 12)
                    tbDateFrom.Location = New Drawing.Point(146, 38)
            End Select
        End If
    End Sub

    Private Sub SetDateFilter()
        Dim cmbSelItem As ComboItem = TryCast(cmbPeriod.SelectedItem, ComboItem)
        If cmbSelItem IsNot Nothing Then
            ' Custom only unlocks the boxes and keeps whatever dates they already hold. Every
            ' other preset writes and locks both boxes; All passes a time-only literal equal to
            ' the default Date, so SetDateFilterValue clears both boxes.
            Dim period As DateFilterRange = CType(cmbSelItem.Value, DateFilterRange)
            Select Case period
                Case DateFilterRange.Custom
                    tbDateFrom.Enabled = True
                    tbDateTo.Enabled = True
                Case DateFilterRange.All
                    SetDateFilterValue(tbDateFrom, #12:00:00 AM#)
                    SetDateFilterValue(tbDateTo, #12:00:00 AM#)
                Case DateFilterRange.Today
                    SetDateFilterValue(tbDateFrom, DateTime.Now)
                    SetDateFilterValue(tbDateTo, DateTime.Now)
                Case DateFilterRange.WeekAgo
                    ' The time of day from Now is dropped because only the short date is stored,
                    ' so the range starts on the calendar day seven days back.
                    SetDateFilterValue(tbDateFrom, Now.AddDays(-7D))
                    SetDateFilterValue(tbDateTo, DateTime.Now)
                Case DateFilterRange.MonthAgo
                    SetDateFilterValue(tbDateFrom, DateTime.Now.AddMonths(-1))
                    SetDateFilterValue(tbDateTo, DateTime.Now)
                Case DateFilterRange.YearAgo
                    SetDateFilterValue(tbDateFrom, DateTime.Now.AddYears(-1))
                    SetDateFilterValue(tbDateTo, DateTime.Now)
            End Select
        End If
    End Sub

    Private Sub SetDateFilterValue(ByRef tb As MITextBox, ByVal value As DateTime)
        ' A default Date means "no date": Tag becomes Nothing so FormattedDateFrom/To return
        ' Nothing. Both branches disable the box, since only the Custom preset re-enables it.
        If value = Nothing Then
            tb.Tag = Nothing
            tb.Enabled = False
            tb.Text = String.Empty
        Else
            tb.Enabled = False
            ' Tag uses the current culture's short date so CDate and CType can read it back, while
            ' Text follows SystemDTFI.
            tb.Tag = value.ToShortDateString
            tb.Text = value.ToString("d", SystemDTFI)
        End If
    End Sub

    ''' <summary>
    ''' Invalidates each child of grpFilter explicitly before the control itself; controls outside
    ''' grpFilter rely on the base call.
    ''' </summary>
    Public Overloads Sub Invalidate()
        For Each ctl As Control In grpFilter.Controls
            ctl.Invalidate()
        Next
        MyBase.Invalidate()
    End Sub

    ''' <summary>
    ''' Runs on every handle creation; the six presets are added only the first time.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        MyBase.OnHandleCreated(e)
        LocalizeControls()
        If cmbPeriod.Items.Count = 0 Then FillFilterPresets()
    End Sub

    ''' <summary>
    ''' SetDateFilter runs first so the boxes already hold the new range when listeners handle
    ''' DateFilterChanged. Custom raises nothing here; its event comes later from Delete or a
    ''' calendar pick.
    ''' </summary>
    Private Sub cmbPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPeriod.SelectedIndexChanged
        SetDateFilter()

        Dim item As ComboItem = TryCast(cmbPeriod.SelectedItem, ComboItem)
        If item IsNot Nothing Then
            If item.Value <> DateFilterRange.Custom Then
                RaiseEvent DateFilterChanged(Me, EventArgs.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared by both boxes; sender says which one to change. Delete stores no date and raises the
    ''' event at once. F4 opens CalendarForm modally and only on OK stores the picked short date in
    ''' Tag and the calendar's SystemDate as text, then raises the event; a cancelled dialog leaves
    ''' the box unchanged.
    ''' </summary>
    Private Sub tbDates_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles tbDateFrom.KeyDown, tbDateTo.KeyDown
        Dim tb As MITextBox = CType(sender, MITextBox)
        Select Case e.KeyCode
            Case Keys.Delete
                tb.Text = String.Empty
                tb.Tag = Nothing
                RaiseEvent DateFilterChanged(Me, EventArgs.Empty)
                e.Handled = False
            Case Keys.F4
                Dim frmCalendar As New CalendarForm()
                frmCalendar.ShowDialog()
                If frmCalendar.DialogResult = DialogResult.OK Then
                    tb.Tag = frmCalendar.MyCalendar.Date.ToShortDateString
                    tb.Text = frmCalendar.MyCalendar.SystemDate
                    tb.SelectAll()
                    RaiseEvent DateFilterChanged(Me, EventArgs.Empty)
                End If
                ' Disposed whether or not the dialog was confirmed, after its date has been read.
                frmCalendar.Dispose()
        End Select
    End Sub

    Private Sub tbDates_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles tbDateFrom.KeyPress, tbDateTo.KeyPress
        ' Swallows every typed character, so box contents come only from presets, the
        ' DateFrom/DateTo setters, the calendar or Delete.
        e.Handled = True
    End Sub

    Private Sub tbDates_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles tbDateFrom.DoubleClick, tbDateTo.DoubleClick
        ' Reuses the F4 path with a synthesized key event, so a double-click gets the same
        ' calendar and OK handling.
        tbDates_KeyDown(sender, New KeyEventArgs(Keys.F4))
    End Sub

End Class
