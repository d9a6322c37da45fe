Partial Class MIStatusBar
    Inherits StatusBar

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                RemoveHandler SkinManager.SkinChanged, AddressOf Me.RepaintControl
                If progressBar IsNot Nothing Then
                    progressBar.Dispose()
                    progressBar = Nothing
                End If
                If mySkinManager IsNot Nothing Then
                    mySkinManager.Dispose()
                    mySkinManager = Nothing
                End If
                If m_AlphaTimer IsNot Nothing Then
                    m_AlphaTimer.Dispose()
                    m_AlphaTimer = Nothing
                End If
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' Required method for Designer support - do not modify
    ' the contents of this method with the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        SBTimer = New Timer(components)
        'SBTimer
        Me.SBTimer.Interval = 1000
        'StatusBar
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ShowPanels = True
        Me.Size = New System.Drawing.Size(800, 39)

    End Sub

    Friend WithEvents SBTimer As System.Windows.Forms.Timer
End Class
