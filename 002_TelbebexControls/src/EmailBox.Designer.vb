<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class EmailBox
    Inherits MIForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents lblEmail As Telbebex.Controls.MILabel
    Friend WithEvents tbEmail As Telbebex.Controls.MITextBox
    Friend WithEvents lblFileFormat As Telbebex.Controls.MILabel
    Friend WithEvents cbFileFormat As Telbebex.Controls.MIComboBox
    Friend WithEvents chbSpecialOffer As Telbebex.Controls.MICheckBox
    Friend WithEvents btnOK As Telbebex.Controls.MIButton
    Friend WithEvents btnCancel As Telbebex.Controls.MIButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblEmail = New Telbebex.Controls.MILabel()
        Me.tbEmail = New Telbebex.Controls.MITextBox(Me.components)
        Me.lblFileFormat = New Telbebex.Controls.MILabel()
        Me.cbFileFormat = New Telbebex.Controls.MIComboBox()
        Me.chbSpecialOffer = New Telbebex.Controls.MICheckBox()
        Me.btnOK = New Telbebex.Controls.MIButton()
        Me.btnCancel = New Telbebex.Controls.MIButton()
        Me.SuspendLayout()
        '
        'lblEmail
        '
        Me.lblEmail.Location = New System.Drawing.Point(8, 12)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(110, 20)
        Me.lblEmail.TabIndex = 0
        Me.lblEmail.Text = "NOT TRANSLATED"
        '
        'tbEmail
        '
        Me.tbEmail.Location = New System.Drawing.Point(120, 10)
        Me.tbEmail.Name = "tbEmail"
        Me.tbEmail.Size = New System.Drawing.Size(230, 20)
        Me.tbEmail.TabIndex = 1
        '
        'lblFileFormat
        '
        Me.lblFileFormat.Location = New System.Drawing.Point(8, 42)
        Me.lblFileFormat.Name = "lblFileFormat"
        Me.lblFileFormat.Size = New System.Drawing.Size(110, 20)
        Me.lblFileFormat.TabIndex = 2
        Me.lblFileFormat.Text = "NOT TRANSLATED"
        '
        'cbFileFormat
        '
        Me.cbFileFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFileFormat.Items.AddRange(New Object() {"PDF (*.pdf)", "Excel Workbook (*.xls)"})
        Me.cbFileFormat.Location = New System.Drawing.Point(120, 40)
        Me.cbFileFormat.Name = "cbFileFormat"
        Me.cbFileFormat.Size = New System.Drawing.Size(230, 21)
        Me.cbFileFormat.TabIndex = 3
        '
        'chbSpecialOffer
        '
        Me.chbSpecialOffer.AutoSize = True
        Me.chbSpecialOffer.Location = New System.Drawing.Point(120, 70)
        Me.chbSpecialOffer.Name = "chbSpecialOffer"
        Me.chbSpecialOffer.TabIndex = 4
        Me.chbSpecialOffer.Text = "NOT TRANSLATED"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Enabled = False
        Me.btnOK.IsComboButton = False
        Me.btnOK.Location = New System.Drawing.Point(144, 102)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(100, 23)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "NOT TRANSLATED"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.IsComboButton = False
        Me.btnCancel.Location = New System.Drawing.Point(250, 102)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 23)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "NOT TRANSLATED"
        '
        'EmailBox
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(360, 135)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.chbSpecialOffer)
        Me.Controls.Add(Me.cbFileFormat)
        Me.Controls.Add(Me.lblFileFormat)
        Me.Controls.Add(Me.tbEmail)
        Me.Controls.Add(Me.lblEmail)
        Me.Culture = Telbebex.Resources.MILocalizableForm.SupportedCultures.Bulgarian
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EmailBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NOT TRANSLATED"
        Telbebex.Resources.Dictionary.ApplyResources(Me)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
