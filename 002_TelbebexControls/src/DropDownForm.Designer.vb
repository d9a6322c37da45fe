Partial Public Class DropDownForm
    Private WithEvents listBox As CheckedListBox

    Private Sub InitializeComponent()
        Me.listBox = New CheckedListBox
        Me.SuspendLayout()
        '
        'listBox
        '
        Me.listBox.BorderStyle = BorderStyle.None
        Me.listBox.Dock = DockStyle.Fill
        Me.listBox.FormattingEnabled = True
        Me.listBox.HorizontalScrollbar = True
        Me.listBox.Location = New Point(0, 0)
        Me.listBox.Margin = New Padding(0)
        Me.listBox.Name = "listBox"
        Me.listBox.Size = New Size(431, 255)
        Me.listBox.TabIndex = 0
        '
        'DropDown
        '
        Me.AutoScaleMode = AutoScaleMode.None
        Me.BackColor = SystemColors.Menu
        Me.ClientSize = New Size(431, 267)
        Me.ControlBox = False
        Me.Controls.Add(Me.listBox)
        Me.ForeColor = SystemColors.ControlText
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.Name = "DropDown"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.Manual
        Me.ResumeLayout(False)

    End Sub

End Class
