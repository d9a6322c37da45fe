Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles

''' <summary>
''' Colours, images and painting of the MI* controls. No skin ships with the libraries, so
''' ApplySkin is False: the colours are the system's and the controls paint themselves; what is
''' drawn here is the plain system look of the owner control.
''' </summary>
Public Class SkinManager
    Implements IDisposable

    ''' <summary>
    ''' State of the control to draw, combined with Or; ComboBox and SimpleStyle name the part.
    ''' </summary>
    <Flags()> _
    Public Enum Style
        ''' <summary>
        ''' The values are powers of two so a state can be built with Or and tested with And; for
        ''' example Enabled Or Pressed is 3, and DrawControl tests each bit on its own.
        ''' </summary>
        Enabled = 1
        Pressed = 2
        Selected = 4
        Hover = 8
        Checked = 16
        ComboBox = 32
        SimpleStyle = 64
    End Enum

    ''' <summary>
    ''' One colour for each part of a calendar, kept together so the calendar control can read them
    ''' all from one shared value.
    ''' </summary>
    Public Structure CalendarColors
        Public DateColor As Color
        Public WeekBarColor As Color
        Public GradientFrom As Color
        Public GradientTo As Color
        Public FrameColor As Color
        Public TodayColor As Color
        Public BackgroundColor As Color
        Public WeekendNameColor As Color
        Public WeekDayNameColor As Color
        Public DisabledColor As Color
        Public ArrowsColor As Color
        Public MonthColor As Color
    End Structure

    ''' <summary>
    ''' Shared and writable, so one change here reaches every calendar; the defaults follow the
    ''' system colours, except weekend day names, which are red.
    ''' </summary>
    Public Shared m_CalendarColors As New CalendarColors With { _
        .DateColor = SystemColors.ControlText, .WeekBarColor = SystemColors.Control, _
        .GradientFrom = SystemColors.GradientInactiveCaption, .GradientTo = SystemColors.ActiveCaption, _
        .FrameColor = SystemColors.ControlDark, .TodayColor = SystemColors.Highlight, _
        .BackgroundColor = SystemColors.Window, .WeekendNameColor = Color.Red, _
        .WeekDayNameColor = SystemColors.ControlText, .DisabledColor = SystemColors.GrayText, _
        .ArrowsColor = SystemColors.ControlText, .MonthColor = SystemColors.ControlText}

    Public Shared Event SkinChanged As EventHandler

    ''' <summary>
    ''' Typed as Object because the owner is either a Control (DrawControl, SetLabelForeColor,
    ''' SetControlBackground) or a MenuItem (MeasureMenuItem, DrawMenuItem); each method casts it to
    ''' the type it needs.
    ''' </summary>
    Private m_Owner As Object
    Private m_MenuItemIcon As Image

    ''' <summary>
    ''' One SkinManager belongs to one owner, and every instance method draws for or changes that
    ''' owner.
    ''' </summary>
    Public Sub New(ByVal owner As Object)
        m_Owner = owner
    End Sub

#Region "Skin"
    ''' <summary>
    ''' A constant False: controls that test it keep their own system painting.
    ''' </summary>
    Public Shared ReadOnly Property ApplySkin() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' No image exists, so SetControlBackground sets the owner's BackgroundImage to Nothing and
    ''' only its BackColor shows.
    ''' </summary>
    Public Shared ReadOnly Property ControlBackgroundImage() As Image
        Get
            Return Nothing
        End Get
    End Property

    Public Shared ReadOnly Property ToolBarBackground() As Image
        Get
            Return Nothing
        End Get
    End Property

    Public Shared ReadOnly Property ProgressBarBitmap() As Bitmap
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The skin's check-box images by state; there are none without a skin.
    ''' </summary>
    Public Shared ReadOnly Property CheckBox(ByVal index As Integer) As Image
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The skin's small icon of that name; there is none without a skin.
    ''' </summary>
    Public Shared Function GetSmallIcon(ByVal name As String) As Image
        Return Nothing
    End Function

    ''' <summary>
    ''' The skin's image for a quick-access button of the file dialog's tool bar.
    ''' </summary>
    Public Shared Function GetFileDialogQuickFromSkin(ByVal imageIndex As Integer, ByVal controlName As String) As Image
        Return Nothing
    End Function

    Public Shared ReadOnly Property IsCheckBoxTransparent() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Shared ReadOnly Property IsRadioButtonTransparent() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Shared ReadOnly Property IsLabelTransparent() As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IsButtonTransparent() As Boolean
        Get
            Return False
        End Get
    End Property
#End Region

#Region "Colours"
    ''' <summary>
    ''' Each colour is read from SystemColors on every call, so it follows the current system
    ''' scheme.
    ''' </summary>
    Public Shared ReadOnly Property CaptionLabelBehindColor() As Color
        Get
            Return SystemColors.ControlDark
        End Get
    End Property

    Public Shared ReadOnly Property CaptionLabelFrontColor() As Color
        Get
            Return SystemColors.ControlText
        End Get
    End Property

    Public Shared ReadOnly Property TextBoxBackColor() As Color
        Get
            Return SystemColors.Window
        End Get
    End Property

    Public Shared ReadOnly Property TextBoxForeColor() As Color
        Get
            Return SystemColors.WindowText
        End Get
    End Property

    Public Shared ReadOnly Property DataGridAlternatingBackColor() As Color
        Get
            Return SystemColors.ControlLight
        End Get
    End Property

    Public Shared ReadOnly Property DataGridHeaderBackColor() As Color
        Get
            Return SystemColors.Control
        End Get
    End Property

    Public Shared ReadOnly Property DataGridHeaderForeColor() As Color
        Get
            Return SystemColors.ControlText
        End Get
    End Property

    Public Shared ReadOnly Property DataGridSelectionBackColor() As Color
        Get
            Return SystemColors.Highlight
        End Get
    End Property

    Public Shared ReadOnly Property DataGridSelectionForeColor() As Color
        Get
            Return SystemColors.HighlightText
        End Get
    End Property

    Public Shared ReadOnly Property ToolBarHighlightFromColor() As Color
        Get
            Return SystemColors.ControlLightLight
        End Get
    End Property

    Public Shared ReadOnly Property ToolBarHighlightToColor() As Color
        Get
            Return SystemColors.ControlLight
        End Get
    End Property

    Public Shared ReadOnly Property ToolBarFrameHighlightColor() As Color
        Get
            Return SystemColors.Highlight
        End Get
    End Property

    Public Shared ReadOnly Property EnabledColor() As Color
        Get
            Return SystemColors.ControlText
        End Get
    End Property

    Public Shared ReadOnly Property ControlDisabledColor() As Color
        Get
            Return SystemColors.GrayText
        End Get
    End Property

    Public Shared ReadOnly Property ProgressBarBackColor() As Color
        Get
            Return SystemColors.Control
        End Get
    End Property

    Public Shared ReadOnly Property ProgressBarBarColor() As Color
        Get
            Return SystemColors.Highlight
        End Get
    End Property

    Public Shared ReadOnly Property ProgressBarNormalTextColor() As Color
        Get
            Return SystemColors.ControlText
        End Get
    End Property

    Public Shared ReadOnly Property ProgressBarFilledTextColor() As Color
        Get
            Return SystemColors.HighlightText
        End Get
    End Property

    ''' <summary>
    ''' The same font is used to measure in MeasureMenuItem and to draw in DrawMenuItem, so the
    ''' measured size fits the drawn text.
    ''' </summary>
    Public Shared ReadOnly Property MenuItemFont() As Font
        Get
            Return SystemFonts.MenuFont
        End Get
    End Property

    Public Shared ReadOnly Property MenuItemFrameSelectionColor() As Color
        Get
            Return SystemColors.Highlight
        End Get
    End Property

    Public Shared ReadOnly Property MenuItemSelectedTextColor() As Color
        Get
            Return SystemColors.HighlightText
        End Get
    End Property

    Public Shared ReadOnly Property MenuItemTextColor() As Color
        Get
            Return SystemColors.MenuText
        End Get
    End Property

    ''' <summary>
    ''' Unlike the read-only colours above, these shared properties can be set by callers, and every
    ''' menu item drawn afterwards uses the new value; both gradient ends default to the same
    ''' colour, so the fill looks solid.
    ''' </summary>
    Public Shared Property MenuItemBackColorLeft() As Color = SystemColors.Menu
    Public Shared Property MenuItemBackColorRight() As Color = SystemColors.Menu
    Public Shared Property MenuItemSideBarColor() As Color = SystemColors.Control
    Public Shared Property MenuItemSeparatorColor() As Color = SystemColors.ControlDark
    Public Shared Property MenuItemSelectedGradientLeft() As Color = SystemColors.Highlight
    Public Shared Property MenuItemSelectedGradientRight() As Color = SystemColors.Highlight
#End Region

#Region "Painting"
    ''' <summary>
    ''' Draws the owner in the given state: a button, check box, radio button, combo-box arrow or
    ''' tab control in the system look; other controls are left as they painted themselves.
    ''' </summary>
    Public Sub DrawControl(ByVal state As Style, ByVal g As Graphics, Optional ByVal isAcceptButton As Boolean = False)
        ' An owner that is not a Control, such as a MenuItem, is not drawn here at all.
        Dim ctrl As Control = TryCast(m_Owner, Control)
        If ctrl Is Nothing Then Return
        ' Each flag is isolated with And; the state 9 (Enabled Or Hover) gives enabled and hover
        ' True and pressed and checked False.
        Dim enabled As Boolean = (state And Style.Enabled) = Style.Enabled
        Dim pressed As Boolean = (state And Style.Pressed) = Style.Pressed
        Dim hover As Boolean = (state And Style.Hover) = Style.Hover
        Dim checked As Boolean = (state And Style.Checked) = Style.Checked
        ' ComboBox is tested first, so it wins over the control's type. RadioButton and CheckBox
        ' derive from ButtonBase, so they must be tested before it, or they would be drawn as
        ' plain push buttons.
        If (state And Style.ComboBox) = Style.ComboBox Then
            ' The arrow sits at the right edge, one scroll bar wide and 2 px in from the edges; it
            ' takes the control's own Enabled, not the state flag. With a width of 121 and a
            ' scroll bar width of 17, it starts at x = 102.
            DrawDropDownButton(ctrl.Enabled, g, New Rectangle(ctrl.Width - SystemInformation.VerticalScrollBarWidth - 2, 2, SystemInformation.VerticalScrollBarWidth, ctrl.Height - 4), 0, False)
        ElseIf TypeOf ctrl Is RadioButton Then
            ' The 13 px glyph is centred vertically with integer division: a height of 24 gives a
            ' top of (24 - 13) \ 2 = 5.
            ControlPaint.DrawRadioButton(g, 0, (ctrl.Height - 13) \ 2, 13, 13, GetButtonState(enabled, pressed, checked))
        ElseIf TypeOf ctrl Is CheckBox Then
            ControlPaint.DrawCheckBox(g, 0, (ctrl.Height - 13) \ 2, 13, 13, GetButtonState(enabled, pressed, checked))
        ElseIf TypeOf ctrl Is TabControl Then
            DrawTabs(CType(ctrl, TabControl), g)
        ElseIf TypeOf ctrl Is ButtonBase Then
            ' Checked is passed as False, so a push button never shows the checked look.
            ControlPaint.DrawButton(g, ctrl.ClientRectangle, GetButtonState(enabled, pressed, False))
            ' The accept button and the button under the pointer get a solid highlight border over
            ' the raised frame.
            If isAcceptButton OrElse hover Then
                ControlPaint.DrawBorder(g, ctrl.ClientRectangle, SystemColors.Highlight, ButtonBorderStyle.Solid)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A user-painted tab control draws nothing of its own: a raised frame round the pages and
    ''' each tab's caption in a raised frame, the selected tab last, open onto its page.
    ''' </summary>
    Private Shared Sub DrawTabs(ByVal tabs As TabControl, ByVal g As Graphics)
        ' DisplayRectangle is the page area; inflating it by 2 on each side puts the raised frame
        ' just outside the pages. For example, 10,30,200,150 becomes 8,28,204,154.
        Dim pages As Rectangle = tabs.DisplayRectangle
        pages.Inflate(2, 2)
        ControlPaint.DrawBorder3D(g, pages, Border3DStyle.Raised)
        ' The selected tab is skipped here and drawn last, so its taller rectangle covers the
        ' edges of its neighbours and of the page frame.
        For i As Integer = 0 To tabs.TabCount - 1
            If i <> tabs.SelectedIndex Then DrawTab(tabs, i, g)
        Next
        ' With SelectedIndex at -1 no tab is selected, and all tabs have already been drawn in the
        ' loop.
        If tabs.SelectedIndex >= 0 Then DrawTab(tabs, tabs.SelectedIndex, g)
    End Sub

    Private Shared Sub DrawTab(ByVal tabs As TabControl, ByVal index As Integer, ByVal g As Graphics)
        Dim r As Rectangle = tabs.GetTabRect(index)
        ' The selected tab reaches 2 px further down, over the page frame. Since no bottom edge is
        ' drawn for any tab, it looks open onto its page.
        If index = tabs.SelectedIndex Then r.Height += 2
        ' The fill clears whatever lies beneath the tab before its frame and text are drawn.
        g.FillRectangle(SystemBrushes.Control, r)
        ControlPaint.DrawBorder3D(g, r, Border3DStyle.Raised, Border3DSide.Left Or Border3DSide.Top Or Border3DSide.Right)
        TextRenderer.DrawText(g, tabs.TabPages(index).Text, tabs.Font, r, tabs.ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
    End Sub

    ''' <summary>
    ''' Normal is zero, so the flags add up with Or; disabled and checked together give Inactive Or
    ''' Checked.
    ''' </summary>
    Private Shared Function GetButtonState(ByVal enabled As Boolean, ByVal pressed As Boolean, ByVal checked As Boolean) As ButtonState
        Dim result As ButtonState = ButtonState.Normal
        If Not enabled Then result = result Or ButtonState.Inactive
        If pressed Then result = result Or ButtonState.Pushed
        If checked Then result = result Or ButtonState.Checked
        Return result
    End Function

    ''' <summary>
    ''' Draws a drop-down arrow button into r, shrunk by margin on each side.
    ''' </summary>
    Public Sub DrawDropDownButton(ByVal enabled As Boolean, ByVal g As Graphics, ByVal r As Rectangle, ByVal margin As Integer, ByVal pressed As Boolean)
        ' A negative Inflate shrinks the rectangle on every side: 100,2,17,20 with margin 1
        ' becomes 101,3,15,18. DrawControl passes 0, which leaves it unchanged.
        r.Inflate(-margin, -margin)
        ' A disabled arrow is always drawn Inactive, whatever pressed is.
        ControlPaint.DrawComboButton(g, r, If(enabled, GetButtonState(True, pressed, False), ButtonState.Inactive))
    End Sub

    Public Sub SetLabelForeColor()
        ' The cast throws InvalidCastException when the owner is not a Control.
        CType(m_Owner, Control).ForeColor = SystemColors.ControlText
    End Sub

    ''' <summary>
    ''' Gives the owner the skin's background, laid out for the way the owner is docked.
    ''' </summary>
    Public Sub SetControlBackground(ByVal dock As DockStyle)
        Dim ctrl As Control = CType(m_Owner, Control)
        ctrl.BackgroundImage = ControlBackgroundImage
        ' A filled control stretches one image over its whole area; any other dock tiles the
        ' image.
        ctrl.BackgroundImageLayout = If(dock = DockStyle.Fill, ImageLayout.Stretch, ImageLayout.Tile)
        ctrl.BackColor = SystemColors.Control
    End Sub

    ''' <summary>
    ''' Write-only. DrawMenuItem reads it, so it must be set before the item is drawn; Nothing means
    ''' no icon.
    ''' </summary>
    Public WriteOnly Property MenuItemIcon() As Image
        Set(ByVal value As Image)
            m_MenuItemIcon = value
        End Set
    End Property

    ''' <summary>
    ''' A menu item is its text and shortcut beside a 20 px side bar for the icon; a "-" item is
    ''' a separator. Top-level items have no side bar.
    ''' </summary>
    Public Sub MeasureMenuItem(ByVal e As MeasureItemEventArgs)
        ' The owner must be a MenuItem here, or the cast throws.
        Dim item As MenuItem = CType(m_Owner, MenuItem)
        ' A "-" item is a separator: 6 px high and 20 px wide, with no text measured.
        If item.Text = "-" Then
            e.ItemHeight = 6
            e.ItemWidth = 20
            Return
        End If
        Dim size As SizeF = e.Graphics.MeasureString(GetMenuText(item), MenuItemFont)
        ' The height is at least 22, so a 16 px icon fits: a text 15 px high gives max(22, 21) =
        ' 22, and one 20 px high gives 26.
        e.ItemHeight = Math.Max(22, CInt(size.Height) + 6)
        ' Top-level items need only the 2 px text inset plus a little room. Submenu items add 45:
        ' 25 px for the side bar and gap before the text, and the rest on the right. Text 80 px
        ' wide gives 125.
        e.ItemWidth = CInt(size.Width) + If(TypeOf item.Parent Is MainMenu, 4, 45)
    End Sub

    Public Sub DrawMenuItem(ByVal e As DrawItemEventArgs)
        Dim item As MenuItem = CType(m_Owner, MenuItem)
        ' A parent MainMenu means the item sits on the menu bar, which has no side bar, icon or
        ' check mark.
        Dim topLevel As Boolean = TypeOf item.Parent Is MainMenu
        Dim selected As Boolean = (e.State And DrawItemState.Selected) = DrawItemState.Selected
        Dim r As Rectangle = e.Bounds
        ' The angle 0 makes the gradient run from left to right across the item.
        Using back As New LinearGradientBrush(r, If(selected, MenuItemSelectedGradientLeft, MenuItemBackColorLeft), If(selected, MenuItemSelectedGradientRight, MenuItemBackColorRight), 0.0F)
            e.Graphics.FillRectangle(back, r)
        End Using
        ' The side bar is left out on selected items, so the selection gradient spans the full
        ' width.
        If Not topLevel AndAlso Not selected Then
            Using side As New SolidBrush(MenuItemSideBarColor)
                e.Graphics.FillRectangle(side, r.X, r.Y, 20, r.Height)
            End Using
        End If
        ' A separator gets only background, side bar and a line from x + 25 to the right edge at
        ' mid-height; the early return skips the frame and the text.
        If item.Text = "-" Then
            Using p As New Pen(MenuItemSeparatorColor)
                e.Graphics.DrawLine(p, r.X + 25, r.Y + r.Height \ 2, r.Right, r.Y + r.Height \ 2)
            End Using
            Return
        End If
        If selected Then
            Using p As New Pen(MenuItemFrameSelectionColor)
                e.Graphics.DrawRectangle(p, r.X, r.Y, r.Width - 1, r.Height - 1)
            End Using
        End If
        ' The icon takes precedence: a checked item with an icon shows only the icon. It is 16 px,
        ' centred in the 20 px bar, so a height of 22 puts it at y + 3.
        If m_MenuItemIcon IsNot Nothing AndAlso Not topLevel Then
            e.Graphics.DrawImage(m_MenuItemIcon, r.X + 2, r.Y + (r.Height - 16) \ 2, 16, 16)
        ElseIf item.Checked AndAlso Not topLevel Then
            ControlPaint.DrawMenuGlyph(e.Graphics, r.X + 3, r.Y + (r.Height - 14) \ 2, 14, 14, MenuGlyph.Checkmark)
        End If
        ' Disabled takes precedence over selected, so a disabled selected item is still drawn in
        ' grey.
        Dim textColor As Color = If(Not item.Enabled, ControlDisabledColor, If(selected, MenuItemSelectedTextColor, MenuItemTextColor))
        ' HotkeyPrefix.Show underlines the character after "&" instead of drawing the ampersand;
        ' LineAlignment centres the text vertically.
        Using brush As New SolidBrush(textColor), sf As New StringFormat() With {.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show, .LineAlignment = StringAlignment.Center}
            Dim textRect As New RectangleF(r.X + If(topLevel, 2, 25), r.Y, r.Width - If(topLevel, 2, 25), r.Height)
            e.Graphics.DrawString(item.Text, MenuItemFont, brush, textRect, sf)
            ' The same StringFormat is switched to far alignment only after the item text is
            ' drawn, so the shortcut lands right-aligned, 5 px in from the right edge.
            If item.ShowShortcut AndAlso item.Shortcut <> Shortcut.None Then
                sf.Alignment = StringAlignment.Far
                e.Graphics.DrawString(GetShortcutText(item.Shortcut), MenuItemFont, brush, New RectangleF(textRect.X, r.Y, textRect.Width - 5, r.Height), sf)
            End If
        End Using
    End Sub

    Private Shared Function GetMenuText(ByVal item As MenuItem) As String
        If item.ShowShortcut AndAlso item.Shortcut <> Shortcut.None Then
            ' The five spaces reserve a gap between text and shortcut in the measured width, since
            ' the shortcut is drawn apart, at the right.
            Return item.Text & "     " & GetShortcutText(item.Shortcut)
        End If
        Return item.Text
    End Function

    Private Shared Function GetShortcutText(ByVal shortcut As Shortcut) As String
        ' Shortcut values are Keys combinations, so the Keys converter gives readable text such as
        ' "Ctrl+S" for Shortcut.CtrlS.
        Return TypeDescriptor.GetConverter(GetType(Keys)).ConvertToString(CType(shortcut, Keys))
    End Function
#End Region

    ''' <summary>
    ''' Only the references are dropped; the icon image is not disposed here, so whoever supplied it
    ''' still owns it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_Owner = Nothing
        m_MenuItemIcon = Nothing
    End Sub

End Class
