Partial Class MITextBox
    Inherits System.Windows.Forms.TextBox

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Clean the resources.
    ''' </summary>
    ''' <param name="disposing">True to release managed resources as well.</param>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (Not (components) Is Nothing) Then
            RemoveHandler SkinManager.SkinChanged, AddressOf RepaintControl
            If btnBrowse IsNot Nothing Then btnBrowse.Dispose()
            If MySkin IsNot Nothing Then
                MySkin.Dispose()
                MySkin = Nothing
            End If
            If originalFont IsNot Nothing Then originalFont.Dispose()

            If cueBannerFont IsNot Nothing Then cueBannerFont.Dispose()

            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class
