Partial Class MIServerDialog
    Inherits MIForm

#Region " Windows Form Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MIServerDialog))
        Me.btnCancel = New Telbebex.Controls.MIButton
        Me.btnOK = New Telbebex.Controls.MIButton
        Me.tbDatabaseName = New Telbebex.Controls.MITextBox(Me.components)
        Me.lblDatabaseName = New Telbebex.Controls.MILabel
        Me.lbDatabases = New System.Windows.Forms.ListBox
        Me.lblDatabases = New Telbebex.Controls.MILabel
        Me.chbShowAll = New Telbebex.Controls.MICheckBox
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCancel.IsComboButton = False
        Me.btnCancel.Location = New System.Drawing.Point(295, 36)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Отказ"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnOK.IsComboButton = False
        Me.btnOK.Location = New System.Drawing.Point(295, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "ОК"
        '
        'tbDatabaseName
        '
        Me.tbDatabaseName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tbDatabaseName.BrowseButton = False
        Me.tbDatabaseName.EnableEmpty = False
        Me.tbDatabaseName.IsOperational = False
        Me.tbDatabaseName.Location = New System.Drawing.Point(8, 26)
        Me.tbDatabaseName.Name = "tbDatabaseName"
        Me.tbDatabaseName.NumbersOnly = False
        Me.tbDatabaseName.Size = New System.Drawing.Size(280, 20)
        Me.tbDatabaseName.TabIndex = 0
        '
        'lblDatabaseName
        '
        Me.lblDatabaseName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDatabaseName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDatabaseName.Location = New System.Drawing.Point(8, 8)
        Me.lblDatabaseName.Name = "lblDatabaseName"
        Me.lblDatabaseName.Size = New System.Drawing.Size(280, 16)
        Me.lblDatabaseName.TabIndex = 8
        Me.lblDatabaseName.Text = "Име на базата данни:"
        '
        'lbDatabases
        '
        Me.lbDatabases.Location = New System.Drawing.Point(8, 80)
        Me.lbDatabases.Name = "lbDatabases"
        Me.lbDatabases.Size = New System.Drawing.Size(280, 186)
        Me.lbDatabases.Sorted = True
        Me.lbDatabases.TabIndex = 1
        '
        'lblDatabases
        '
        Me.lblDatabases.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDatabases.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDatabases.Location = New System.Drawing.Point(8, 50)
        Me.lblDatabases.Name = "lblDatabases"
        Me.lblDatabases.Size = New System.Drawing.Size(280, 26)
        Me.lblDatabases.TabIndex = 0
        Me.lblDatabases.Text = "Налични бази данни на "
        Me.lblDatabases.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'chbShowAll
        '
        Me.chbShowAll.Location = New System.Drawing.Point(8, 270)
        Me.chbShowAll.Name = "chbShowAll"
        Me.chbShowAll.Size = New System.Drawing.Size(100, 20)
        Me.chbShowAll.TabIndex = 9
        Me.chbShowAll.Text = "всички"
        '
        'MIServerDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(379, 294)
        Me.Controls.Add(Me.lblDatabases)
        Me.Controls.Add(Me.lbDatabases)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.tbDatabaseName)
        Me.Controls.Add(Me.lblDatabaseName)
        Me.Controls.Add(Me.chbShowAll)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MIServerDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Отваряне на база данни"
        Telbebex.Resources.Dictionary.ApplyResources(Me)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnCancel As MIButton
    Friend WithEvents btnOK As MIButton
    Friend WithEvents tbDatabaseName As MITextBox
    Friend WithEvents lblDatabaseName As MILabel
    Friend WithEvents lbDatabases As System.Windows.Forms.ListBox
    Friend WithEvents lblDatabases As MILabel
    Friend WithEvents chbShowAll As MICheckBox

#End Region

End Class
