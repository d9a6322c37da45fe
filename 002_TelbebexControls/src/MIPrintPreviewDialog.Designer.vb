Partial Class MIPrintPreviewDialog

#Region " Component Designer generated code "

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'MIPrintPreviewDialog
        '
        Me.ClientSize = New System.Drawing.Size(400, 300)
        Me.Name = "MIPrintPreviewDialog"
        Me.Text = ""
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
