Imports System.ComponentModel

Partial Class MIFileDialogForm
    Inherits System.Windows.Forms.Form

    Private components As IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'MIFileDialogForm
        '
        Me.ClientSize = New System.Drawing.Size(292, 40)
        Me.Name = "MIFileDialogForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)

    End Sub
End Class
