' A tool-strip menu item that paints itself by hand, with colours, fonts and the check image taken
' from SkinManager's shared properties. An item whose Text is empty is sized and drawn as a thin
' separator line instead of an entry. When skinning is off, OnPaint first overwrites several
' shared SkinManager colours with fixed values, so the same colour properties drive both modes.
' Hover is tracked in m_isMouseEnter: OnMouseEnter sets it and paints straight onto the parent's
' surface, and OnPaint clears it at the end of every pass, so the next ordinary paint draws the
' item unhighlighted. GetMenuShortcut supplies the right-hand shortcut text.
Imports System.Drawing.Drawing2D

Public Class MIToolStripMenuItem
    Inherits ToolStripMenuItem

    Private mySkin As SkinManager
    ''' <summary>
    ''' True only from OnMouseEnter to the end of the following OnPaint. While it is set, drawing
    ''' uses Bounds, since the surface belongs to the parent.
    ''' </summary>
    Private m_isMouseEnter As Boolean
    ''' <summary>
    ''' Owned by the item, and Dispose disposes it.
    ''' </summary>
    Private m_menuIcon As System.Drawing.Image

    Private m_securityType As SecurityTypes
    Public Enum SecurityTypes
        None = 0
        Partners = 1
        Goods = 2
        Users = 3
        Objects = 4
        Currencies = 5
        VATGroups = 6
        Cashbook = 7
        Payments = 8
        Sale = 9
    End Enum

    Public Sub New()
        MyBase.New()
        mySkin = New SkinManager(Me)
    End Sub


    Public Property MenuIcon() As System.Drawing.Image
        Get
            Return m_menuIcon
        End Get
        Set(ByVal value As System.Drawing.Image)
            m_menuIcon = value
            ' Also hands the icon to the SkinManager.
            mySkin.MenuItemIcon = m_menuIcon
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Overloads Property Name() As System.String
        Get
            Return MyBase.Name
        End Get
        Set(ByVal Value As System.String)
            ' Assignments in design mode are dropped, and at run time the name is stored on the
            ' base item.
            If Not Me.DesignMode Then
                MyBase.Name = Value
            End If
        End Set
    End Property

    <System.ComponentModel.DefaultValue(SecurityTypes.None), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible), _
     System.ComponentModel.Browsable(True)> _
     Public Property SecurityType() As SecurityTypes
        Get
            Return m_securityType
        End Get

        Set(ByVal value As SecurityTypes)
            m_securityType = value
        End Set
    End Property

    <System.ComponentModel.BrowsableAttribute(False), _
    System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Overrides ReadOnly Property CanSelect() As Boolean
        Get
            ' Separator items, those with empty Text, can never be selected.
            Return Not String.IsNullOrEmpty(Me.Text)
        End Get
    End Property

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If mySkin IsNot Nothing Then
                mySkin.Dispose()
                mySkin = Nothing
            End If
            If m_menuIcon IsNot Nothing Then
                m_menuIcon.Dispose()
                m_menuIcon = Nothing
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public Overrides Function GetPreferredSize(ByVal constrainingSize As System.Drawing.Size) As System.Drawing.Size
        If String.IsNullOrEmpty(Me.Text) Then
            ' Empty Text means a separator: the width comes from the base and the height is fixed
            ' at 6 pixels.
            Return New Size(MyBase.GetPreferredSize(constrainingSize).Width, 6)
        Else
            Return MyBase.GetPreferredSize(constrainingSize)
        End If
    End Function

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If Not SkinManager.ApplySkin Then
            ' These assignments change shared SkinManager state that other items read too, and
            ' they run again on every unskinned paint.
            SkinManager.MenuItemBackColorLeft = Color.FromArgb(255, 251, 240)
            SkinManager.MenuItemBackColorRight = Color.FromArgb(255, 251, 240)
            SkinManager.MenuItemSideBarColor = SystemColors.Control
            SkinManager.MenuItemSeparatorColor = Color.FromArgb(239, 237, 222)
            SkinManager.MenuItemSelectedGradientLeft = Color.FromArgb(193, 210, 238)
            SkinManager.MenuItemSelectedGradientRight = Color.FromArgb(193, 210, 238)
        End If

        ' menu item paint section
        Dim delta_y As Integer = If(m_isMouseEnter = True, Bounds.Top, 0)
        If Not String.IsNullOrEmpty(Me.Text) Then
            If Not (m_menuIcon Is Nothing) Then
                e.Graphics.DrawImage(m_menuIcon, 2, delta_y + 2)
                If Me.Checked Then
                    ' A checked item with an icon gets two nested frames around the icon: 20 by 20
                    ' at x 1, and 16 by 16 at x 3.
                    Using g = New Pen(If(Me.Enabled, SkinManager.ControlDisabledColor, Color.DarkGray))
                        e.Graphics.DrawRectangle(g, 1, delta_y, 20, 20)
                        e.Graphics.DrawRectangle(g, 3, delta_y + 2, 16, 16)
                    End Using
                End If
            End If
            ' r is in item coordinates. It spans the gradient in the hover pass and is the fill
            ' area in the normal pass.
            Dim r As New Rectangle(0, 0, Width, Height)
            r.X += 1
            If Me.m_isMouseEnter Then
                Using g As Pen = New Pen(If(SkinManager.ApplySkin, SkinManager.MenuItemFrameSelectionColor, Color.Black))
                    Using b As New LinearGradientBrush(r, SkinManager.MenuItemSelectedGradientLeft, SkinManager.MenuItemSelectedGradientRight, 0.0F)
                        ' The hover fill and frame are placed with Bounds because this pass draws
                        ' on the parent's surface, and their width is reduced by the horizontal
                        ' padding.
                        e.Graphics.FillRectangle(b, Bounds.X + 1, Bounds.Y, Bounds.Width - Padding.Horizontal, Bounds.Height)
                        e.Graphics.DrawRectangle(g, Bounds.X, Bounds.Y, Bounds.Width - Padding.Horizontal, Bounds.Height - 1)
                    End Using
                End Using

                If Not (m_menuIcon Is Nothing) Then
                    ' The icon is drawn again over the highlight so the fill does not hide it.
                    e.Graphics.DrawImage(m_menuIcon, 2, delta_y + 3)
                End If
            Else
                ' In the normal pass r starts at x 1, moves to x -1 and grows one pixel wider, so
                ' the fill reaches both edges.
                r.X -= 2
                r.Width += 1
                Using b As New LinearGradientBrush(Me.Bounds, SkinManager.MenuItemBackColorLeft, SkinManager.MenuItemBackColorRight, 0.0F)
                    e.Graphics.FillRectangle(b, r)
                    ' The 20-pixel side bar is painted after the background so it stays visible.
                    e.Graphics.FillRectangle(New SolidBrush(SkinManager.MenuItemSideBarColor), 0, 0, 20, Height)
                End Using
                If Not (m_menuIcon Is Nothing) Then
                    ' Fixed item coordinates apply here, since this pass draws on the item's own
                    ' surface.
                    e.Graphics.DrawImage(m_menuIcon, 3, 4)
                End If
            End If
            If Me.Checked Then
                If SkinManager.ApplySkin Then
                    ' The skin check image is 13 by 13 and centred vertically. For a 22-pixel-high
                    ' item, y = delta_y + (22 - 13) \ 2 = delta_y + 4.
                    e.Graphics.DrawImage(SkinManager.CheckBox(0), 3, delta_y + (Me.Bounds.Height - 13) \ 2, 13, 13)
                Else
                    ' Without a skin, a two-pixel tick is drawn from (13, 9) down to (8, 14) and
                    ' up to (5, 11), shifted by delta_y.
                    Dim pts As Point() = {New Point(13, delta_y + 9), New Point(8, delta_y + 14), New Point(5, delta_y + 11)}
                    Using g = New Pen(If(Me.Enabled, Color.Black, Color.DarkGray), 2.0F)
                        e.Graphics.DrawLines(g, pts)
                    End Using
                End If
            End If

            ' Skinned items choose between the selected, normal and disabled skin colours;
            ' unskinned items use black or the system grey text colour.
            Dim itemTextColor As Color = Color.Black
            If (SkinManager.ApplySkin) Then
                If (Me.Enabled = True) Then
                    If (Me.m_isMouseEnter = True) Then
                        itemTextColor = SkinManager.MenuItemSelectedTextColor
                    Else
                        itemTextColor = SkinManager.MenuItemTextColor
                    End If
                Else
                    itemTextColor = SkinManager.ControlDisabledColor
                End If
            Else
                If (Me.Enabled = True) Then
                    itemTextColor = Color.Black
                Else
                    itemTextColor = SystemColors.GrayText
                End If
            End If

            Using g As New SolidBrush(itemTextColor)
                ' The font family comes from the skin, while the size and style come from the
                ' item's own Font.
                Using f = New Font(SkinManager.MenuItemFont.FontFamily, Me.Font.Size, Me.Font.Style)
                    ' HotkeyPrefix.Show turns ampersand mnemonics into underlined letters.
                    Using s As New StringFormat() With {.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show}
                        s.SetTabStops(60.0F, New Single(0) {})
                        Dim size As SizeF = Telbebex.Common.GraphicsHelper.MeasureString(GetMenuShortcut(), f, Width, s)
                        ' Vertical centring of the text: a Height of 22 and a text height of 14
                        ' give delta_text_y = 4.
                        Dim delta_text_y As Single = (Height - Telbebex.Common.GraphicsHelper.MeasureString(Text, f, Width, s).Height) / 2
                        If m_isMouseEnter Then
                            e.Graphics.DrawString(Text, f, g, Bounds.Left + 25, Bounds.Top + delta_text_y, s)
                            ' The shortcut is right-aligned with a 5-pixel margin by subtracting
                            ' its measured width from Width.
                            e.Graphics.DrawString(GetMenuShortcut(), f, g, Width - size.Width - 5, Bounds.Top + delta_text_y, s)
                        Else
                            e.Graphics.DrawString(Text, f, g, 25, delta_text_y, s)
                            e.Graphics.DrawString(GetMenuShortcut(), f, g, Width - size.Width - 5, delta_text_y, s)
                        End If
                    End Using
                End Using
            End Using
        Else
            ' Separator branch: a gradient across the clip rectangle, a line at half the content
            ' height starting at x 30, and a 19-pixel side bar on the left.
            Using gradBrush As New LinearGradientBrush(e.ClipRectangle.Location, New Point(e.ClipRectangle.Width, e.ClipRectangle.Y), SkinManager.MenuItemBackColorLeft, SkinManager.MenuItemBackColorRight)
                e.Graphics.FillRectangle(gradBrush, e.ClipRectangle)
            End Using
            Dim y As Integer = Me.ContentRectangle.Height \ 2
            Using g As Pen = New Pen(SkinManager.MenuItemSideBarColor)
                e.Graphics.DrawLine(g, 30, y, e.ClipRectangle.Width, y)
            End Using
            Using g As SolidBrush = New SolidBrush(SkinManager.MenuItemSideBarColor)
                e.Graphics.FillRectangle(g, 1, 0, 19, e.ClipRectangle.Height)
            End Using
        End If
        ' Cleared after every pass, so the highlight lasts for one paint only.
        m_isMouseEnter = False
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        m_isMouseEnter = True
        If Not String.IsNullOrEmpty(Me.Text) Then
            ' Paints at once on the parent's surface instead of invalidating, and separators are
            ' skipped. The Graphics is disposed when the Using block ends.
            Using g As Graphics = Me.Parent.CreateGraphics
                Me.OnPaint(New PaintEventArgs(g, Me.ContentRectangle))
            End Using
        End If
    End Sub

    Public Function GetMenuShortcut() As String
        Dim shortcutString As String = ""
        ' VB And on two Booleans evaluates both sides, so ShortcutKeys is always read.
        If (Me.ShowShortcutKeys And Me.ShortcutKeys <> Keys.None) Then
            shortcutString = System.ComponentModel.TypeDescriptor.GetConverter(GetType(Keys)).ConvertToString(Me.ShortcutKeys)
            ' The Keys converter renders digit keys as, for example, Ctrl+D1, and the replacement
            ' turns that into Ctrl+1.
            shortcutString = System.Text.RegularExpressions.Regex.Replace(shortcutString, "Ctrl\+D(\d)", "Ctrl+$1")
        End If
        Return shortcutString
    End Function

End Class
