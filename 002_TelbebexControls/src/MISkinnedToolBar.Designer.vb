Imports System.ComponentModel
Partial Class MISkinnedToolBar
    Inherits MIToolBar

    Private components As IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            RemoveHandler SkinManager.SkinChanged, AddressOf RepaintControl
            components.Dispose()
        End If

        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub
End Class
