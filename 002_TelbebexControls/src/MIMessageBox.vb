''' <summary>
''' Shows a modal message dialog built on a shared MessageBoxform, with custom button sets, an
''' optional icon area and an optional check box, and returns the button the user picked. Every Show
''' overload creates a fresh form, calls SetDefaultValues to clear the shared fields and hide every
''' control, applies its own arguments, then hands off to ShowForm. ShowForm lays the form out in a
''' fixed order (icon, label, check box, buttons, then form size) because each step reads positions
''' or sizes written by the step before. All state lives in shared fields, so one dialog's settings
''' flow through these steps, and the check box state stays readable through CheckBoxChecked after
''' the dialog closes.
''' </summary>
Public Class MIMessageBox
#Region "Public Enumerations"
    ''' <summary>
    ''' Result values for this dialog; inside this class the name hides the Windows Forms
    ''' DialogResult, and ShowForm returns whatever the form's FormResult holds.
    ''' </summary>
    Public Enum DialogResult As Byte
        Abort = &H0
        Retry = &H1
        Ignore = &H2
        OK = &H3
        Cancel = &H4
        Yes = &H6
        No = &H7
        YestoAll = &H8
        NotoAll = &H9
        Registration = &HA
    End Enum
    ''' <summary>
    ''' Selects which buttons PlaceButtons tags and shows, and their left-to-right order.
    ''' </summary>
    Public Enum MIMessageBoxButtons As Byte
        AbortRetryIgnore = &H0
        OK = &H1
        OKCancel = &H2
        RetryCancel = &H3
        YesNo = &H4
        YesNoCancel = &H5
        YesYestoAllNoNotoAll = &H6
        RegCancel = &H7
    End Enum
    Public Enum MIMessageBoxIcon As Byte
        None = &H0
        [Error] = &H1
        Exclamation = &H2
        Delete = &H3
        Information = &H4
        Question = &H5
        [Stop] = &H6
        Warning = &H7
        Printer = &H8
        Disk = &H9
    End Enum
    ''' <summary>
    ''' One-based position of the default button among the shown buttons; PlaceButtons lowers a
    ''' value that is too high to the last shown position, e.g. Button3 with OKCancel becomes
    ''' Button2.
    ''' </summary>
    Public Enum MessageBoxDefaultButtonEx As Byte
        Button1 = &H1
        Button2 = &H2
        Button3 = &H3
        Button4 = &H4
    End Enum
#End Region
#Region "Constants"
    ''' <summary>
    ''' Margin in pixels for the label and check box left edge, the icon's top-left corner, the gap
    ''' between icon and label, and the gap below a visible check box.
    ''' </summary>
    Private Const Offset As Integer = 12
#End Region

#Region "Private vars"
    ''' <summary>
    ''' Icon area computed by PlaceIcon and read by the label, check box and resize steps; a zero
    ''' size means no icon.
    ''' </summary>
    Private Shared m_IconSize As New Rectangle
    ''' <summary>
    ''' The dialog being built; replaced by each Show call and disposed at the end of ShowForm.
    ''' </summary>
    Private Shared m_MessageBoxForm As MessageBoxform
    Private Shared m_Button As MIMessageBoxButtons
    ''' <summary>
    ''' Reset to Button1 on each call, possibly overridden by an overload, then clamped in
    ''' PlaceButtons.
    ''' </summary>
    Public Shared pDefaultButton As MessageBoxDefaultButtonEx
    Private Shared m_Icon As MIMessageBoxIcon
    ''' <summary>
    ''' bHaveOwner and pLogoForm are cleared by SetDefaultValues and set only by the overload that
    ''' takes HaveOwner and LogoForm.
    ''' </summary>
    Public Shared bHaveOwner As Boolean
    Public Shared pLogoForm As Object
    ''' <summary>
    ''' Check box state copied from the form after it closes, so it outlives the disposed form.
    ''' </summary>
    Private Shared m_IsChecked As Boolean
#End Region
    Public Shared ReadOnly Property CheckBoxChecked() As Boolean
        Get
            Return m_IsChecked
        End Get
    End Property
    ''' <summary>
    ''' When True, ShowForm raises the dialog above other windows before showing it;
    ''' SetDefaultValues does not reset it, so it persists across calls.
    ''' </summary>
    Public Shared Property IsTopMost As Boolean
    ''' <summary>
    ''' Every overload follows the same order: new form, SetDefaultValues, then the caller's values.
    ''' SetLabelSize must run after SetDefaultValues because it only ever widens the label from the
    ''' zero width set there.
    ''' </summary>
    Public Shared Function Show(ByVal msg As String) As DialogResult
        'Set form content
        m_MessageBoxForm = New MessageBoxform
        SetDefaultValues()
        SetLabelSize(m_MessageBoxForm.lblMessage, msg)
        m_MessageBoxForm.lblMessage.Text = msg

        Return ShowForm()
    End Function

    Public Shared Function Show(ByVal msg As String, ByVal Caption As String) As DialogResult
        'Set form content
        m_MessageBoxForm = New MessageBoxform
        SetDefaultValues()
        SetLabelSize(m_MessageBoxForm.lblMessage, msg)
        m_MessageBoxForm.lblMessage.Text = msg
        m_MessageBoxForm.Text = Caption

        Return ShowForm()
    End Function
    Public Shared Function Show(ByVal msg As String, ByVal Caption As String, ByVal button As MIMessageBoxButtons) As DialogResult
        'Set form content
        m_MessageBoxForm = New MessageBoxform
        SetDefaultValues()
        SetLabelSize(m_MessageBoxForm.lblMessage, msg)
        m_MessageBoxForm.lblMessage.Text = msg
        m_MessageBoxForm.Text = Caption
        m_Button = button
        Return ShowForm()
    End Function
    Public Shared Function Show(ByVal msg As String, ByVal Caption As String, ByVal button As MIMessageBoxButtons, ByVal icon As MIMessageBoxIcon) As DialogResult
        'Set form content
        m_MessageBoxForm = New MessageBoxform
        SetDefaultValues()
        SetLabelSize(m_MessageBoxForm.lblMessage, msg)
        m_MessageBoxForm.lblMessage.Text = msg
        m_MessageBoxForm.Text = Caption
        m_Button = button
        m_Icon = icon
        Return ShowForm()
    End Function

    Public Shared Function Show(ByVal msg As String, ByVal Caption As String, ByVal button As MIMessageBoxButtons, ByVal icon As MIMessageBoxIcon, ByVal HaveOwner As Boolean, ByVal LogoForm As Object) As DialogResult
        'Set form content
        m_MessageBoxForm = New MessageBoxform
        SetDefaultValues()
        bHaveOwner = HaveOwner
        pLogoForm = LogoForm
        SetLabelSize(m_MessageBoxForm.lblMessage, msg)
        m_MessageBoxForm.lblMessage.Text = msg
        m_MessageBoxForm.Text = Caption
        m_Button = button
        m_Icon = icon
        Return ShowForm()
    End Function
    Public Shared Function Show(ByVal msg As String, ByVal Caption As String, ByVal button As MIMessageBoxButtons, ByVal icon As MIMessageBoxIcon, ByVal defaultbutton As MessageBoxDefaultButtonEx) As DialogResult
        'Set form content
        m_MessageBoxForm = New MessageBoxform
        SetDefaultValues()
        SetLabelSize(m_MessageBoxForm.lblMessage, msg)
        m_MessageBoxForm.lblMessage.Text = msg
        m_MessageBoxForm.Text = Caption
        m_Button = button
        m_Icon = icon
        pDefaultButton = defaultbutton
        Return ShowForm()
    End Function
    ''' <summary>
    ''' Unlike the next overload, this one skips SetCheckBoxSize and leaves the check box size to
    ''' AutoSize.
    ''' </summary>
    Public Shared Function Show(ByVal msg As String, ByVal Caption As String, ByVal button As MIMessageBoxButtons, ByVal icon As MIMessageBoxIcon, ByVal CheckBoxText As String, ByVal CheckBoxValue As Boolean) As DialogResult
        'Set form content
        m_MessageBoxForm = New MessageBoxform
        SetDefaultValues()
        SetLabelSize(m_MessageBoxForm.lblMessage, msg)
        m_MessageBoxForm.lblMessage.Text = msg
        m_MessageBoxForm.Text = Caption
        m_Button = button
        m_Icon = icon
        m_MessageBoxForm.chbMessage.Text = CheckBoxText
        m_MessageBoxForm.chbMessage.Checked = CheckBoxValue
        m_MessageBoxForm.chbMessage.AutoSize = True
        Return ShowForm()
    End Function
    ''' <summary>
    ''' Sizes the check box explicitly, capping its text width at 500 pixels, before AutoSize is
    ''' switched on.
    ''' </summary>
    Public Shared Function Show(ByVal msg As String, ByVal Caption As String, ByVal button As MIMessageBoxButtons, ByVal icon As MIMessageBoxIcon, ByVal defaultbutton As MessageBoxDefaultButtonEx, ByVal CheckBoxText As String, ByVal CheckBoxValue As Boolean) As DialogResult
        'Set form content
        m_MessageBoxForm = New MessageBoxform
        SetDefaultValues()
        SetLabelSize(m_MessageBoxForm.lblMessage, msg)
        m_MessageBoxForm.lblMessage.Text = msg
        m_MessageBoxForm.Text = Caption
        m_Button = button
        m_Icon = icon
        pDefaultButton = defaultbutton
        SetCheckBoxSize(m_MessageBoxForm.chbMessage, CheckBoxText)
        m_MessageBoxForm.chbMessage.Text = CheckBoxText
        m_MessageBoxForm.chbMessage.Checked = CheckBoxValue
        m_MessageBoxForm.chbMessage.AutoSize = True
        Return ShowForm()
    End Function

    ''' <summary>
    ''' Puts the shared fields and the new form into a known state. The caption becomes a single
    ''' space so ShowForm keeps it; only a caller passing an empty caption gets the product name.
    ''' Each control is hidden and its Tag cleared, because PlaceButtons and ResizeForm treat a
    ''' non-empty Tag as a shown button and as its slot number.
    ''' </summary>
    Private Shared Sub SetDefaultValues()
        m_MessageBoxForm.ControlBox = False
        m_Button = MIMessageBoxButtons.OK
        pDefaultButton = MessageBoxDefaultButtonEx.Button1
        m_Icon = MIMessageBoxIcon.None

        m_MessageBoxForm.Text = " "
        m_MessageBoxForm.lblMessage.Text = ""
        m_MessageBoxForm.chbMessage.Text = ""
        m_MessageBoxForm.chbMessage.Checked = False
        m_MessageBoxForm.lblMessage.Width = 0
        m_MessageBoxForm.lblMessage.Height = 0
        bHaveOwner = False
        pLogoForm = Nothing

        For Each c As Control In m_MessageBoxForm.Controls
            c.Visible = False
            c.Tag = ""
        Next
    End Sub
    ''' <summary>
    ''' Private function to show the message form
    ''' </summary>
    Private Shared Function ShowForm() As DialogResult
        ' The layout calls run in this order because each reads what the previous one set: icon
        ' rectangle, then label position, then check box top, then button row top, then form size
        ' and button centering.
        SyncLock m_MessageBoxForm
            If m_MessageBoxForm.Text = "" Then m_MessageBoxForm.Text = Application.ProductName
            PlaceIcon()
            PlaceMessageLabel()
            PlaceCheckbox()
            PlaceButtons()
            ResizeForm()

            If IsTopMost Then
                m_MessageBoxForm.TopMost = True
                ' Flag value 3 combines the Win32 SWP_NOSIZE and SWP_NOMOVE flags, so only the
                ' z-order changes.
                NativeMethods.SetWindowPos(m_MessageBoxForm.Handle, NativeMethods.HWND_TOPMOST, 0, 0, 0, 0, 3)
            End If
            ' Blocks until the dialog closes. The result and check box state are read before
            ' Dispose, because the form cannot be used afterwards.
            m_MessageBoxForm.ShowDialog()
            m_MessageBoxForm.TopMost = False

            ShowForm = m_MessageBoxForm.FormResult
            m_IsChecked = m_MessageBoxForm.chbMessage.Checked
            m_MessageBoxForm.Dispose()
        End SyncLock
    End Function
    ''' <summary>
    ''' Private procedures only for formating the form
    ''' </summary>
    Private Shared Sub PlaceIcon()
        ' The chosen icon goes on the form's Tag; this step only reserves its 32-by-32 footprint
        ' at (12,12), or a zero-size area for None.
        m_MessageBoxForm.Tag = m_Icon

        m_IconSize.X = Offset
        m_IconSize.Y = Offset
        m_IconSize.Width = 0
        m_IconSize.Height = 0
        If m_Icon <> MIMessageBoxIcon.None Then
            m_IconSize.Width = 32
            m_IconSize.Height = 32
        End If
    End Sub
    ''' <summary>
    ''' With an icon the label starts at 12+32+12 = 56 pixels. A label shorter than the icon is
    ''' centred against it: for height 16, y = 12 + (32-16)/2 = 20.
    ''' </summary>
    Private Shared Sub PlaceMessageLabel()
        m_MessageBoxForm.lblMessage.Visible = True
        Dim x As Integer = Offset
        Dim y As Integer = Offset
        If m_IconSize.Width > 0 Then
            x = m_IconSize.Left + m_IconSize.Width + Offset
            If m_IconSize.Height > m_MessageBoxForm.lblMessage.Height Then
                y += CInt((m_IconSize.Height - m_MessageBoxForm.lblMessage.Height) / 2)
            End If
        End If
        m_MessageBoxForm.lblMessage.Left = x
        m_MessageBoxForm.lblMessage.Top = y
    End Sub
    ''' <summary>
    ''' Sizes the label for text that has not been assigned yet. The text is cut at each line feed
    ''' and at its end; each piece is measured, and a piece wider than 500 pixels is wrapped word by
    ''' word on spaces and backslashes, counting the extra lines. The label width becomes the widest
    ''' measured line, and the height is one character's height times the line count. An empty
    ''' string never enters the loop, so the height stays zero.
    ''' </summary>
    Private Shared Sub SetLabelSize(ByVal xLabel As Label, ByVal Text As String)
        Dim MeasureStrSize As New SizeF
        Dim i As Integer
        Dim TempStr As String
        Dim LastIndex As Integer
        Dim MesCount As Integer
        For i = 0 To Text.Length - 1
            If Text(i) = Char.Parse(vbLf) Or i = Text.Length - 1 Then
                If Text(i) = Char.Parse(vbLf) Then 'ако има символна линия ='\n'
                    TempStr = Text.Substring(LastIndex, i + 1 - LastIndex)
                Else
                    TempStr = Text.Substring(LastIndex, i - LastIndex + 1)
                End If
                ' The next piece begins at this line feed character.
                LastIndex = i
                MeasureStrSize = Common.GraphicsHelper.MeasureString(TempStr, xLabel.Font)
                Dim MesCount2 As Integer = 1
                If MeasureStrSize.Width > 500 Then
                    Dim Array() As String
                    ' Only wide pieces are split; the width check below then finds how many
                    ' 500-pixel lines the words need.
                    Array = TempStr.Split(New Char() {Char.Parse(" "), Char.Parse("\")})
                    Dim MesStr As String = ""
                    For j As Integer = 0 To Array.Length - 1
                        MesStr &= Array(j) & " "
                        Dim MeasureWidth As Integer = 0
                        MeasureStrSize = Common.GraphicsHelper.MeasureString(MesStr, xLabel.Font)
                        If MeasureStrSize.Width <= 500 Then
                            MeasureWidth = CInt(Math.Ceiling(MeasureStrSize.Width))
                        Else
                            ' A word that no longer fits starts a new wrapped line; its width
                            ' counts only once the next word is measured with it.
                            MesStr = Array(j) & " "
                            MesCount2 += 1
                        End If
                        If MeasureWidth > xLabel.Width Then xLabel.Width = MeasureWidth
                    Next
                Else
                    If CInt(Math.Ceiling(MeasureStrSize.Width)) > xLabel.Width Then xLabel.Width = CInt(Math.Ceiling(MeasureStrSize.Width))
                End If
                ' Example: "Hi" & vbLf & "There" gives two pieces under 500 pixels, so MesCount
                ' ends at 2.
                MesCount += MesCount2
            End If
        Next
        ' Set height
        If MesCount >= 1 Then xLabel.Height = CInt(Common.GraphicsHelper.MeasureString(Text(0), xLabel.Font).Height) * MesCount
    End Sub
    ''' <summary>
    ''' Width is the measured text width plus one, capped at 500, then 19 more pixels; height is the
    ''' text height.
    ''' </summary>
    Private Shared Sub SetCheckBoxSize(ByVal xCheckBox As CheckBox, ByVal Text As String)
        xCheckBox.Width = 0 : xCheckBox.Height = 0
        Dim MeasureStrSize As SizeF = Common.GraphicsHelper.MeasureString(Text, xCheckBox.Font)
        xCheckBox.Width = CInt(MeasureStrSize.Width) + 1
        xCheckBox.Height = CInt(MeasureStrSize.Height)
        If MeasureStrSize.Width > 500 Then xCheckBox.Width = 500
        xCheckBox.Width += 19
    End Sub
    ''' <summary>
    ''' ResizeForm later overwrites this left edge when it centres the check box. Empty text keeps
    ''' the check box hidden and zero-sized, so PlaceButtons adds no gap for it. Its top sits 6
    ''' pixels below the taller of icon and label: with an icon and a one-line label that is 12+32+6
    ''' = 50.
    ''' </summary>
    Private Shared Sub PlaceCheckbox()
        m_MessageBoxForm.chbMessage.Left = Offset
        If m_MessageBoxForm.chbMessage.Text <> "" Then
            m_MessageBoxForm.chbMessage.Visible = True
        Else
            m_MessageBoxForm.chbMessage.Width = 0
            m_MessageBoxForm.chbMessage.Height = 0
        End If
        m_MessageBoxForm.chbMessage.Top = m_IconSize.Height + m_IconSize.Top + 6
        If m_MessageBoxForm.lblMessage.Height > m_IconSize.Height Then
            m_MessageBoxForm.chbMessage.Top = m_MessageBoxForm.lblMessage.Height + m_MessageBoxForm.lblMessage.Top + 6
        End If
    End Sub
    ''' <summary>
    ''' Tags give each used button its one-based slot from the left; YesYestoAllNoNotoAll orders
    ''' them Yes, Yes to All, No, No to All. The close box is enabled only for OK, OKCancel, YesNo
    ''' and YesNoCancel.
    ''' </summary>
    Private Shared Sub PlaceButtons()
        Select Case m_Button
            Case MIMessageBoxButtons.AbortRetryIgnore
                m_MessageBoxForm.btnAbort.Tag = "1"
                m_MessageBoxForm.btnRetry.Tag = "2"
                m_MessageBoxForm.btnIgnore.Tag = "3"
                If pDefaultButton > MessageBoxDefaultButtonEx.Button3 Then pDefaultButton = MessageBoxDefaultButtonEx.Button3
            Case MIMessageBoxButtons.OKCancel
                m_MessageBoxForm.btnOK.Tag = "1"
                m_MessageBoxForm.btnCancel.Tag = "2"
                If pDefaultButton > MessageBoxDefaultButtonEx.Button2 Then pDefaultButton = MessageBoxDefaultButtonEx.Button2
                m_MessageBoxForm.ControlBox = True
            Case MIMessageBoxButtons.OK
                m_MessageBoxForm.btnOK.Tag = "1"
                If pDefaultButton > MessageBoxDefaultButtonEx.Button1 Then pDefaultButton = MessageBoxDefaultButtonEx.Button1
                m_MessageBoxForm.ControlBox = True
            Case MIMessageBoxButtons.RetryCancel
                m_MessageBoxForm.btnRetry.Tag = "1"
                m_MessageBoxForm.btnCancel.Tag = "2"
                If pDefaultButton > MessageBoxDefaultButtonEx.Button2 Then pDefaultButton = MessageBoxDefaultButtonEx.Button2
            Case MIMessageBoxButtons.YesNo
                m_MessageBoxForm.btnYes.Tag = "1"
                m_MessageBoxForm.btnNo.Tag = "2"
                If pDefaultButton > MessageBoxDefaultButtonEx.Button2 Then pDefaultButton = MessageBoxDefaultButtonEx.Button2
                m_MessageBoxForm.ControlBox = True
            Case MIMessageBoxButtons.YesNoCancel
                m_MessageBoxForm.btnYes.Tag = "1"
                m_MessageBoxForm.btnNo.Tag = "2"
                m_MessageBoxForm.btnCancel.Tag = "3"
                ' Keeps the tab order Yes, No, Cancel.
                m_MessageBoxForm.btnCancel.TabIndex = m_MessageBoxForm.btnNo.TabIndex + 1
                If pDefaultButton > MessageBoxDefaultButtonEx.Button3 Then pDefaultButton = MessageBoxDefaultButtonEx.Button3
                m_MessageBoxForm.ControlBox = True
            Case MIMessageBoxButtons.YesYestoAllNoNotoAll
                m_MessageBoxForm.btnYes.Tag = "1"
                m_MessageBoxForm.btnNo.Tag = "3"
                m_MessageBoxForm.btnYestoAll.Tag = "2"
                m_MessageBoxForm.btnNotoAll.Tag = "4"
                If pDefaultButton > MessageBoxDefaultButtonEx.Button4 Then pDefaultButton = MessageBoxDefaultButtonEx.Button4
            Case MIMessageBoxButtons.RegCancel
                m_MessageBoxForm.btnRegistration.Tag = "1"
                m_MessageBoxForm.btnCancel.Tag = "2"
                If pDefaultButton > MessageBoxDefaultButtonEx.Button2 Then pDefaultButton = MessageBoxDefaultButtonEx.Button2
        End Select
        ' Buttons sit directly under the check box, with an extra 12-pixel gap only when the check
        ' box has height.
        Dim Top As Integer
        Top = m_MessageBoxForm.chbMessage.Top + m_MessageBoxForm.chbMessage.Height
        If m_MessageBoxForm.chbMessage.Height > 0 Then Top += Offset

        ' Every button gets the row top, shown or not, so ResizeForm can read btnOK.Top even when
        ' OK is not used.
        For Each c As Control In m_MessageBoxForm.Controls
            If TypeOf c Is Button Then
                ' Only set visible if the button is used.
                If c.Tag IsNot "" Then c.Visible = True

                c.Top = Top
            End If
        Next
    End Sub
    ''' <summary>
    ''' The height adds the bottom of the button row (read from btnOK, which is on the row in every
    ''' case) to 20 DPI-scaled pixels and 18 more. The width is the widest of the label (plus 44
    ''' with an icon), the check box and the button row, plus 24.
    ''' </summary>
    Private Shared Sub ResizeForm()
        m_MessageBoxForm.Height = CInt(20 * Common.CommonModule.DpiYRatio) + m_MessageBoxForm.btnOK.Height + m_MessageBoxForm.btnOK.Top + 18
        Dim w As Integer = m_MessageBoxForm.lblMessage.Width
        ' Set width of form
        If m_IconSize.Width > 0 Then
            w += (m_IconSize.Width + Offset)
        End If
        ' if checkbox is wider than label set width to checkbox
        If w < m_MessageBoxForm.chbMessage.Width Then
            w = m_MessageBoxForm.chbMessage.Width
        End If
        ' Button row width is each shown button plus a 6-pixel gap, minus the trailing gap; two
        ' 75-pixel buttons give 156.
        Dim tw As Integer = 0
        For Each b As Control In m_MessageBoxForm.Controls
            If TypeOf b Is Button AndAlso b.Tag IsNot "" Then
                tw += (b.Width + 6)
            End If
        Next
        tw -= 6 ' no offset needed at the last button
        If tw > w Then
            m_MessageBoxForm.Width = tw
        Else
            m_MessageBoxForm.Width = w
        End If
        m_MessageBoxForm.Width += 24

        ' now center buttons
        For Each b As Control In m_MessageBoxForm.Controls
            If TypeOf b Is Button AndAlso b.Tag IsNot "" Then
                ' Slot n starts (n-1)*(6+width) after a centred start, minus one. For a 324-pixel
                ' form and two 75-pixel buttons the start is 84, so the lefts are 83 and 164. Slot
                ' spacing uses each button's own width, so the row lines up when the buttons share
                ' a width.
                b.Left = CInt((m_MessageBoxForm.Width - tw) / 2) + (CInt(b.Tag) - 1) * (6 + b.Width) - 1
            End If
        Next
        ' center checkbox
        m_MessageBoxForm.chbMessage.Left = CInt((m_MessageBoxForm.Width - m_MessageBoxForm.chbMessage.Width) / 2)
    End Sub
End Class
