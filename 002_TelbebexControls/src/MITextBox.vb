' A TextBox that follows SkinManager colors and adds numeric-only input, select-all on click or
' focus, an optional "..." browse button, and an italic cue banner shown while the box is empty.
' Skin colors are applied at construction and again on each SkinChanged event through
' RepaintControl. SelectAllText carries state from OnMouseEnter to OnMouseDown.
' isInternalFontChange stops OnFontChanged from rebuilding the fonts while OnTextChanged and
' UpdateCue swap between originalFont and cueBannerFont. When IsOperational is set, ProcessCmdKey
' and WndProc take over caret keys, turn Enter into a move to the next control, and swallow a set
' of Shift/Control combinations.
#Region "   Imports   "

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Runtime.InteropServices
Imports Telbebex.Common

#End Region

<Description("Telbebex TextBox"), ToolboxBitmap(GetType(TextBox))> _
Public Class MITextBox : Inherits TextBox

    ''' <summary>
    ''' Runs this class's own parameterless constructor first, then registers the box with the
    ''' container so it is disposed with it.
    ''' </summary>
    Public Sub New(ByVal Container As IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub
    ''' <summary>
    ''' Skin colors are set only when skinning is on; otherwise the TextBox defaults stay until the
    ''' first SkinChanged event.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        If SkinManager.ApplySkin Then
            Me.BackColor = SkinManager.TextBoxBackColor
            Me.ForeColor = SkinManager.TextBoxForeColor
        End If
        AddHandler SkinManager.SkinChanged, AddressOf RepaintControl
    End Sub
    'Handles the control  adjustements from the Appearance Manager.
    Private Sub RepaintControl(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If SkinManager.ApplySkin = True Then
            Me.BackColor = SkinManager.TextBoxBackColor
            Me.ForeColor = SkinManager.TextBoxForeColor
        Else
            Me.BackColor = Color.White
            Me.ForeColor = Color.Black
        End If
        Me.Invalidate()
    End Sub

#Region "   Declarations  "

    ''' <summary>
    ''' Set by OnMouseEnter and used by OnMouseDown; True means the next click selects the whole
    ''' text because the box was not focused when the pointer arrived.
    ''' </summary>
    Private SelectAllText As Boolean = True
    Private m_NumbersOnly As Boolean = False
    Private m_EnableEmpty As Boolean = False
    Private m_BrowseButton As Boolean
    Private inBrowseClick As Boolean
    Private WithEvents btnBrowse As MIButton
    Private MySkin As New SkinManager(Me)
    ''' <summary>
    ''' Switches on the custom key handling in ProcessCmdKey and the Tab key-up rewrite in WndProc;
    ''' when False both defer to the base class.
    ''' </summary>
    Private m_IsOperational As Boolean = False
    Private Class NativeMethods

        Public Sub New()
        End Sub
        Private Const ECM_FIRST As UInteger = &H1500UI
        ''' <summary>
        ''' Sent by UpdateCue with wParam 1, which keeps the cue visible even while the box has
        ''' focus.
        ''' </summary>
        Friend Const EM_SETCUEBANNER As UInteger = ECM_FIRST + 1UI

        <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Friend Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wp As IntPtr, ByVal lp As String) As IntPtr

        End Function


    End Class

    Private WM_KEYUP As Integer = &H101

    ''' <summary>
    ''' Raised from ProcessCmdKey with the full key data, modifiers included, and only in
    ''' operational mode.
    ''' </summary>
    Public Event KeyPressed(ByVal Key As Keys)


#End Region
    ''' <summary>
    ''' While a cue is set, an empty box shows the italic cue font and a non-empty one the original
    ''' font; the flag keeps OnFontChanged from rebuilding both fonts from the italic one.
    ''' </summary>
    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        isInternalFontChange = True

        If Not m_Cue Is Nothing Then
            If Me.TextLength = 0 Then
                Me.Font = cueBannerFont
            Else
                Me.Font = Me.originalFont
            End If
        End If

        isInternalFontChange = False

        Cursor.Current = Cursors.Arrow
        MyBase.OnTextChanged(e)
    End Sub


    ''' <summary>
    ''' A click into an unfocused box selects all, while a click in a box that already has focus
    ''' places the caret normally.
    ''' </summary>
    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        If Me.Focused = True Then
            SelectAllText = False
        Else : SelectAllText = True
        End If
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The base comes first: under Mono its MouseDown handling places the caret, which would
        ' undo the selection.
        MyBase.OnMouseDown(e)
        If SelectAllText = True Then
            Me.SelectAll()
            ' Reset after one use so later clicks during the same hover place the caret.
            SelectAllText = False
        End If
    End Sub

    ''' <summary>
    ''' Focus by Tab or code also selects everything, so typing replaces the text.
    ''' </summary>
    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        MyBase.OnGotFocus(e)
        Me.SelectAll()
    End Sub

    Private Sub SelectionTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyClass.KeyPress
        ' Outside digits, '.', '-' and control characters, a key is swallowed. Example: with "12"
        ' and the caret at the end, '-' is rejected because the text is not fully selected; with
        ' "12" fully selected, '-' passes and replaces it. A second '.' is rejected even when the
        ' existing one is selected.
        If (m_NumbersOnly) Then
            e.Handled = (e.KeyChar <> ".") AndAlso (Char.IsDigit(e.KeyChar) = False) AndAlso (e.KeyChar <> Chr(8)) AndAlso (e.KeyChar <> "-") AndAlso (Char.IsControl(e.KeyChar) = False)
            If SelectionLength <> Text.Length AndAlso (Text.Length > 0 And e.KeyChar = "-") Then e.Handled = True
            If e.KeyChar = "." And Text.IndexOf(".") > -1 Then
                e.Handled = True
            End If
        End If

        ' Enter is swallowed in single-line boxes so no carriage return reaches the base box.
        If e.KeyChar = Chr(Keys.Enter) And Me.Multiline = False Then
            e.Handled = True
        End If

    End Sub


    Private Sub SelectionTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyClass.Validating
        If m_NumbersOnly = True Then
            Try
                Text.Trim()
                ' And binds tighter than Or, so EnableEmpty only spares the empty case: a lone "."
                ' or "-" always becomes "0".
                If (Text = "") And (m_EnableEmpty = False) Or (Text = ".") Or (Text = "-") Then
                    Text = "0"
                End If
            Catch ex As Exception
                ' The error is reported without setting e.Cancel, so focus still leaves the box.
                ErrorReport.ShowError(ex, "MITextBox.Validating ", "")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' With BrowseButton on and a parent present, any earlier button is disposed and a fresh "..."
    ''' button is built inside the box; otherwise a button already in Controls is removed.
    ''' </summary>
    Protected Overrides Sub OnCreateControl()
        If m_BrowseButton = True AndAlso IsNothing(Parent) = False Then
            Controls.Remove(btnBrowse)
            If btnBrowse IsNot Nothing Then
                btnBrowse.Dispose()
                btnBrowse = Nothing
            End If

            If Not Contains(btnBrowse) Then
                btnBrowse = New MIButton
                Controls.Add(btnBrowse)
                btnBrowse.Name = "btnBrowse"
                btnBrowse.Anchor = AnchorStyles.Right Or AnchorStyles.Top
                ' The width fits "..." in the button font plus its horizontal margins, and the
                ' height is 4 pixels less than the box so the button sits inside the border.
                btnBrowse.Size = New Size(CInt(GraphicsHelper.MeasureString("...", btnBrowse.Font).Width) + btnBrowse.Margin.Horizontal, Me.Height - 4)
                btnBrowse.Cursor = Cursors.Default
                btnBrowse.FlatStyle = FlatStyle.System
                If SkinManager.ApplySkin Then btnBrowse.FlatStyle = FlatStyle.Standard
                ' Right-to-left layout puts the button at the left edge; otherwise it sits at the
                ' right with a DPI-scaled gap. Example: box 200, button 30, ratio 1.25 gives x =
                ' 200 - 30 - CInt(3.75) = 166.
                btnBrowse.Location = If(Me.RightToLeft = RightToLeft.Yes, New Point(0, 0), New Point(Me.Width - btnBrowse.Width - CInt(3 * DpiXRatio), 0))
                btnBrowse.BackColor = Color.Transparent
                ' Keeping the button out of the tab order stops Tab and Enter navigation from
                ' landing on it.
                btnBrowse.TabStop = False
                btnBrowse.Text = "..."
            End If
        ElseIf Contains(btnBrowse) Then
            Controls.Remove(btnBrowse)
        End If
    End Sub
    Private Sub MITextBox_ParentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyClass.ParentChanged
    End Sub
    ''' <summary>
    ''' Uses the same formula as OnCreateControl, so the position can be recomputed after the width
    ''' or RightToLeft changes.
    ''' </summary>
    Public Sub SetBrowseButtonLocation()
        If Not IsNothing(btnBrowse) Then
            btnBrowse.Location = If(Me.RightToLeft = RightToLeft.Yes, New Point(0, 0), New Point(Me.Width - btnBrowse.Width - CInt(3 * DpiXRatio), 0))

        End If
    End Sub
    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click
        ' inBrowseClick marks a button click in progress, so the button's GotFocus hands focus
        ' back to the box.
        inBrowseClick = True
        Me.Focus()
        ' The box gets F4 as if typed there: its KeyDown handlers run (SendKeys would deliver
        ' F4 as the letter S under Mono).
        Me.OnKeyDown(New KeyEventArgs(Keys.F4))
        inBrowseClick = False
    End Sub

    ''' <summary>
    ''' Focus the button takes during a click goes straight back to the box, and the flag is
    ''' cleared.
    ''' </summary>
    Private Sub btnBrowse_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.GotFocus
        If inBrowseClick = True Then
            Me.Focus()
            inBrowseClick = False
        End If
    End Sub

    ''' <summary>
    ''' True only while the Enter branch's SendWait runs, so the sent Tab is not reported through
    ''' KeyPressed a second time.
    ''' </summary>
    Private sendKeysStopper As Boolean
    ''' <summary>
    ''' True marks a key as consumed so the base box never sees it; Case Else returns False without
    ''' the base call.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If m_IsOperational Then
            If Not sendKeysStopper Then RaiseEvent KeyPressed(keyData)
            Select Case keyData
                Case Keys.Left
                    ' Left collapses any selection to one position before its start. Example:
                    ' "abc" fully selected has start 0, so it falls through and returns False.
                    If Me.SelectionStart > 0 Then Me.SelectionStart = Me.SelectionStart - 1 : Me.SelectionLength = 0 : Return True
                    If (Me.SelectionLength = Text.Length) And (Me.SelectionStart > 0) Then Me.SelectionStart = Me.SelectionStart - 1 : Me.SelectionLength = 0 : Return True
                Case Keys.Right
                    ' Right moves to one past the selection start and collapses it. Example: "abc"
                    ' with "b" selected (start 1) puts the caret at 2; full selection or a caret
                    ' at the end falls through.
                    If (Me.SelectionLength <> Text.Length) AndAlso (Me.SelectionStart < Text.Length) Then Me.SelectionStart = Me.SelectionStart + 1 : Me.SelectionLength = 0 : Return True
                Case Keys.Home
                    Me.SelectionStart = 0 : Me.SelectionLength = 0 : Return True
                ' F2 acts like End: caret after the last character, nothing selected.
                Case Keys.End, Keys.F2
                    Me.SelectionStart = Text.Length : Me.SelectionLength = 0 : Return True
                Case Keys.Enter
                    ' Under Mono a sent Tab moves no focus, so the next control in tab order is
                    ' selected as the Tab would.
                    If Telbebex.Controls.NativeMethods.OnMono Then FindForm().SelectNextControl(Me, True, True, True, True) : Return True
                    ' The sent Tab comes back through this method, and the stopper keeps it from
                    ' being reported.
                    sendKeysStopper = True
                    SendKeys.SendWait("{TAB}") : sendKeysStopper = False : Return True 'Handles Case for Tab for SelectionTextBox
                ' These Shift and Control combinations, Ctrl+A among them, are consumed and do
                ' nothing.
                Case keys.Shift
                    Return True
                Case keys.Shift Or keys.Control
                    Return True
                Case keys.A Or keys.Control
                    Return True
                Case keys.MButton Or keys.Space Or keys.Control
                    Return True
                Case keys.LButton Or keys.RButton Or keys.Space Or keys.Control
                    Return True
                Case keys.RButton Or keys.MButton Or keys.Space Or keys.Shift
                    Return True
                Case keys.Back Or keys.Space Or keys.Shift
                    Return True
                Case keys.LButton Or keys.Space Or keys.Shift
                    Return True
                Case keys.RButton Or keys.Space Or keys.Shift
                    Return True
                Case keys.MButton Or keys.Space Or keys.Shift
                    Return True
                Case keys.LButton Or keys.RButton Or keys.Space Or keys.Shift
                    Return True
                Case keys.LButton Or keys.Space Or keys.Shift Or keys.Control
                    Return True
                Case keys.RButton Or keys.Space Or keys.Shift Or keys.Control
                    Return True
                Case keys.MButton Or keys.Space Or keys.Shift Or keys.Control
                    Return True
                Case keys.LButton Or keys.RButton Or keys.Space Or keys.Shift Or keys.Control
                    Return True
                Case keys.RButton Or keys.MButton Or keys.Space Or keys.Shift Or keys.Control
                    Return True
                Case keys.Back Or keys.Space Or keys.Shift Or keys.Control
                    Return True
                Case Else : Return False
            End Select
        Else
            Return MyBase.ProcessCmdKey(msg, keyData)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Keeps the debugger from stepping into this frequently called message handler.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Protected Overrides Sub WndProc(ByRef m As Message)

        Try
            If m_IsOperational Then
                ' In operational mode a key-up carrying the Tab key code reaches the base with a
                ' zero key code instead. Exceptions are reported rather than escaping the message
                ' loop.
                If ((m.WParam.ToInt32() = Keys.Tab) AndAlso (m.Msg = WM_KEYUP)) Then
                    m.WParam = New IntPtr(0)
                End If
            End If
            MyBase.WndProc(m)
        Catch ex As Exception
            ErrorReport.ShowError(ex, "MITextBox.WndProc", "")
        End Try
    End Sub

#Region "Cue banner"

    Private isInternalFontChange As Boolean
    Private originalFont As Font
    Private cueBannerFont As Font

    ''' <summary>
    ''' Nothing means no cue, and then every font swap in this class is skipped.
    ''' </summary>
    Private m_Cue As String
    ''' <summary>
    ''' Gets or sets the text that will be displayed as the cue banner.
    ''' </summary>
    <Localizable(True)> _
    <DefaultValue(GetType(String), Nothing)> _
    <Category("Appearance")> _
    <Description("Cue banner for the control.")> _
    Public Property Cue() As String
        Get
            Return m_Cue
        End Get
        Set(ByVal value As String)
            ' Applies at once if the handle exists; otherwise OnHandleCreated applies it.
            m_Cue = value
            UpdateCue()
        End Set
    End Property

    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        If Not isInternalFontChange Then

            If Not m_Cue Is Nothing Then
                ' originalFont keeps its earlier style rather than taking the current style, which
                ' may be the italic cue style.
                originalFont = New Font(Me.Font, If(originalFont Is Nothing, Font.Style, originalFont.Style))
                cueBannerFont = New Font(Me.Font, FontStyle.Italic)
            End If
        End If
        MyBase.OnFontChanged(e)
    End Sub


    ''' <summary>
    ''' Both fonts are built from the font at handle creation whether or not a cue is set, so later
    ''' cue swaps find them ready.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        originalFont = New Font(Me.Font, Me.Font.Style)
        cueBannerFont = New Font(Me.Font, FontStyle.Italic)
        UpdateCue()
    End Sub


    Private Sub UpdateCue()
        ' Needs a handle for SendMessage and does nothing while Cue is Nothing.
        If Me.IsHandleCreated AndAlso Not m_Cue Is Nothing Then
            isInternalFontChange = True

            If Me.TextLength = 0 Then
                Me.Font = cueBannerFont
            Else
                Me.Font = Me.originalFont
            End If

            isInternalFontChange = False
            NativeMethods.SendMessage(Me.Handle, NativeMethods.EM_SETCUEBANNER, CType(1, IntPtr), m_Cue)
        End If
    End Sub

#End Region

    Public Property IsOperational() As Boolean
        Get
            Return m_IsOperational
        End Get
        Set(ByVal value As Boolean)
            m_IsOperational = value
        End Set
    End Property

    ''' <summary>
    ''' The button is built or removed in OnCreateControl, so this value must be set before the
    ''' control is created.
    ''' </summary>
    Public Property BrowseButton() As Boolean
        Get
            Return m_BrowseButton
        End Get
        Set(ByVal value As Boolean)
            m_BrowseButton = value
            MITextBox_ParentChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property NumbersOnly() As Boolean
        Get
            Return m_NumbersOnly
        End Get
        Set(ByVal value As Boolean)
            m_NumbersOnly = value
        End Set
    End Property

    Public Property EnableEmpty() As Boolean
        Get
            Return m_EnableEmpty
        End Get
        Set(ByVal value As Boolean)
            m_EnableEmpty = value
        End Set
    End Property

    ''' <summary>
    ''' Replacing the button here does not add it to Controls.
    ''' </summary>
    Public Property Browse_Button() As MIButton
        Get
            Return btnBrowse
        End Get
        Set(ByVal value As MIButton)
            btnBrowse = value
        End Set
    End Property


End Class
