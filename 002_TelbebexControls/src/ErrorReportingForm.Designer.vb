Partial Class ErrorReportingForm
    Inherits Telbebex.Controls.MIForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ErrorReportingForm))
        Me.lblSignalType = New Telbebex.Controls.MILabel()
        Me.cbReportType = New Telbebex.Controls.MIComboBox()
        Me.lblName = New Telbebex.Controls.MILabel()
        Me.lblPhone = New Telbebex.Controls.MILabel()
        Me.lblYourEmail = New Telbebex.Controls.MILabel()
        Me.lblDescription = New Telbebex.Controls.MILabel()
        Me.tbName = New Telbebex.Controls.MITextBox(Me.components)
        Me.tbPhone = New Telbebex.Controls.MITextBox(Me.components)
        Me.tbEmail = New Telbebex.Controls.MITextBox(Me.components)
        Me.tbDescription = New Telbebex.Controls.MITextBox(Me.components)
        Me.chbAttachScreenshot = New Telbebex.Controls.MICheckBox()
        Me.chbAttachErrorLog = New Telbebex.Controls.MICheckBox()
        Me.btnSend = New Telbebex.Controls.MIButton()
        Me.btnCancel = New Telbebex.Controls.MIButton()
        Me.ReportingErr = New System.Windows.Forms.ErrorProvider(Me.components)
        CType(Me.ReportingErr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblSignalType
        '
        Me.lblSignalType.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblSignalType.Location = New System.Drawing.Point(5, 5)
        Me.lblSignalType.Name = "lblSignalType"
        Me.lblSignalType.Size = New System.Drawing.Size(95, 30)
        Me.lblSignalType.TabIndex = 0
        Me.lblSignalType.Text = "NOT TRANSLATED"
        Me.lblSignalType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbReportType
        '
        Me.cbReportType.BackColor = System.Drawing.SystemColors.Window
        Me.cbReportType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbReportType.ItemHeight = 13
        Me.cbReportType.Location = New System.Drawing.Point(100, 10)
        Me.cbReportType.Margin = New System.Windows.Forms.Padding(0)
        Me.cbReportType.Name = "cbReportType"
        Me.cbReportType.Size = New System.Drawing.Size(313, 21)
        Me.cbReportType.TabIndex = 1
        '
        'lblName
        '
        Me.lblName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblName.Location = New System.Drawing.Point(5, 40)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(95, 20)
        Me.lblName.TabIndex = 2
        Me.lblName.Text = "NOT TRANSLATED"
        '
        'lblPhone
        '
        Me.lblPhone.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblPhone.Location = New System.Drawing.Point(5, 70)
        Me.lblPhone.Name = "lblPhone"
        Me.lblPhone.Size = New System.Drawing.Size(95, 20)
        Me.lblPhone.TabIndex = 3
        Me.lblPhone.Text = "NOT TRANSLATED"
        '
        'lblYourEmail
        '
        Me.lblYourEmail.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblYourEmail.Location = New System.Drawing.Point(5, 94)
        Me.lblYourEmail.Name = "lblYourEmail"
        Me.lblYourEmail.Size = New System.Drawing.Size(95, 30)
        Me.lblYourEmail.TabIndex = 4
        Me.lblYourEmail.Text = "NOT TRANSLATED"
        Me.lblYourEmail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDescription
        '
        Me.lblDescription.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDescription.Location = New System.Drawing.Point(5, 130)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(95, 24)
        Me.lblDescription.TabIndex = 5
        Me.lblDescription.Text = "NOT TRANSLATED"
        '
        'tbName
        '
        Me.tbName.Browse_Button = Nothing
        Me.tbName.BrowseButton = False
        Me.tbName.Cue = Nothing
        Me.tbName.EnableEmpty = False
        Me.tbName.IsOperational = False
        Me.tbName.Location = New System.Drawing.Point(100, 40)
        Me.tbName.Margin = New System.Windows.Forms.Padding(0)
        Me.tbName.Name = "tbName"
        Me.tbName.NumbersOnly = False
        Me.tbName.Size = New System.Drawing.Size(313, 20)
        Me.tbName.TabIndex = 6
        '
        'tbPhone
        '
        Me.tbPhone.Browse_Button = Nothing
        Me.tbPhone.BrowseButton = False
        Me.tbPhone.Cue = Nothing
        Me.tbPhone.EnableEmpty = False
        Me.tbPhone.IsOperational = False
        Me.tbPhone.Location = New System.Drawing.Point(100, 70)
        Me.tbPhone.Margin = New System.Windows.Forms.Padding(0)
        Me.tbPhone.Name = "tbPhone"
        Me.tbPhone.NumbersOnly = False
        Me.tbPhone.Size = New System.Drawing.Size(313, 20)
        Me.tbPhone.TabIndex = 7
        '
        'tbEmail
        '
        Me.tbEmail.Browse_Button = Nothing
        Me.tbEmail.BrowseButton = False
        Me.tbEmail.Cue = Nothing
        Me.tbEmail.EnableEmpty = False
        Me.tbEmail.IsOperational = False
        Me.tbEmail.Location = New System.Drawing.Point(100, 100)
        Me.tbEmail.Margin = New System.Windows.Forms.Padding(0)
        Me.tbEmail.Name = "tbEmail"
        Me.tbEmail.NumbersOnly = False
        Me.tbEmail.Size = New System.Drawing.Size(313, 20)
        Me.tbEmail.TabIndex = 8
        '
        'tbDescription
        '
        Me.tbDescription.Browse_Button = Nothing
        Me.tbDescription.BrowseButton = False
        Me.tbDescription.Cue = Nothing
        Me.tbDescription.EnableEmpty = False
        Me.tbDescription.IsOperational = False
        Me.tbDescription.Location = New System.Drawing.Point(100, 130)
        Me.tbDescription.Margin = New System.Windows.Forms.Padding(0)
        Me.tbDescription.Multiline = True
        Me.tbDescription.Name = "tbDescription"
        Me.tbDescription.NumbersOnly = False
        Me.tbDescription.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbDescription.Size = New System.Drawing.Size(313, 170)
        Me.tbDescription.TabIndex = 9
        '
        'chbAttachScreenshot
        '
        Me.chbAttachScreenshot.AutoSize = True
        Me.chbAttachScreenshot.Checked = True
        Me.chbAttachScreenshot.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbAttachScreenshot.Location = New System.Drawing.Point(8, 303)
        Me.chbAttachScreenshot.Name = "chbAttachScreenshot"
        Me.chbAttachScreenshot.Size = New System.Drawing.Size(124, 17)
        Me.chbAttachScreenshot.TabIndex = 10
        Me.chbAttachScreenshot.Text = "NOT TRANSLATED"
        Me.chbAttachScreenshot.UseVisualStyleBackColor = True
        '
        'chbAttachErrorLog
        '
        Me.chbAttachErrorLog.AutoSize = True
        Me.chbAttachErrorLog.Location = New System.Drawing.Point(8, 326)
        Me.chbAttachErrorLog.Name = "chbAttachErrorLog"
        Me.chbAttachErrorLog.Size = New System.Drawing.Size(124, 17)
        Me.chbAttachErrorLog.TabIndex = 11
        Me.chbAttachErrorLog.Text = "NOT TRANSLATED"
        Me.chbAttachErrorLog.UseVisualStyleBackColor = True
        '
        'btnSend
        '
        Me.btnSend.CausesValidation = False
        Me.btnSend.IsComboButton = False
        Me.btnSend.Location = New System.Drawing.Point(117, 354)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(100, 23)
        Me.btnSend.TabIndex = 12
        Me.btnSend.Text = "NOT TRANSLATED"
        Me.btnSend.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.IsComboButton = False
        Me.btnCancel.Location = New System.Drawing.Point(227, 354)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 23)
        Me.btnCancel.TabIndex = 13
        Me.btnCancel.Text = "Отказ"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'ReportingErr
        '
        Me.ReportingErr.ContainerControl = Me
        Me.ReportingErr.Icon = CType(resources.GetObject("ReportingErr.Icon"), System.Drawing.Icon)
        '
        'ErrorReportingForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(429, 387)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSend)
        Me.Controls.Add(Me.chbAttachErrorLog)
        Me.Controls.Add(Me.chbAttachScreenshot)
        Me.Controls.Add(Me.tbDescription)
        Me.Controls.Add(Me.tbEmail)
        Me.Controls.Add(Me.tbPhone)
        Me.Controls.Add(Me.tbName)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.lblYourEmail)
        Me.Controls.Add(Me.lblPhone)
        Me.Controls.Add(Me.cbReportType)
        Me.Controls.Add(Me.lblSignalType)
        Me.Controls.Add(Me.lblName)
        Me.Culture = Telbebex.Resources.MILocalizableForm.SupportedCultures.Bulgarian
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ErrorReportingForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NOT TRANSLATED"
        Telbebex.Resources.Dictionary.ApplyResources(Me)
        CType(Me.ReportingErr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnCancel As Telbebex.Controls.MIButton
    Friend WithEvents btnSend As Telbebex.Controls.MIButton
    Friend WithEvents cbReportType As Telbebex.Controls.MIComboBox
    Friend WithEvents chbAttachErrorLog As Telbebex.Controls.MICheckBox
    Friend WithEvents chbAttachScreenshot As Telbebex.Controls.MICheckBox
    Friend WithEvents lblYourEmail As Telbebex.Controls.MILabel
    Friend WithEvents lblName As Telbebex.Controls.MILabel
    Friend WithEvents lblPhone As Telbebex.Controls.MILabel
    Friend WithEvents lblSignalType As Telbebex.Controls.MILabel
    Friend WithEvents lblDescription As Telbebex.Controls.MILabel
    Friend WithEvents tbName As Telbebex.Controls.MITextBox
    Friend WithEvents tbPhone As Telbebex.Controls.MITextBox
    Friend WithEvents tbEmail As Telbebex.Controls.MITextBox
    Friend WithEvents tbDescription As Telbebex.Controls.MITextBox
    Friend WithEvents ReportingErr As System.Windows.Forms.ErrorProvider
End Class
