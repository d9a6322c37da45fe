' Draws and drives a month calendar as a custom Windows Forms control: a gradient header with the
' selected date and month arrows, a weekday-name bar, six rows of date cells, and a footer with a
' typed date field. OnPaint calls the drawing helpers in a fixed order. DrawGrid walks the cells
' row by row so that the first date row stores its count of leading previous-month cells in
' m_BeforeDaysCount before later rows use it, and the last cell stores m_AfterDaysCount. The mouse
' handlers turn pixel positions into cells with the sizes OnResize computed, and read those two
' counts to pick a day in the shown, previous or next month. Key presses build day.month.year text
' that sets Date once a year is entered, and the Date setter invalidates the affected regions.
#Region " Imports "

Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.Windows.Forms
Imports Telbebex.Common.CommonModule
Imports Telbebex.Common
Imports Telbebex.Resources
#End Region

''' <summary>
''' Vertical layout: the header band is the top 10% of the height, grid row 0 below it holds weekday
''' names, rows 1 to 6 hold dates, and the footer starts at 90% of the height. GetCellRectangle,
''' GetImageRectangle and the mouse handlers use 0-based column and row indexes, while DrawCell,
''' CalculateDay, IsWeekend and TodayCell use 1-based ones, so calls between them add or subtract 1.
''' </summary>
<Description("Telbebex Calendar"), System.Drawing.ToolboxBitmap(GetType(MonthCalendar))> Public Class MICalendar
    Inherits System.Windows.Forms.Control

#Region " Private Fields "
    Private m_Width As Integer
    Private m_Height As Integer
    ''' <summary>
    ''' Cell size and header height, set only by OnResize; cell rectangles and mouse hit tests are
    ''' computed from them.
    ''' </summary>
    Private m_CellHeight As Integer
    Private m_CellWidth As Integer
    ''' <summary>
    ''' Header height in pixels, Height * 10 \ 100; also the y offset of grid row 0.
    ''' </summary>
    Private m_GridTop As Integer
    ''' <summary>
    ''' Offsets added to the position of each cell rectangle; neither changes the cell size.
    ''' </summary>
    Private m_LeftBorder As Integer
    Private m_TopBorder As Integer
    ''' <summary>
    ''' 0-based column and row of the cell that last got the hover frame; the constructor starts it
    ''' at column 1 of the first date row, so the first hover has a cell to restore.
    ''' </summary>
    Private m_OldCell As PointF
    ''' <summary>
    ''' CalendarDayOfWeek numbering, Monday 1 to Sunday 7; decides which weekday sits in column 1.
    ''' </summary>
    Private m_FirstDayOfWeek As CalendarDayOfWeek
    ''' <summary>
    ''' Two CalendarDayOfWeek values, filled on first use by SetWeekends and then kept.
    ''' </summary>
    Private m_Weekends As Int32()
    Private m_languageTag As String = String.Empty
    Private m_Date As Date
    Private m_ShowOtherMonthsDays As Boolean
    ''' <summary>
    ''' Seven rows including the weekday bar, which leaves six date rows for 42 day cells.
    ''' </summary>
    Private Const CalendarGridRows As Byte = 7
    Private Const CalendarGridCols As Byte = 7
    ''' <summary>
    ''' Leading previous-month cells in the first date row, 0 to 6. DrawCell writes it while drawing
    ''' that row; later rows, the mouse handlers and OnDoubleClick read it, so it reflects the most
    ''' recent paint.
    ''' </summary>
    Private m_BeforeDaysCount As Integer
    ''' <summary>
    ''' Next-month cells after the last day, 42 minus the leading cells minus the month length,
    ''' written when cell 7,7 is drawn. Example: 2 leading cells and a 31-day month give 9, so
    ''' trailing days fill the last row and two cells of the row above.
    ''' </summary>
    Private m_AfterDaysCount As Integer
    Private m_MonthColor As Color
    Private m_DisabledColor As Color
    Private m_WeekdayNameColor As Color
    Private m_BackgroundColor As Color
    Private m_WeekendNameColor As Color
    Private m_TodayColor As Color
    Private m_FrameColor As Color
    Private m_GradientFrom As Color
    Private m_GradientTo As Color
    Private m_WeekBarColor As Color
    Private m_DateColor As Color
    Private m_ArrowsColor As Color
    Private m_FontSize As Integer
    ''' <summary>
    ''' Twelve month items added in calendar order, so an item's index equals the month number minus
    ''' 1.
    ''' </summary>
    Private WithEvents MonthsContext As New System.Windows.Forms.ContextMenu
    ''' <summary>
    ''' Index of the month item last picked; 0 also stands for none picked, and MonthClick treats
    ''' both alike.
    ''' </summary>
    Private lastMonthIndex As Integer = 0
    ''' <summary>
    ''' Area of the date text in the header: OnPaint sets it to the measured text bounds, and the
    ''' Date setter widens it to the band between the arrow columns and invalidates it.
    ''' </summary>
    Private SizeDate As Rectangle
    ''' <summary>
    ''' 1-based column and row of the cell showing the real current day, recorded while painting;
    ''' TodayColor and FrameColor subtract 1 from each to invalidate that cell.
    ''' </summary>
    Private TodayCell(1) As Integer
    ''' <summary>
    ''' Text typed into the footer field, built toward a two-digit day, two-digit month and
    ''' four-digit year with separators, ten characters at most.
    ''' </summary>
    Private searchString As String = ""
    Private dot As Boolean = False
    ''' <summary>
    ''' Set by SetChosenDate just before it assigns Date, so the setter invalidates only the header
    ''' band; the setter resets it to False.
    ''' </summary>
    Private OnlyHeader As Boolean
    Private m_BackImage As Image
    ''' <summary>
    ''' 0-based column and row from the latest mouse move or press; row 0 is the weekday bar, rows 1
    ''' to 6 are dates. OnDoubleClick reads it.
    ''' </summary>
    Private CurrentCell As PointF
    ''' <summary>
    ''' Raised by OnDoubleClick after Date is set to a day of the shown month.
    ''' </summary>
    Public Event DoubleClickDate()
    Public ControlType As String = "Calendar" ' the type of the control

#End Region

#Region " Constructor "

    Public Sub New()
        ' The short date text converts back to a Date, which keeps today's date without its time
        ' of day.
        m_Date = System.DateTime.Now.ToShortDateString
        ' Runs before any LanguageTag can be assigned, so the menu is built once with the names
        ' Dictionary.GetResource gives at construction.
        InitContext()
        m_FontSize = 10
        m_OldCell.X = 1
        m_OldCell.Y = 1
        ' Both setters call Refresh. The color fields stay Color.Empty until SetCalendarColors or
        ' the color properties assign them.
        Me.FirstDayOfWeek = CalendarDayOfWeek.Monday
        Me.ShowOtherMonthsDays = True ' set the their calendar control

    End Sub
#End Region

#Region " Destructors "

    Public Overloads Sub Dispose()
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Only the disposing path releases BackImage and calls the base Dispose; the flag makes a
    ''' second call do nothing.
    ''' </summary>
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            If disposing Then
                ' Release disposable objects used by this instance here.
                If Not IsNothing(m_BackImage) Then
                    m_BackImage.Dispose()
                End If
                MyBase.Dispose(True)
            End If

        End If
        disposed = True
    End Sub

#End Region
#Region "Private Fields"
    Private disposed As Boolean
#End Region
#Region " Overrides "
    ''' <summary>
    ''' Order matters: the gradients go first, the date text is drawn over the header, and the grid
    ''' comes after the weekday bar so DrawCell sees the m_FirstDayOfWeek value DrawDaysHeader has
    ''' just written. The brush and font live for one paint and are disposed at the end.
    ''' </summary>
    Protected Overrides Overloads Sub OnPaint(ByVal pe As PaintEventArgs)
        Dim DateBrush As New SolidBrush(m_DateColor)
        Dim DateFont As New Font(FontFamily.GenericSansSerif, 10, FontStyle.Bold)
        DrawHeader(pe.Graphics) ' Draws the header of the control
        DrawDaysHeader(pe.Graphics) ' Draws the weekday's header of the control
        DrawArrows(pe.Graphics)
        DrawFooter(pe.Graphics)
        ' Selected date in the short pattern of SystemDTFI, centred across the width and
        ' vertically inside the header band, Height * 10 \ 100 tall.
        Dim s1 As SizeF = GraphicsHelper.MeasureString(Me.Date.ToString("d", SystemDTFI), DateFont)
        pe.Graphics.DrawString(Me.Date.ToString("d", SystemDTFI), DateFont, DateBrush, (Me.Width - s1.Width) / 2, (Me.Height * 10 \ 100 - s1.Height) / 2) 'gets the selected date

        DrawGrid(pe.Graphics)

        SizeDate = New Rectangle((Me.Width - s1.Width) / 2, (Me.Height * 10 \ 100 - s1.Height) / 2, s1.Width, s1.Height)
        'and seacrh string under the grid
        DrawSearchField(pe.Graphics)
        ' Draws the typed text over the box DrawSearchField has just filled, so the fill must come
        ' first.
        DrawSearchString(searchString)

        DateBrush.Dispose()
        DateFont.Dispose()
    End Sub

    ' Tha control resizes equal cell parts

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        ' Setting Width and Height raises Resize again while they change, so this repeats until
        ' the size is stable. Example: a 300 by 250 request gives a header of 25, cells of 42 by
        ' 28 and 294 by 247; the next pass gives a header of 24 and settles at 294 by 245. The
        ' width becomes a whole number of cells and header and footer bands match.
        m_GridTop = Me.Height * 10 \ 100 'the end of the first line in the grid
        m_CellWidth = Me.Width \ CalendarGridCols
        m_CellHeight = (Me.Height - m_GridTop * 2) \ CalendarGridRows
        'so header and footer will be equal
        Me.Width = m_CellWidth * CalendarGridCols
        Me.Height = m_GridTop * 2 + m_CellHeight * CalendarGridRows + 1 'add 1 for the bottom frame
        Refresh()
    End Sub
#End Region

#Region " Context menu popup "
    ''' <summary>
    ''' Checks only the month of the current Date before the menu opens, so the mark follows arrow
    ''' clicks and typed dates too.
    ''' </summary>
    Private Sub MonthsContext_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles MonthsContext.Popup
        For Each item As MenuItem In MonthsContext.MenuItems
            item.Checked = False
        Next
        MonthsContext.MenuItems(Me.Date.Month - 1).Checked = True
    End Sub
#End Region

#Region " Properties "
    Shared m_uiLanguage As TLanguage = Nothing
    ''' <summary>
    ''' Shared by every MICalendar instance, so assigning it through one control changes it for all
    ''' of them.
    ''' </summary>
    Public Shared Property UILanguage() As TLanguage
        Get
            Return m_uiLanguage
        End Get
        Set(ByVal Value As TLanguage)
            m_uiLanguage = Value
        End Set
    End Property

    ''' <summary>
    ''' Shifts the grid sideways; setting it repaints the whole control.
    ''' </summary>
    Public Property LeftBorder() As Integer
        Get
            Return m_LeftBorder
        End Get
        Set(ByVal value As Integer)
            m_LeftBorder = value
            Refresh()
        End Set
    End Property
    Public Property TopBorder() As Integer
        Get
            Return m_TopBorder
        End Get
        Set(ByVal value As Integer)
            m_TopBorder = value
            Refresh()
        End Set
    End Property
    ''' <summary>
    ''' Values outside 1 to 7 become Monday. DrawDaysHeader overwrites the field from the culture on
    ''' each paint, so the culture's first day decides the column order shown.
    ''' </summary>
    <Description("Specifies the first day of the week."), _
    Category("Calendar"), _
    DefaultValue(DayOfWeek.Monday)> Public Property FirstDayOfWeek As CalendarDayOfWeek
        Get
            Return m_FirstDayOfWeek
        End Get
        Set(ByVal value As CalendarDayOfWeek)
            If value < CalendarDayOfWeek.Monday Or value > CalendarDayOfWeek.Sunday Then value = CalendarDayOfWeek.Monday
            m_FirstDayOfWeek = value
            Refresh()
        End Set
    End Property

    <Description("Specifies the color of the month's days."), _
    Category("Calendar")> Public Property MonthColor As Color
        Get
            Return m_MonthColor
        End Get
        Set(ByVal Value As Color)
            m_MonthColor = Value
            Refresh()
        End Set
    End Property


    <Description("Specifies the color of the disabled days."), _
    Category("Calendar")> Public Property DisabledColor As Color
        Get
            Return m_DisabledColor
        End Get
        Set(ByVal Value As Color)

            m_DisabledColor = Value
            ' Repaints only the date rows: from just below the weekday bar down to 9% of the
            ' height above the bottom.
            Dim r As New Rectangle
            r.X = m_LeftBorder ' Leftborder
            r.Y = m_GridTop + m_TopBorder + m_CellHeight
            r.Width = Width - m_LeftBorder
            r.Height = Height - (m_GridTop + m_CellHeight + m_TopBorder + 0.09 * Height)
            Invalidate(r)

        End Set
    End Property


    <Description("Specifies the color of the Weekdays."), _
    Category("Calendar")> Public Property WeekdayNameColor As Color
        Get
            Return m_WeekdayNameColor
        End Get
        Set(ByVal Value As Color)
            m_WeekdayNameColor = Value
            ' Repaints the weekday bar, grid row 0, across the full width.
            Dim r As New Rectangle
            r.X = 0 ' Leftborder
            r.Y = m_GridTop + m_TopBorder
            r.Width = Width
            r.Height = m_CellHeight
            Invalidate(r)
        End Set
    End Property

    <Description("Specifies the color of the Weekend days."), _
    Category("Calendar")> Public Property WeekendColor As Color
        Get
            Return m_WeekendNameColor
        End Get
        Set(ByVal Value As Color)
            m_WeekendNameColor = Value
            ' Repaints from the second-to-last column to the right edge, from the weekday bar down
            ' to the footer; with Monday first those are the weekend columns.
            Dim r As New Rectangle
            r.X = Width - 2 * m_CellWidth ' Leftborder

            r.Y = m_GridTop + m_TopBorder
            r.Width = Width
            r.Height = Height - (m_GridTop + m_TopBorder + m_CellHeight + 0.09 * Height)
            Invalidate(r)
        End Set
    End Property

    <Description("Specifies the color of the background."), _
    Category("Calendar")> Public Property BackgroundColor As Color
        Get
            Return m_BackgroundColor
        End Get
        Set(ByVal Value As Color)
            m_BackgroundColor = Value
            Refresh()

        End Set
    End Property

    <Description("Specifies the color of the current day."), _
    Category("Calendar")> Public Property TodayColor As Color
        Get
            Return m_TodayColor
        End Get
        Set(ByVal Value As Color)

            m_TodayColor = Value
            ' Invalidates only the cell TodayCell recorded at the last paint. DrawCell also fills
            ' the selected day with this color.
            Dim r As Region
            r = New Region(GetCellRectangle(TodayCell(0) - 1, TodayCell(1) - 1))
            Invalidate(r)
        End Set
    End Property

    <Description("Specifies the color of the frame."), _
    Category("Calendar")> Public Property FrameColor As Color
        Get
            Return m_FrameColor
        End Get
        Set(ByVal Value As Color)
            m_FrameColor = Value
            ' Repaints the TodayCell cell; the color appears in the hatched hover frame drawn by
            ' DrawCellRectangle.
            Dim r As Region
            r = New Region(GetCellRectangle(TodayCell(0) - 1, TodayCell(1) - 1))
            Invalidate(r)
        End Set
    End Property


    <Description("Specifies the start color of the gradient."), _
    Category("Calendar")> Public Property GradientFromColor As Color
        Get
            Return m_GradientFrom
        End Get
        Set(ByVal Value As Color)
            m_GradientFrom = Value
            ' Repaints the header band, whose gradient starts from this color on the left;
            ' DrawFooter reverses the two colors.
            Dim r As New Rectangle
            r.Location = New Point(0, 0)
            r.Size = New Size(Me.Width, m_GridTop)
            Invalidate(r)
            Dim r1 As New Rectangle
            r1.Location = New Point(0, Height - 0 * Height)
            r1.Size = New Size(Me.Width, Height - 0 * Height)
            Invalidate(r1)
        End Set
    End Property
    <Description("Specifies the end color of the gradient."), _
 Category("Calendar")> Public Property GradientToColor As Color
        Get
            Return m_GradientTo
        End Get
        Set(ByVal Value As Color)
            m_GradientTo = Value
            Dim r As New Rectangle
            r.Location = New Point(0, 0)
            r.Size = New Size(Me.Width, m_GridTop)
            Invalidate(r)
            Dim r1 As New Rectangle
            r1.Location = New Point(0, Height - 0 * Height)
            r1.Size = New Size(Me.Width, Height - 0 * Height)
            Invalidate(r1)
        End Set
    End Property
    <Description("Specifies the color of the weekbar."), _
 Category("Calendar")> Public Property WeekBarColor As Color
        Get
            Return m_WeekBarColor
        End Get
        Set(ByVal Value As Color)
            m_WeekBarColor = Value
            Dim r As New Rectangle
            r.Location = New Point(m_LeftBorder, m_GridTop)
            r.Size = New Size(Me.Width, m_CellHeight)
            Invalidate(r)

        End Set
    End Property
    <Description("Specifies the color of the navigation arrows."), _
Category("Calendar")> Public Property ArrowsColor As Color
        Get
            Return m_ArrowsColor
        End Get
        Set(ByVal Value As Color)
            ' Stores the color only; the arrows take it at the next paint.
            m_ArrowsColor = Value

        End Set
    End Property
    <Description("Specifies the end color of the gradient."), _
Category("Calendar")> Public Property DateColor As Color
        Get
            Return m_DateColor
        End Get
        Set(ByVal Value As Color)
            ' The header date text drawn by OnPaint uses this color.
            m_DateColor = Value

            Invalidate()
        End Set
    End Property

    <Description("Specifies the background mage."), _
    Category("Calendar"), DefaultValue(GetType(Image), Nothing)> Public Property BackImage As Image
        Get
            Return m_BackImage
        End Get
        Set(ByVal value As Image)
            ' GetImageRectangle cuts the image into a 7 by 6 grid of slices, one per date cell.
            ' With an image set, DrawCell draws the slice instead of the background and does not
            ' fill the selected day.
            m_BackImage = value
            Refresh()
        End Set
    End Property
    <Description("Specifies the color of the current day."), _
Category("Calendar")> Public Property DayNameFontSize As Integer
        Get
            Return m_FontSize
        End Get
        Set(ByVal Value As Integer)

            ' Point size of the bold weekday names; only the weekday bar is repainted.
            m_FontSize = Value
            Dim r As New Rectangle
            r.X = 0 ' Leftborder
            r.Y = m_GridTop + m_TopBorder
            r.Width = Width
            r.Height = m_CellHeight
            Invalidate(r)
        End Set
    End Property


    <Description("Specifies the selected calendar date."), _
    Category("Calendar")> Public Property [Date]() As Date
        Get
            Return m_Date
        End Get
        Set(ByVal value As Date)
            ' The new value is drawn at once in long date form on a Graphics from CreateGraphics,
            ' and the affected regions are invalidated, so the next paint replaces it with the
            ' short SystemDTFI text.
            m_Date = value

            Dim r As New Rectangle
            Dim g As Graphics
            Dim DateBrush As New SolidBrush(Color.Black)
            Dim DateFont As New Font(FontFamily.GenericSansSerif, 10, FontStyle.Bold)
            g = Me.CreateGraphics
            ' OnlyHeader comes from SetChosenDate, whose caller OnMouseDown invalidates the whole
            ' control afterwards, so here only the header band is invalidated.
            If Me.OnlyHeader Then
                Dim s1 As SizeF = GraphicsHelper.MeasureString(Me.Date.ToLongDateString, DateFont)
                g.DrawString(Me.Date.ToLongDateString, DateFont, DateBrush, (Me.Width - s1.Width) / 2, (Me.Height * 10 \ 100 - s1.Height) / 2) 'gets the selected date
                SizeDate.X = m_CellWidth
                SizeDate.Y = 0
                SizeDate.Width = Width - 2 * m_CellWidth
                SizeDate.Height = m_GridTop
                Invalidate(SizeDate)
                Me.OnlyHeader = False
            Else
                ' Date rows only: from below the weekday bar down to 9% of the height above the
                ' bottom.
                r.X = m_LeftBorder ' Leftborder
                r.Y = m_GridTop + m_TopBorder + m_CellHeight
                r.Width = Width - m_LeftBorder
                r.Height = Height - (m_GridTop + m_CellHeight + m_TopBorder + 0.09 * Height)
                Invalidate(r)


                Dim s As SizeF = GraphicsHelper.MeasureString(Me.Date.ToLongDateString, DateFont)
                g.DrawString(Me.Date.ToLongDateString, DateFont, DateBrush, (Me.Width - s.Width) / 2, (Me.Height * 10 \ 100 - s.Height) / 2) 'gets the selected date
                SizeDate.X = m_CellWidth
                SizeDate.Y = 0
                SizeDate.Width = Width - 2 * m_CellWidth
                SizeDate.Height = m_GridTop
                Invalidate(SizeDate)
            End If

        End Set
    End Property

    Public ReadOnly Property SystemDate() As String
        Get
            ' Same short SystemDTFI form that OnPaint shows in the header.
            Return m_Date.ToString("d", SystemDTFI)
        End Get
    End Property

    <Description("Shows or hides other enclosed months days."), _
    Category("Calendar"), DefaultValue(False)> Public Property ShowOtherMonthsDays As Boolean
        Get
            Return m_ShowOtherMonthsDays
        End Get
        Set(ByVal value As Boolean)
            ' Governs only the leading previous-month numbers in the first date row; next-month
            ' numbers after the last day are drawn either way.
            m_ShowOtherMonthsDays = value
            Refresh()
        End Set
    End Property
    Public Property LanguageTag As String
        Get
            Return m_languageTag
        End Get
        Set(ByVal value As String)
            ' Culture name read by DrawDaysHeader, SetWeekends and DrawCell for the first weekday,
            ' the weekend days and the calendar that finds the weekday of day 1; it must be a name
            ' CultureInfo.CreateSpecificCulture accepts. Setting it requests no repaint, and
            ' weekend days already cached in m_Weekends stay as they are.
            m_languageTag = value
        End Set
    End Property
#End Region

#Region " Drawings "

    Protected Sub DrawHeader(ByVal CalendarGraphics As Graphics)
        ' The brush spans the whole control so header and footer gradients line up; only the top
        ' Height minus Height * 90 \ 100 pixels are filled, so Height 245 gives 245 - 220 = 25.
        Dim gradBrush As New LinearGradientBrush(New Rectangle(New Point(0, 0), Me.Size), m_GradientFrom, m_GradientTo, LinearGradientMode.Horizontal)
        CalendarGraphics.FillRectangle(gradBrush, _
          New Rectangle(New Point(0, 0), _
          Me.Size - New Size(0, Height * 90 \ 100)))
        gradBrush.Dispose()
    End Sub

    Protected Sub DrawArrows(ByVal CalendarGraphics As Graphics)
        ' Two filled triangles in the header with tips 10 pixels from each side and bases at 20,
        ' spanning 20% to 80% of the header height; a header of 24 gives y values 5, 12 and 19.
        ' They sit in grid columns 0 and 6, which OnMouseDown treats as the month arrows.
        Dim p(2) As PointF
        p(0).X = 20
        p(0).Y = CInt(m_GridTop - m_GridTop * 0.8)
        p(1).X = 10
        p(1).Y = CInt(m_GridTop - m_GridTop / 2)
        p(2).X = 20
        p(2).Y = CInt(m_GridTop - m_GridTop * 0.2)
        CalendarGraphics.FillPolygon(New SolidBrush(m_ArrowsColor), p)
        p(0).X = Width - 20
        p(0).Y = CInt(m_GridTop - m_GridTop * 0.8)
        p(1).X = Width - 10
        p(1).Y = CInt(m_GridTop - m_GridTop / 2)
        p(2).X = Width - 20
        p(2).Y = CInt(m_GridTop - m_GridTop * 0.2)
        CalendarGraphics.FillPolygon(New SolidBrush(m_ArrowsColor), p)
    End Sub

    Protected Sub DrawFooter(ByVal CalendarGraphics As Graphics)
        ' Same band height as the header, filled from Height * 90 \ 100 to the bottom, with the
        ' gradient colors reversed.
        Dim gradBrush As New LinearGradientBrush(New Rectangle(New Point(0, 0), Me.Size), m_GradientTo, m_GradientFrom, LinearGradientMode.Horizontal)
        CalendarGraphics.FillRectangle(gradBrush, _
          New Rectangle(New Point(0, Height * 90 \ 100), _
          Me.Size - New Size(0, Height * 90 \ 100)))
        gradBrush.Dispose()
    End Sub

    Protected Sub DrawDaysHeader(ByVal CalendarGraphics As Graphics)
        Dim ci As CultureInfo = Nothing
        If Not String.IsNullOrEmpty(m_languageTag) Then
            ci = New CultureInfo(CultureInfo.CreateSpecificCulture(m_languageTag).LCID)
        Else
            ci = New CultureInfo(CultureInfo.CurrentCulture.LCID)
        End If
        Dim i As Integer
        Dim r As RectangleF
        Dim s As String
        Dim sf As New StringFormat
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        sf.FormatFlags = StringFormatFlags.NoClip Or StringFormatFlags.NoWrap
        Dim weekdayBrush As New SolidBrush(m_WeekdayNameColor)
        Dim weekendBrush As New SolidBrush(m_WeekendNameColor)
        Dim ColorBrush As New SolidBrush(m_WeekBarColor)
        Dim day(6) As String
        Dim firstDay As Integer
        ' The culture's first day is a System.DayOfWeek, Sunday 0 to Saturday 6. Mapping 0 to 7
        ' gives CalendarDayOfWeek numbering, where Monday 1 to Saturday 6 already agree, and the
        ' result replaces m_FirstDayOfWeek on every paint.
        If Not String.IsNullOrEmpty(m_languageTag) Then
            firstDay = CultureInfo.CreateSpecificCulture(m_languageTag).DateTimeFormat.FirstDayOfWeek
        Else
            firstDay = CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek
        End If
        m_FirstDayOfWeek = IIf(firstDay = 0, 7, firstDay)
        If m_Weekends Is Nothing Then SetWeekends()

        ' Names start at the culture's first day and wrap after Saturday: a first day of 1 gives
        ' Monday to Sunday, 0 gives Sunday to Saturday. They come from CurrentUICulture even when
        ' LanguageTag picks the first day.
        For i = 0 To day.Length - 1
            day(i) = CultureInfo.CurrentUICulture.DateTimeFormat.AbbreviatedDayNames(firstDay)

            firstDay += 1
            If firstDay = 7 Then firstDay = 0
        Next

        For i = 1 To 7

            s = day(i - 1)
            CalendarGraphics.FillRectangle(ColorBrush, GetCellRectangle(i - 1, 0))

            r = GetCellRectangle(i - 1, 0)
            ' The line spans the full width, 10 pixels below the middle of the bar, on the same
            ' spot for every column.
            CalendarGraphics.DrawLine(Pens.Black, 10, r.Top + (r.Bottom - r.Top) / 2 + 10, Width - 10, r.Top + (r.Bottom - r.Top) / 2 + 10)
            If IsWeekend(i) Then
                CalendarGraphics.DrawString(s, New Font(FontFamily.GenericSansSerif, m_FontSize, FontStyle.Bold), weekendBrush, GetCellRectangle(i - 1, 0), sf)
            Else
                CalendarGraphics.DrawString(s, New Font(FontFamily.GenericSansSerif, m_FontSize, FontStyle.Bold), weekdayBrush, GetCellRectangle(i - 1, 0), sf)
            End If

        Next
    End Sub
    Private Sub SetWeekends()
        ' Reads the country from the culture's English name, the text between the parentheses, and
        ' picks Friday and Saturday for the five listed names, Saturday and Sunday otherwise.
        Dim arr(1) As Int32
        Dim cult As String = String.Empty
        If Not String.IsNullOrEmpty(m_languageTag) Then
            cult = CultureInfo.CreateSpecificCulture(m_languageTag).EnglishName
        Else
            cult = CultureInfo.CurrentCulture.EnglishName
        End If
        ' Example: "Arabic (Saudi Arabia)" has 21 characters with the parenthesis at index 7, so
        ' the 12 characters from index 8 give "Saudi Arabia".
        cult = cult.Substring(cult.IndexOf("(") + 1, cult.Length - cult.IndexOf("(") - 2)
        If cult = "Saudi Arabia" OrElse cult = "U.A.E." OrElse cult = "Oman" OrElse cult = "Kuwait" OrElse cult = "Bahrain" Then
            arr(0) = CalendarDayOfWeek.Friday
            arr(1) = CalendarDayOfWeek.Saturday
        Else
            arr(0) = CalendarDayOfWeek.Saturday
            arr(1) = CalendarDayOfWeek.Sunday
        End If
        m_Weekends = arr
    End Sub
    Protected Sub DrawCell(ByVal CalendarGraphics As Graphics, ByVal cellCol As Integer, ByVal cellRow As Integer)
        ' Draws one date cell from 1-based column and row, rows 2 to 7. Row 2 computes the
        ' leading-cell count and stores it; later rows use the stored count for their highlight
        ' tests, then compute it again for the day number. Brushes are made per call, so a color
        ' change for one cell does not carry over.
        Dim vDF As Integer
        Dim vD As Date
        Dim lenCal As System.Globalization.Calendar
        If Not String.IsNullOrEmpty(m_languageTag) Then
            lenCal = CultureInfo.CreateSpecificCulture(m_languageTag).Calendar
        Else
            lenCal = CultureInfo.CurrentCulture.Calendar
        End If
        Dim sf As New StringFormat
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        sf.FormatFlags = StringFormatFlags.NoClip Or StringFormatFlags.NoWrap

        Dim monthBrush As New SolidBrush(m_MonthColor)
        Dim disabledBrush As New SolidBrush(m_DisabledColor)
        Dim backBrush As New SolidBrush(m_BackgroundColor)

        vDF = m_BeforeDaysCount ' default vDF = updated with the last value
        If cellRow = 2 Then
            vD = New Date(Me.Date.Year, Me.Date.Month, 1)
            ' GetDayOfWeek gives Sunday 0 to Saturday 6; after Sunday becomes 7, the distance from
            ' the first weekday, wrapped into 0 to 6, is the number of cells before day 1.
            ' Example: a month starting Wednesday, 3, with Monday first gives 2, so day 1 is in
            ' column 3; starting Sunday, 7, gives 6.
            vDF = lenCal.GetDayOfWeek(vD) ' get first day index 

            If vDF = 0 Then vDF = 7 ' then Sunday's index = 7 no 0
            If vDF - FirstDayOfWeek < 0 Then
                vDF = 7 + vDF - FirstDayOfWeek 'we need to add 7 becourse we draw only 7 cells not 8
            Else
                vDF = vDF - FirstDayOfWeek
            End If

            ' With a background image the cell shows its slice, and only the cell of the real
            ' current day gets a fill in the today color at alpha 158.
            If Not m_BackImage Is Nothing Then
                CalendarGraphics.DrawImage(m_BackImage, GetCellRectangle(cellCol - 1, cellRow - 1), GetImageRectangle(cellCol - 1, cellRow - 1), GraphicsUnit.Pixel)
                If (CalculateDay(cellCol, cellRow, vDF) = System.DateTime.Now.Day And Me.Date.Month = System.DateTime.Now.Month And Me.Date.Year = System.DateTime.Now.Year) Then
                    TodayCell(0) = cellCol
                    TodayCell(1) = cellRow
                    backBrush.Color = Color.FromArgb(158, m_TodayColor)
                    CalendarGraphics.FillRectangle(backBrush, GetCellRectangle(cellCol - 1, cellRow - 1))
                End If
            Else
                ' Without an image the selected day is filled with the today color and other cells
                ' with the background color; leading cells compute to 0 or below, so they never
                ' match.
                If (CalculateDay(cellCol, cellRow, vDF) = Me.Date.Day) Then
                    backBrush.Color = m_TodayColor
                    CalendarGraphics.FillRectangle(backBrush, GetCellRectangle(cellCol - 1, cellRow - 1))
                Else
                    CalendarGraphics.FillRectangle(backBrush, GetCellRectangle(cellCol - 1, cellRow - 1))

                End If
                ' The real current day, only while the shown month and year are the current ones,
                ' gets an outline, and its cell is kept in TodayCell.
                If (CalculateDay(cellCol, cellRow, vDF) = System.DateTime.Now.Day And Me.Date.Month = System.DateTime.Now.Month And Me.Date.Year = System.DateTime.Now.Year) Then
                    TodayCell(0) = cellCol
                    TodayCell(1) = cellRow
                    DrawCellRectangle(GetCellRectangle(cellCol - 1, cellRow - 1))
                End If
            End If

            If (cellCol <= vDF) Then
                vD = (New Date(Me.Date.Year, Me.Date.Month, Me.Date.Day)).AddMonths(-1) ' decrease to last month
                ' A leading cell shows the previous month's length minus its distance from
                ' day 1. Example: vDF = 2 with a 31-day previous month shows 30 in column
                ' 1 and 31 in column 2. With ShowOtherMonthsDays off the cell stays empty.
                If ShowOtherMonthsDays Then CalendarGraphics.DrawString(CStr(System.DateTime.DaysInMonth(vD.Year, vD.Month) - (vDF - cellCol)), New Font(FontFamily.GenericSansSerif, 10, FontStyle.Regular), disabledBrush, GetCellRectangle(cellCol - 1, cellRow - 1), sf)
                vD = New Date(Me.Date.Year, Me.Date.Month, 1)
            Else
                ' monthBrush is created per call, so the weekend color affects only this cell.
                If Me.IsWeekend(cellCol) Then
                    monthBrush.Color = Me.m_WeekendNameColor
                End If
                ' Column minus leading cells is the day: with 2 leading cells column 3 shows 1.
                vD = New Date(Me.Date.Year, Me.Date.Month, cellCol - vDF)
                CalendarGraphics.DrawString(vD.Day.ToString(), New Font(FontFamily.GenericSansSerif, 10, FontStyle.Regular), monthBrush, GetCellRectangle(cellCol - 1, cellRow - 1), sf)
            End If

            ' Saved for later rows and the mouse handlers.
            m_BeforeDaysCount = vDF
        Else
            ' Same highlight rules as the first date row, using the stored leading count.
            If Not m_BackImage Is Nothing Then
                CalendarGraphics.DrawImage(m_BackImage, GetCellRectangle(cellCol - 1, cellRow - 1), GetImageRectangle(cellCol - 1, cellRow - 1), GraphicsUnit.Pixel)
                If (CalculateDay(cellCol, cellRow, vDF) = System.DateTime.Now.Day And Me.Date.Month = System.DateTime.Now.Month And Me.Date.Year = System.DateTime.Now.Year) Then
                    TodayCell(0) = cellCol
                    TodayCell(1) = cellRow
                    backBrush.Color = Color.FromArgb(158, m_TodayColor)
                    CalendarGraphics.FillRectangle(backBrush, GetCellRectangle(cellCol - 1, cellRow - 1))
                End If
            Else
                If (CalculateDay(cellCol, cellRow, vDF) = Me.Date.Day) Then
                    backBrush.Color = m_TodayColor
                    CalendarGraphics.FillRectangle(backBrush, GetCellRectangle(cellCol - 1, cellRow - 1))
                Else
                    CalendarGraphics.FillRectangle(backBrush, GetCellRectangle(cellCol - 1, cellRow - 1))

                End If
                If (CalculateDay(cellCol, cellRow, vDF) = System.DateTime.Now.Day And Me.Date.Month = System.DateTime.Now.Month And Me.Date.Year = System.DateTime.Now.Year) Then
                    TodayCell(0) = cellCol
                    TodayCell(1) = cellRow
                    DrawCellRectangle(GetCellRectangle(cellCol - 1, cellRow - 1))
                End If
            End If
            ' The leading count is computed again the same way, so the day numbers below do not
            ' rest on the stored value.
            vD = New Date(Me.Date.Year, Me.Date.Month, 1)
            vDF = lenCal.GetDayOfWeek(vD)
            If vDF = 0 Then vDF = 7 ' Sunday
            If vDF - FirstDayOfWeek < 0 Then
                vDF = 7 + vDF - FirstDayOfWeek
            Else
                vDF = vDF - FirstDayOfWeek
            End If
            ' Only the last cell records how many next-month days the grid shows: with 2 leading
            ' cells and 31 days, CalculateDay(7, 7, 2) is 5 * 7 - 2 + 7 = 40, giving 9.
            If cellCol = 7 And cellRow = 7 Then m_AfterDaysCount = CalculateDay(cellCol, cellRow, vDF) - System.DateTime.DaysInMonth(Me.Date.Year, Me.Date.Month)
            ' Numbers past the month's length belong to the next month and are drawn in the
            ' disabled color, wrapped to start at 1: with 31 days a computed 32 shows 1.
            If (CalculateDay(cellCol, cellRow, vDF) > System.DateTime.DaysInMonth(Me.Date.Year, Me.Date.Month)) Then
                vD = New Date(Me.Date.Year, Me.Date.Month, CalculateDay(cellCol, cellRow, vDF) - System.DateTime.DaysInMonth(Me.Date.Year, Me.Date.Month))
                CalendarGraphics.DrawString(vD.Day.ToString, New Font(FontFamily.GenericSansSerif, 10, FontStyle.Regular), disabledBrush, GetCellRectangle(cellCol - 1, cellRow - 1), sf)
            Else
                vD = New Date(Me.Date.Year, Me.Date.Month, CalculateDay(cellCol, cellRow, vDF))
                If Me.IsWeekend(cellCol) Then
                    monthBrush.Color = Me.m_WeekendNameColor
                End If
                CalendarGraphics.DrawString(vD.Day.ToString(), New Font(FontFamily.GenericSansSerif, 10, FontStyle.Regular), monthBrush, GetCellRectangle(cellCol - 1, cellRow - 1), sf)
            End If
        End If

        monthBrush.Dispose()
        disabledBrush.Dispose()
        backBrush.Dispose()
    End Sub
    ''' <summary>
    ''' Fucntion to check if day is Weekend or WeekDay
    ''' </summary>
    ''' <param name="curCell">current weekday</param>
    Private Function IsWeekend(ByVal curCell As Integer) As Boolean
        ' Maps each weekend day to its 1-based column by its distance from the first weekday,
        ' wrapped into 0 to 6. With Monday first, Saturday and Sunday land in columns 6 and 7;
        ' with Sunday (7) first, Saturday gives -1 + 7 = 6, column 7, and Sunday column 1.
        Dim offset As Integer = m_FirstDayOfWeek
        If m_Weekends Is Nothing Then SetWeekends()
        For Each c As Integer In m_Weekends
            Dim delta As Integer = c - offset
            If delta < 0 Then delta = 7 + delta
            If delta + 1 = curCell Then
                Return True
            End If
        Next
        Return False
    End Function

    Protected Sub DrawGrid(ByVal CalendarGraphics As Graphics)
        ' Rows 2 to 7 only, row 2 first, because DrawCell computes the leading count there for
        ' later rows; row 1 is the weekday bar drawn by DrawDaysHeader.
        Dim i As Integer
        For ii As Integer = 2 To CalendarGridRows
            For i = 1 To CalendarGridCols
                DrawCell(CalendarGraphics, i, ii)
            Next
        Next
    End Sub

    Protected Sub DrawSearchField(ByVal CalendarGraphics As Graphics)
        ' Clears a centred box a quarter of the width wide in the footer. Example at 294 by 245:
        ' the footer height hh is 22, so the box sits at 110, 225, sized 74 by 15.
        Dim b As New SolidBrush(m_BackgroundColor)
        Dim r As RectangleF
        Dim hh As Integer = 0.09 * Height
        r.X = CInt((Me.Width - Width / 4) / 2)
        r.Y = CInt(Height - hh + hh / 10)
        r.Width = CInt(Me.Width / 4)
        r.Height = CInt(hh / 1.5)
        CalendarGraphics.FillRectangle(b, r)
        b.Dispose()
    End Sub

    Protected Sub DrawSearchString(ByVal str As String)
        ' Draws the text straight onto the screen through CreateGraphics, in 8-point black, one
        ' pixel below the box top that DrawSearchField uses.
        Dim currentGraphics As Graphics
        Dim x, y As Integer
        Dim hh As Integer = 0.09 * Height
        x = (Me.Width - Me.Width / 4) / 2
        y = Height - hh + hh / 10 + 1
        currentGraphics = Me.CreateGraphics
        currentGraphics.DrawString(str, New Font(FontFamily.GenericSansSerif, 8, FontStyle.Regular), Brushes.Black, x, y)
    End Sub

    Protected Function CalculateDay(ByVal C As Integer, ByVal R As Integer, ByVal x As Integer) As Integer
        ' Day of the shown month for a 1-based cell: seven per row below row 2, minus leading
        ' cells, plus the column. With 2 leading cells, column 3 of row 2 gives 1 and column 1 of
        ' row 3 gives 7 - 2 + 1 = 6; results below 1 or above the month's length lie outside the
        ' month.
        Return ((R - 2) * CalendarGridCols) - x + C
    End Function

    Protected Function GetCellRectangle(ByVal Col As Integer, ByVal Row As Integer) As RectangleF
        ' 0-based indexes: row 0 is the weekday bar directly under the header, and both borders
        ' shift every cell.
        Dim r As New RectangleF
        r.Location = New PointF(m_CellWidth * Col + m_LeftBorder, m_CellHeight * Row + m_GridTop + m_TopBorder)
        r.Width = m_CellWidth
        r.Height = m_CellHeight
        Return r
    End Function
    Protected Function GetImageRectangle(ByVal col As Integer, ByVal row As Integer) As RectangleF
        ' Source rectangle in BackImage for a 0-based cell: the image splits into 7 columns and 6
        ' rows, and the row drops by 1 because date rows start at 1. Example: a 700 by 600 image
        ' gives column 2, row 3 the slice at 200, 200, sized 100 by 100.
        Dim r As New RectangleF
        r.Location = New PointF(col * m_BackImage.Width / CalendarGridCols, (row - 1) * m_BackImage.Height / (CalendarGridRows - 1))
        r.Width = m_BackImage.Width / CalendarGridCols
        r.Height = m_BackImage.Height / (CalendarGridRows - 1)
        Return r
    End Function

    Protected Sub DrawCellRectangle(ByVal CellRect As RectangleF, ByVal col As Integer, ByVal row As Integer, ByVal Draw As Boolean)
        ' Hover feedback for a 0-based cell: with Draw true it outlines the cell with a hatched
        ' pen in the frame color; with Draw false it redraws the whole cell through DrawCell with
        ' 1-based indexes, which removes the outline.
        Dim hb As New HatchBrush(HatchStyle.WideUpwardDiagonal, m_FrameColor, Color.Transparent)
        Dim fp As New Pen(hb)
        Dim cellGraphics As Graphics
        cellGraphics = Me.CreateGraphics
        If Draw Then
            cellGraphics.DrawRectangle(fp, _
              CellRect.X, CellRect.Y, CellRect.Width - 1, CellRect.Height - 1)
        Else
            DrawCell(cellGraphics, col + 1, row + 1)
        End If
        hb.Dispose()
        fp.Dispose()
        cellGraphics.Dispose()
    End Sub
    Protected Sub DrawCellRectangle(ByVal CellRect As RectangleF)
        ' Outline in the today color, drawn on its own Graphics rather than the one DrawCell
        ' received.
        Dim fp As New Pen(m_TodayColor)
        Dim cellGraphics As Graphics
        cellGraphics = Me.CreateGraphics
        cellGraphics.DrawRectangle(fp, _
          CellRect.X, CellRect.Y, CellRect.Width - 1, CellRect.Height - 1)
        cellGraphics.Dispose()
        fp.Dispose()
    End Sub
#End Region

#Region " Context menu "
    Protected Sub MonthClick(ByVal sender As Object, ByVal e As EventArgs)
        ' The January item has index 0, the same as the initial lastMonthIndex, so then the item
        ' of the current month is unchecked instead.
        If Not lastMonthIndex = 0 Then
            MonthsContext.MenuItems(lastMonthIndex).Checked = False
        Else
            MonthsContext.MenuItems(Me.Date.Month - 1).Checked = False
        End If
        lastMonthIndex = CType(sender, MenuItem).Index

        ' A day past the end of the chosen month becomes its last day, as 31 May gives 30 June.
        Me.Date = New System.DateTime(Me.Date.Year, CType(sender, MenuItem).Index + 1, Math.Min(Me.Date.Day, DateTime.DaysInMonth(Me.Date.Year, CType(sender, MenuItem).Index + 1)))
        MonthsContext.MenuItems(CType(sender, MenuItem).Index).Checked = True

    End Sub
    Protected Sub InitContext()
        Dim ci As CultureInfo
        If Not String.IsNullOrEmpty(m_languageTag) Then
            ci = New CultureInfo(CultureInfo.CreateSpecificCulture(m_languageTag).LCID)
        Else
            ci = New CultureInfo(CultureInfo.CurrentCulture.LCID)
        End If
        ' Month names come from Dictionary.GetResource in order, and each item calls MonthClick,
        ' which reads the item index as month minus 1.
        For i As Integer = 1 To 12
            MonthsContext.MenuItems.Add(GetMonthName(i), New System.EventHandler(AddressOf MonthClick))
        Next
    End Sub
#End Region

#Region " Background Image "
    Protected Sub DrawBack()
        ' Copies the 150 by 150 area at 50, 50 of BackImage to the same area of the control on
        ' screen; without an image nothing is drawn.
        Dim cellGraphics As Graphics
        cellGraphics = Me.CreateGraphics
        Dim drect As New System.Drawing.RectangleF(50.0F, 50.0F, 150.0F, 150.0F)
        Dim crect As New System.Drawing.RectangleF(50.0F, 50.0F, 150.0F, 150.0F)
        If Not m_BackImage Is Nothing Then
            cellGraphics.DrawImage(m_BackImage, crect, drect, GraphicsUnit.Pixel)
        End If
        cellGraphics.Dispose()
    End Sub
#End Region

#Region " Calendar color Sets "
    Public Sub SetCalendarColors()
        ' Writes the fields directly, so unlike the color properties it requests no repaint; the
        ' colors appear at the next paint. When SkinManager.ApplySkin is false a fixed palette is
        ' used.
        If SkinManager.ApplySkin Then
            Me.m_DateColor = SkinManager.m_CalendarColors.DateColor
            Me.m_WeekBarColor = SkinManager.m_CalendarColors.WeekBarColor
            Me.m_GradientFrom = SkinManager.m_CalendarColors.GradientFrom
            Me.m_GradientTo = SkinManager.m_CalendarColors.GradientTo
            Me.m_FrameColor = SkinManager.m_CalendarColors.FrameColor
            Me.m_TodayColor = SkinManager.m_CalendarColors.TodayColor
            Me.m_BackgroundColor = SkinManager.m_CalendarColors.BackgroundColor
            Me.m_WeekendNameColor = SkinManager.m_CalendarColors.WeekendNameColor
            Me.m_WeekdayNameColor = SkinManager.m_CalendarColors.WeekDayNameColor
            Me.m_DisabledColor = SkinManager.m_CalendarColors.DisabledColor
            Me.m_ArrowsColor = SkinManager.m_CalendarColors.ArrowsColor
            Me.m_MonthColor = SkinManager.m_CalendarColors.MonthColor

        Else
            Me.m_DateColor = Color.Black
            Me.m_WeekBarColor = Color.Beige
            Me.m_GradientFrom = Color.LightGreen
            Me.m_GradientTo = Color.DarkGreen
            Me.m_FrameColor = Color.DarkGreen
            Me.m_TodayColor = Color.Gold
            Me.m_BackgroundColor = Color.Beige
            Me.m_WeekendNameColor = Color.Red
            Me.m_WeekdayNameColor = Color.Black
            Me.m_DisabledColor = Color.Gray
            Me.m_ArrowsColor = Color.White

            Me.m_MonthColor = Color.Black
        End If

    End Sub
#End Region
    Public Sub PutDateIntoTag()
        Me.Tag = Me.Date
    End Sub
    Public Sub GetDateFromTag()
        ' An empty Tag gives the current date and time; otherwise Tag is converted to Date, so it
        ' must hold a value PutDateIntoTag stored or another value convertible to Date.
        If Me.Tag Is Nothing Then
            Me.Date = System.DateTime.Now
        Else
            Me.Date = Me.Tag
        End If
    End Sub
    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        ' Adding 1 before dividing shifts cell edges by one pixel. Example with cells 42 by 28 and
        ' a header of 24: a point at 100, 60 gives column 101 \ 42 = 2 and row 37 \ 28 = 1, the
        ' first date row.
        CurrentCell.X = (e.X + 1) \ m_CellWidth
        CurrentCell.Y = (e.Y + 1 - m_GridTop) \ m_CellHeight
        ' Only the six date rows get the hover frame; moving to another cell redraws the old cell
        ' without its frame before the new one is framed.
        If (CurrentCell.Y >= 1) And (CurrentCell.Y <= 6) And (CurrentCell.X >= 0) And (CurrentCell.X <= 6) Then
            If Not m_OldCell.Equals(CurrentCell) Then
                DrawCellRectangle(GetCellRectangle(m_OldCell.X, m_OldCell.Y), m_OldCell.X, m_OldCell.Y, False)
                DrawCellRectangle(GetCellRectangle(CurrentCell.X, CurrentCell.Y), CurrentCell.X, CurrentCell.Y, True)

            End If
            m_OldCell = CurrentCell
        End If
    End Sub
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        ' A press inside the header band makes the month menu the context menu, so a right-click
        ' there opens it; elsewhere none is set.
        If e.Y <= m_GridTop Then
            ContextMenu = MonthsContext
        Else
            ContextMenu = Nothing
        End If


        ' Arrow hit test counts rows in cell heights from the top edge; in that first row, column
        ' 0 covers the left arrow and column 6 the right one.
        Dim p As PointF
        p.X = e.X \ m_CellWidth
        p.Y = e.Y \ m_CellHeight
        If p.X = 0 And p.Y = 0 Then
            Me.Date = Me.Date.AddMonths(-1)
        ElseIf p.X = 6 And p.Y = 0 Then
            Me.Date = Me.Date.AddMonths(1)
        End If
        CurrentCell.X = (e.X + 1) \ m_CellWidth
        CurrentCell.Y = (e.Y + 1 - m_GridTop) \ m_CellHeight
        If (CurrentCell.X >= 0) And (CurrentCell.X <= 6) Then
            ' A leading cell of the first date row picks the matching day of the previous month: 2
            ' leading cells and a 30-day previous month give 30 - 2 + 1 = 29 for column 0, the
            ' number drawn there.
            If (CurrentCell.X + 1 <= m_BeforeDaysCount) And (CurrentCell.Y = 1) Then
                Me.Date = Me.Date.AddMonths(-1)
                Me.Date = New DateTime(Me.Date.Year, Me.Date.Month, DateTime.DaysInMonth(Me.Date.Year, Me.Date.Month) - Me.m_BeforeDaysCount + (CurrentCell.X + 1))
            Else
                SetChosenDate(CurrentCell.X, CurrentCell.Y)
            End If

            ' More than seven trailing days: the last row is all next-month days and the row above
            ' holds the rest at its right end. With 9, row 5 columns 5 and 6 give 9 - 7 - 1 = 1
            ' and 2, and row 6 column 0 gives 9 - 7 + 1 = 3.
            If (m_AfterDaysCount > 7) Then
                If (CurrentCell.Y = 5 And CurrentCell.X >= 7 - (m_AfterDaysCount - 7)) Then
                    Me.Date = Me.Date.AddMonths(1)
                    Me.Date = New DateTime(Me.Date.Year, Me.Date.Month, m_AfterDaysCount - 7 - (6 - CurrentCell.X))
                ElseIf CurrentCell.Y = 6 Then
                    Me.Date = Me.Date.AddMonths(1)
                    Me.Date = New DateTime(Me.Date.Year, Me.Date.Month, m_AfterDaysCount - 7 + 1 + CurrentCell.X)
                Else

                    SetChosenDate(CurrentCell.X, CurrentCell.Y)
                End If
            ElseIf m_AfterDaysCount <= 7 Then
                If (CurrentCell.Y = 6) Then
                    If (CurrentCell.X >= 7 - m_AfterDaysCount) Then
                        Me.Date = Me.Date.AddMonths(1)
                        Me.Date = New DateTime(Me.Date.Year, Me.Date.Month, CurrentCell.X + 1 - (7 - m_AfterDaysCount))
                    Else
                        SetChosenDate(CurrentCell.X, CurrentCell.Y)
                    End If
                End If
            End If
            Invalidate()
            ' Invalidate only schedules a repaint. This redraws the clicked date cell at once;
            ' DrawCellRectangle converts to the 1-based indexes DrawCell expects. A click on the
            ' header or the footer has no cell to redraw.
            If (CurrentCell.Y >= 1) And (CurrentCell.Y <= 6) Then DrawCellRectangle(GetCellRectangle(CurrentCell.X, CurrentCell.Y), CurrentCell.X, CurrentCell.Y, False)
        End If
    End Sub
    Private Sub SetChosenDate(ByVal x As Integer, ByVal y As Integer)
        ' Accepts only a cell whose computed day lies in the shown month, using the 1-based
        ' indexes CalculateDay expects and the leading count from the last paint; other cells
        ' change nothing.
        If CalculateDay(x + 1, y + 1, m_BeforeDaysCount) > 0 And CalculateDay(x + 1, y + 1, m_BeforeDaysCount) <= System.DateTime.DaysInMonth(Me.Date.Year, Me.Date.Month) Then
            OnlyHeader = True
            Me.Date = New DateTime(Me.Date.Year, Me.Date.Month, CalculateDay(x + 1, y + 1, m_BeforeDaysCount))
        End If
    End Sub
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        ' Removes the hover frame by redrawing the last framed cell.
        DrawCellRectangle(GetCellRectangle(m_OldCell.X, m_OldCell.Y), m_OldCell.X, m_OldCell.Y, False)
    End Sub
    Protected Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)
        ' Uses the cell from the last mouse move or press; only a day of the shown month sets Date
        ' and raises DoubleClickDate.
        If CalculateDay(CurrentCell.X + 1, CurrentCell.Y + 1, m_BeforeDaysCount) > 0 And CalculateDay(CurrentCell.X + 1, CurrentCell.Y + 1, m_BeforeDaysCount) <= System.DateTime.DaysInMonth(Me.Date.Year, Me.Date.Month) Then
            Me.Date = New DateTime(Me.Date.Year, Me.Date.Month, CalculateDay(CurrentCell.X + 1, CurrentCell.Y + 1, m_BeforeDaysCount))
            RaiseEvent DoubleClickDate()
        End If
    End Sub
#Region " Search field "
    Public Sub MICalendar_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' r is the footer box DrawSearchField fills, computed the same way, and is the only area
        ' invalidated after a key.
        Dim r As New Rectangle
        Dim hh As Integer = 0.09 * Height
        r.X = (Me.Width - Me.Width / 4) / 2
        r.Y = Height - hh + hh / 10
        r.Width = Me.Width / 4
        r.Height = hh / 1.5
        ' Characters are appended only below ten characters; backspace, code 8, is handled further
        ' down.
        If searchString.Length < 10 AndAlso Asc(e.KeyChar) <> 8 Then ' 8 for backspace
            'and enter (for new format) etc.
            'the (e.KeyChar >='0') checks fro non-digit chars
            If AdmissibleDigitChar(e.KeyChar) Or AdmissibleSeparatorChar(e.KeyChar) Then
                searchString += e.KeyChar
            End If
        End If
        ' toAdd is the separator appended automatically once a day or month is complete; a typed
        ' separator replaces the default period.
        If AdmissibleDigitChar(e.KeyChar) Or AdmissibleSeparatorChar(e.KeyChar) Then
            Dim toAdd As String = "."
            If AdmissibleSeparatorChar(e.KeyChar) Then
                toAdd = e.KeyChar
                ' A separator typed right after another is removed again and the key is swallowed.
                If searchString.Length >= 2 Then
                    If searchString.Substring(searchString.Length - 2, 1) = "." Or searchString.Substring(searchString.Length - 2, 1) = "-" Or searchString.Substring(searchString.Length - 2, 1) = "/" Then
                        e.Handled = True
                        searchString = searchString.Substring(0, searchString.Length - 1)
                        Exit Sub
                    End If
                End If
            End If
            Select Case searchString.Length
                ' A leading separator clears the text; a digit from 4 to 9 cannot start a
                ' two-digit day, so 5 becomes 05 followed by the separator.
                Case 1
                    If AdmissibleSeparatorChar(e.KeyChar) Then
                        searchString = ""
                    End If
                    If Val(e.KeyChar) > 3 Then
                        searchString = searchString.Insert(0, "0")
                        searchString += toAdd
                    End If

                ' A digit and a separator pad the day, 3. becomes 03., while 0. loses the
                ' separator. Two digits are clamped to 01 to 31 and followed by the separator, so
                ' 45 becomes 31.
                Case 2
                    If AdmissibleSeparatorChar(e.KeyChar) Then
                        If CInt(searchString.Replace(".", "").Replace("-", "").Replace("/", "").Substring(0, 1)) > 0 Then
                            searchString = searchString.Insert(0, "0")
                        Else
                            e.Handled = True
                            searchString = searchString.Substring(0, searchString.Length - 1)
                            Exit Sub
                        End If
                    Else
                        If CInt(searchString.Substring(0, 2)) > 31 Then
                            searchString = "31"
                        End If
                        If CInt(searchString.Substring(0, 2)) < 1 Then
                            searchString = "01"
                        End If
                        searchString += toAdd
                    End If
                ' Day, separator and one month digit: a separator is refused. A digit from 2 to 9
                ' is padded and the day clamped to DaysInMonth(2004, month), which gives 29 for
                ' February: 31.4 becomes 30.04 followed by the separator.
                Case 4
                    If AdmissibleSeparatorChar(e.KeyChar) Then
                        e.Handled = True
                        searchString = searchString.Substring(0, searchString.Length - 1)
                        Exit Sub
                    Else
                        If Val(e.KeyChar) > 1 Then

                            searchString = searchString.Insert(3, "0")
                            If CInt(searchString.Substring(0, 2)) > DateTime.DaysInMonth(2004, CInt(searchString.Substring(3, 2))) Then
                                searchString = CStr(DateTime.DaysInMonth(2004, CInt(searchString.Substring(3, 2)))) & "." & searchString.Substring(3, 2)
                            End If
                            searchString += toAdd
                        End If
                    End If

                ' With a separator the single month digit is padded unless it is 0. With two
                ' digits the month is clamped to 01 to 12 and the day to that month's length:
                ' 31.13 becomes 31.12 and 31.02 becomes 29.02.
                Case 5
                    If AdmissibleSeparatorChar(e.KeyChar) Then
                        If CInt(searchString.Substring(3).Replace(".", "").Replace("-", "").Replace("/", "").Substring(0, 1)) > 0 Then
                            searchString = searchString.Insert(3, "0")
                        End If
                    Else
                        If CInt(searchString.Substring(3, 2)) > 12 Then
                            searchString = searchString.Substring(0, searchString.Length - 2) & "12"
                        End If
                        If CInt(searchString.Substring(3, 2)) < 1 Then
                            searchString = searchString.Substring(0, searchString.Length - 2) & "01"
                        End If
                        If CInt(searchString.Substring(0, 2)) > DateTime.DaysInMonth(2004, CInt(searchString.Substring(3, 2))) Then
                            searchString = CStr(DateTime.DaysInMonth(2004, CInt(searchString.Substring(3, 2)))) & "." & searchString.Substring(3, 2) ' fix errors after setting the date to Date property
                        End If
                        searchString += toAdd
                    End If
                ' A partial year of one to three digits: separators are refused.
                Case 7, 8, 9
                    If AdmissibleSeparatorChar(e.KeyChar) Then
                        e.Handled = True
                        searchString = searchString.Substring(0, searchString.Length - 1)
                        Exit Sub
                    Else
                        Dim t As String = searchString.Substring(searchString.Length - 3, 3)


                        ' t holds the last three characters, so a separator followed by two digits
                        ' is a two-digit year: one starting with 0 expands to 200x, one starting
                        ' with 9 to 199x, and Date is set at once. Other partial years wait for
                        ' four digits.
                        If AdmissibleSeparatorChar(t(0)) And ((t(1) = "0") Or (t(1) = "9")) Then
                            If (t(1) = "0") Then searchString = searchString.Substring(0, searchString.Length - 2) & "200" & CStr(t(2))
                            If (t(1) = "9") Then searchString = searchString.Substring(0, searchString.Length - 2) & "19" & CStr(t(1)) & CStr(t(2))
                            If CInt(searchString.Substring(6, 4)) < 1900 Then searchString = searchString.Substring(0, 6) & "1900"
                            ' As below, 29 February in a non-leap year becomes the 28th, and the
                            ' text is read day first, as it is typed, whatever the culture.
                            If Not DateTime.IsLeapYear(searchString.Substring(6, 4)) AndAlso CInt(searchString.Substring(3, 2)) = 2 AndAlso Convert.ToInt16(searchString.Substring(0, 2)) > 28 Then searchString = "28." & searchString.Substring(3, 7)
                            Me.Date = New DateTime(CInt(searchString.Substring(6, 4)), CInt(searchString.Substring(3, 2)), CInt(searchString.Substring(0, 2)))
                        End If
                    End If
                ' Ten characters: more digits are not appended, but each one runs these checks
                ' again. The year is kept from 1900 to 2079, a later year being replaced by the
                ' current one, and Date is set.
                Case Is > 9
                    If AdmissibleSeparatorChar(e.KeyChar) Then
                        e.Handled = True
                        searchString = searchString.Substring(0, searchString.Length - 1)
                        Exit Sub
                    Else
                        If CInt(searchString.Substring(6, 4)) < 1900 Then searchString = searchString.Substring(0, 6) & "1900"
                        If CInt(searchString.Substring(6, 4)) > 2079 Then searchString = searchString.Substring(0, 6) & System.DateTime.Now.Date.Year
                        Dim dt As New DateTime(searchString.Substring(6, 4), 1, 1)
                        If Not DateTime.IsLeapYear(searchString.Substring(6, 4)) AndAlso CInt(searchString.Substring(3, 2)) = 2 AndAlso Convert.ToInt16(searchString.Substring(0, 2)) > 28 Then searchString = "28." & searchString.Substring(3, 7)
                        Me.Date = New DateTime(CInt(searchString.Substring(6, 4)), CInt(searchString.Substring(3, 2)), CInt(searchString.Substring(0, 2)))
                    End If
            End Select
            Me.Invalidate(r)
        ElseIf Asc(e.KeyChar) = 8 And searchString.Length > 0 Then
            If AdmissibleSeparatorChar(searchString.Chars(searchString.Length - 1)) Then
                searchString = searchString.Substring(0, searchString.Length - 2)
            Else
                searchString = searchString.Substring(0, searchString.Length - 1)
            End If
            Me.Invalidate(r)
        Else
            ' Any other key is swallowed and leaves the text unchanged.
            e.Handled = True
            Exit Sub
        End If
        If searchString.Length > 10 Then searchString = ""


    End Sub


    Private Function AdmissibleDigitChar(ByVal ch As Char) As Boolean
        Return Char.IsDigit(ch)
    End Function


    Private Function AdmissibleSeparatorChar(ByVal ch As Char) As Boolean
        ' Period, hyphen and slash are the only separators accepted.
        If ch = "." Or ch = "-" Or ch = "/" Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region " Localization "
    Private Function GetMonthName(ByVal index As Integer) As String
        ' Maps month 1 to 12 to its name for the menu; any other number gives an empty string.
        Select Case index
            Case 1
                Return Dictionary.GetResource("strRPTJanuary")
            Case 2
                Return Dictionary.GetResource("strRPTFebruary")
            Case 3
                Return Dictionary.GetResource("strRPTMarch")
            Case 4
                Return Dictionary.GetResource("strRPTApril")
            Case 5
                Return Dictionary.GetResource("strRPTMay")
            Case 6
                Return Dictionary.GetResource("strRPTJune")
            Case 7
                Return Dictionary.GetResource("strRPTJuly")
            Case 8
                Return Dictionary.GetResource("strRPTAugust")
            Case 9
                Return Dictionary.GetResource("strRPTSeptember")
            Case 10
                Return Dictionary.GetResource("strRPTOctober")
            Case 11
                Return Dictionary.GetResource("strRPTNovember")
            Case 12
                Return Dictionary.GetResource("strRPTDecember")
        End Select
        Return String.Empty
    End Function
#End Region

#Region " List of the Weekdays "

    ''' <summary>
    ''' Differs from System.DayOfWeek, where Sunday is 0; DrawDaysHeader and DrawCell map Sunday
    ''' from 0 to 7 to match.
    ''' </summary>
    Public Enum CalendarDayOfWeek
        Monday = 1
        Tuesday = 2
        Wednesday = 3
        Thursday = 4
        Friday = 5
        Saturday = 6
        Sunday = 7
    End Enum

#End Region


End Class
