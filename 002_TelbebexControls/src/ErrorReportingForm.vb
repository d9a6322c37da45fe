Imports System.IO
Imports System.ComponentModel
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports Telbebex.Common
Imports Telbebex.Common.Models
Imports Telbebex.Resources

''' <summary>
''' Dialog that collects contact data and a description and posts them as an ErrorReportingError to
''' the ClubTelbebex server. Name, phone and e-mail are kept between sessions; the description is
''' not.
''' </summary>
Public Class ErrorReportingForm : Inherits MIForm

#Region "Fields"

    ''' <summary>
    ''' User active in system
    ''' </summary>
    Private m_activeUserName As String = String.Empty

    ''' <summary>
    ''' Error that need to be delivered to ClubTelbebex server
    ''' </summary>
    Private m_errorMessage As New ErrorReportingError

    ''' <summary>
    ''' Unhandled exception that need to be delivered to ClubTelbebex server
    ''' </summary>
    Private m_exception As Exception

    ''' <summary>
    ''' Screenshot, taken when the form is loaded
    ''' </summary>
    Private m_screenshot As New MemoryStream

    ''' <summary>
    ''' XML file with the state of controls
    ''' </summary>
    Private m_stateFileName As String = "ErrorReportingForm_XML.dat"

    ''' <summary>
    ''' Control state persistence object
    ''' </summary>
    Private m_statePersistency As New ElementStatePersistency

    ''' <summary>
    ''' Default text box color
    ''' </summary>
    Private m_defaultTextBoxColor As Color = New Color

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Creates a new instance of the <see cref="ErrorReportingForm" /> class.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


    ''' <summary>
    ''' Creates a new instance of the <see cref="ErrorReportingForm" /> class.
    ''' </summary>
    ''' <param name="Ex"><see cref="Exception" /></param>
    Public Sub New(ByVal Ex As Exception)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_exception = Ex

    End Sub


    ''' <summary>
    ''' Creates a new instance of the <see cref="ErrorReportingForm" /> class.
    ''' </summary>
    ''' <param name="activeUserName">User active in system</param>
    Public Sub New(ByVal activeUserName As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_activeUserName = activeUserName

    End Sub

#End Region

#Region "Button Handlers"

    ''' <summary>
    ''' Event handler for click on cancel button.
    ''' </summary>
    ''' <param name="sender">The sender object.</param>
    ''' <param name="e">An <see cref="EventArgs" /> that contains the event data.</param>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Event handler for click on send button.
    ''' </summary>
    ''' <param name="sender">The sender object.</param>
    ''' <param name="e">An <see cref="EventArgs" /> that contains the event data.</param>
    Private Sub btnSend_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSend.Click

        With m_errorMessage
            .Name = tbName.Text.Trim()
            .Phone = tbPhone.Text.Trim()
            .Email = tbEmail.Text.Trim()
            .Description = tbDescription.Text.Trim()
            ' A culture name such as "bg-BG".
            .Culture = Thread.CurrentThread.CurrentUICulture.Name
            .ProductId = 1

            If chbAttachScreenshot.Checked Then
                ' ToArray returns the whole PNG buffer regardless of the stream position.
                .Screenshot = m_screenshot.ToArray
            End If
        End With

        If chbAttachErrorLog.Checked Then
            AttachErrorLog()
        End If

        ' SendMessage handles its own errors, so the form closes even when sending fails and the
        ' report is then lost.
        SendMessage()

        tbDescription.Text = String.Empty

        ' Closing raises FormClosing, which saves name, phone and e-mail.
        Me.Close()

    End Sub

#End Region

#Region "Form Handlers"

    ''' <summary>
    ''' Performed when form is activated in order to set cursor.
    ''' </summary>
    ''' <param name="sender">The sender object.</param>
    ''' <param name="e">An <see cref="EventArgs" /> that contains the event data.</param>
    Private Sub ErrorReportingForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' This runs on every activation and clears any busy state left by the caller.
        CommonModule.Busy(False)

    End Sub

    ''' <summary>
    ''' Actions at form loading
    ''' </summary>
    ''' <param name="sender">The sender object.</param>
    ''' <param name="e">An <see cref="EventArgs" /> that contains the event data.</param>
    Private Sub ErrorReportingForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        Try

            ' Load runs before the form is first shown, so the image holds the desktop without
            ' this dialog.
            TakeScreenshot()

            m_defaultTextBoxColor = tbName.BackColor

            cbReportType.Items.Clear()

            Dim errComboItem As New ComboItem

            errComboItem.Name = Dictionary.GetResource("str" + web.telbebex.net.ErrorType.Proposal.ToString())
            errComboItem.Value = web.telbebex.net.ErrorType.Proposal

            cbReportType.Items.Clear()
            cbReportType.Items.Add(errComboItem)
            cbReportType.DisplayMember = "Name"
            cbReportType.ValueMember = "Value"

            ' Proposal is the only type offered, so the choice is fixed at index 0.
            cbReportType.Enabled = False
            cbReportType.SelectedIndex = 0

            ' This must follow the item setup, because it checks the stored index against the item
            ' count.
            LoadControlsState()

            ' For a crash, the generated details replace any description and the error log is
            ' always offered.
            If m_exception IsNot Nothing Then
                InitializeReportMessage()
                tbDescription.Text = m_errorMessage.Description
                chbAttachErrorLog.Checked = True
            End If

            ' A field that stays empty raises no TextChanged event. These calls make sure the
            ' error icons and btnSend reflect the initial values.
            TextBox_TextChanged(tbName, e)
            TextBox_TextChanged(tbEmail, e)
            TextBox_TextChanged(tbDescription, e)

            ReportingErr.SetIconAlignment(tbName, ErrorIconAlignment.TopRight)
            ReportingErr.SetIconAlignment(tbEmail, ErrorIconAlignment.TopRight)
            ReportingErr.SetIconAlignment(tbDescription, ErrorIconAlignment.TopRight)

        Catch ex As Exception
            MIMessageBox.Show(Dictionary.GetResource("strErrorSendingErrorReport"), _
                                Dictionary.GetResource("strAttention"), _
                                MIMessageBox.MIMessageBoxButtons.OK, _
                                MIMessageBox.MIMessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Actions before form closing.
    ''' </summary>
    ''' <param name="sender">The sender object.</param>
    ''' <param name="e">An <see cref="FormClosingEventArgs" /> that contains the event data.</param>
    Private Sub ErrorReportingForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        SaveControlsState()

    End Sub

#End Region

#Region "TextBox Handlers"

    ''' <summary>
    ''' EventHandler for TextChanged event
    ''' </summary>
    ''' <param name="sender">The sender object.</param>
    ''' <param name="e">An <see cref="EventArgs" /> that contains the event data.</param>
    Private Sub TextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbName.TextChanged, _
                                                                                          tbEmail.TextChanged, _
                                                                                          tbDescription.TextChanged

        ' The handler is only wired to MITextBox controls, so the cast holds; any other sender
        ' would throw InvalidCastException.
        Dim tb As TextBox = DirectCast(sender, TextBox)

        Dim valid As Boolean

        ' Name, e-mail and description are mandatory; phone is optional.
        valid = Not CommonModule.IsNullOrWhiteSpace(tbName.Text) AndAlso _
                Not CommonModule.IsNullOrWhiteSpace(tbEmail.Text) AndAlso _
                Not CommonModule.IsNullOrWhiteSpace(tbDescription.Text)

        ' Only the sender's error icon is updated here; the other fields keep theirs.
        ReportingErr.SetError(tb, If(CommonModule.IsNullOrWhiteSpace(tb.Text), _
                                    Dictionary.GetResource("strMandatoryField"), _
                                    String.Empty))

        ' MailAddress throws FormatException for a malformed address. The check is skipped while
        ' the sender or the e-mail is blank, since valid is already False then.
        If Not CommonModule.IsNullOrWhiteSpace(tb.Text) AndAlso _
            Not CommonModule.IsNullOrWhiteSpace(tbEmail.Text) Then

            Try
                ' create a mail address object
                Dim m As New System.Net.Mail.MailAddress(tbEmail.Text)
            Catch ex As FormatException
                valid = False
                ReportingErr.SetError(tbEmail, Dictionary.GetResource("strInvalidEmail"))
            End Try

        End If

        btnSend.Enabled = valid

    End Sub

    ''' <summary>
    ''' EventHandler for Enter event
    ''' Removes the accept button while the description is edited, so that Enter adds a new line
    ''' </summary>
    ''' <param name="sender">The sender object.</param>
    ''' <param name="e">An <see cref="EventArgs" /> that contains the event data.</param>
    Private Sub tbDescription_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles tbDescription.Enter
        Me.AcceptButton = Nothing
    End Sub

    ''' <summary>
    ''' EventHandler for Leave event
    ''' Restores btnSend as the accept button on Leave of the textbox
    ''' </summary>
    ''' <param name="sender">The sender object.</param>
    ''' <param name="e">An <see cref="EventArgs" /> that contains the event data.</param>
    Private Sub tbDescription_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles tbDescription.Leave
        Me.AcceptButton = btnSend
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Gets the info for mailing
    ''' </summary>
    Private Sub InitializeReportMessage()

        ' This requires m_exception to be set; it is only called when it is.
        Dim sb As New StringBuilder

        With sb
            .AppendLine("EXCEPTION INFORMATION:")

            .AppendFormat("BUILD VERSION: {0}", Assembly.GetEntryAssembly.GetName.Version.ToString())
            .AppendLine()

            .AppendFormat("OS VERSION: {0}", Environment.OSVersion)
            .AppendLine()

            ' This is the module that declares the exception's type, not where it was thrown. For
            ' an InvalidOperationException it is mscorlib.dll.
            .AppendFormat("Module name: {0}", m_exception.GetType().Module.Name)
            .AppendLine()

            .AppendFormat("Exception: {0}", m_exception.Message)
            .AppendLine()

            .AppendFormat("Call stack: {0}", m_exception.StackTrace)
            .AppendLine()

            If m_exception.InnerException IsNot Nothing Then
                ' This is the last entry, so no line break follows.
                .AppendFormat("Inner exception: {0}", m_exception.InnerException.ToString())
            End If
        End With

        m_errorMessage.Description = sb.ToString

    End Sub

    ''' <summary>
    ''' Attaches the content of the error log (if it exists) in the application data folder to the error message.
    ''' </summary>
    Private Sub AttachErrorLog()

        Dim logPath As String = Path.Combine(CommonModule.GetApplicationDataPath(), "Error.Log")

        ' Read failures are ignored; the report is then sent without a log.
        Try
            ' Check if exists error log
            If File.Exists(logPath) Then
                m_errorMessage.ErrorLog = File.ReadAllText(logPath)
            End If

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Take screenshot of entire desktop screen
    ''' </summary>
    ''' <remarks>
    ''' Saves the screenshot as bin array
    ''' </remarks>
    Private Sub TakeScreenshot()

        ' Only the primary screen is captured. At 1920x1080 and 32 bpp, the raw bitmap takes
        ' 1920*1080*4 = 8,294,400 bytes before PNG compression.
        Dim screenshot As New Bitmap(Screen.PrimaryScreen.Bounds.Width, _
                                     Screen.PrimaryScreen.Bounds.Height, _
                                     Imaging.PixelFormat.Format32bppRgb)

        Dim area As Graphics = Graphics.FromImage(screenshot)
        area.CopyFromScreen(0, 0, 0, 0, Screen.PrimaryScreen.Bounds.Size, CopyPixelOperation.SourceCopy)

        screenshot.Save(m_screenshot, Imaging.ImageFormat.Png)

    End Sub

    ''' <summary>
    ''' Saves the state of controls
    ''' </summary>
    Private Sub SaveControlsState()

        ' The description is not saved; only the form properties and contact fields are.
        With m_statePersistency
            .WriteTypeProperties("ErrorReportingForm", Me)
            .WriteState("tbName", "Text", Me.tbName.Text.Trim())
            .WriteState("tbPhone", "Text", Me.tbPhone.Text.Trim())
            .WriteState("tbEmail", "Text", Me.tbEmail.Text.Trim())
            .Save(m_stateFileName)
        End With

    End Sub

    ''' <summary>
    ''' Loads the state of controls
    ''' </summary>
    Private Sub LoadControlsState()
        Dim reportTypeSelectedIndex As Integer

        ' The size is restored after the properties are read, so a stored size never resizes the
        ' fixed-border form.
        Dim formSize As Size = Me.Size
        m_statePersistency.Load(m_stateFileName)
        m_statePersistency.ReadTypeProperties("ErrorReportingForm", Me)
        Me.Size = formSize

        ' The default is the Proposal value, used as an index. A stored index beyond the item
        ' count falls back to 0.
        reportTypeSelectedIndex = CType(m_statePersistency.ReadState("cbReportType", "SelectedIndex", web.telbebex.net.ErrorType.Proposal), Integer)
        If cbReportType.Items.Count > reportTypeSelectedIndex Then
            cbReportType.SelectedIndex = CType(m_statePersistency.ReadState("cbReportType", "SelectedIndex", web.telbebex.net.ErrorType.Proposal), Integer)
        Else
            cbReportType.SelectedIndex = 0
        End If
        tbName.Text = CType(m_statePersistency.ReadState("tbName", "Text", Me.m_activeUserName), String)
        tbPhone.Text = CType(m_statePersistency.ReadState("tbPhone", "Text", String.Empty), String)
        tbEmail.Text = CType(m_statePersistency.ReadState("tbEmail", "Text", String.Empty), String)

        If CommonModule.IsNullOrWhiteSpace(Me.tbName.Text) Then
            ' The fallback order is the saved name, then the active user, then the strServiceUser
            ' resource.
            Me.tbName.Text = If(CommonModule.IsNullOrWhiteSpace(m_activeUserName), Dictionary.GetResource("strServiceUser"), m_activeUserName)
        End If

    End Sub

    ''' <summary>
    ''' Sends created error message to ClubTelbebex
    ''' </summary>
    Private Sub SendMessage()

        Try

            ' Using disposes the client even when Send throws.
            Using client As New ClubTelbebexClient()
                client.RequestType = ClubTelbebexClient.TEndPoints.ErrorReporting
                ' The request body is the report serialized as UTF-8 XML.
                client.PostByteArray = Encoding.UTF8.GetBytes(XMLSerializeUTF8(Of ErrorReportingError)(m_errorMessage))
                client.Send("", False)
            End Using

        Catch ex As Exception

            MIMessageBox.Show(Dictionary.GetResource("strErrorSendingErrorReport"), _
                                Dictionary.GetResource("strAttention"), _
                                MIMessageBox.MIMessageBoxButtons.OK, _
                                MIMessageBox.MIMessageBoxIcon.Information)

        End Try

    End Sub

#End Region

End Class
