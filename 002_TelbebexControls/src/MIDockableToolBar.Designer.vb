<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MIDockableToolBar
    Inherits Telbebex.Controls.MIDockingControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MIDockableToolBar))
        Me.ilToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'ilToolbar
        '
        Me.ilToolbar.ImageStream = CType(resources.GetObject("ilToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilToolbar.TransparentColor = System.Drawing.Color.Transparent
        '
        'MIDockableToolBar
        '
        Me.Controls.SetChildIndex(Me.DockingContainer, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ilToolbar As System.Windows.Forms.ImageList
End Class
