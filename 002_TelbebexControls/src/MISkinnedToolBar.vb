' Applies the current skin's colours and background image to the toolbar, once at construction and
' again on every SkinChanged event, falling back to system colours when skinning is off.
Imports System.Drawing
Public Class MISkinnedToolBar
#Region "Ctors"
    Public Sub New()
        MyBase.New()

        'ToolBarBackground bitmap is set as BackgroundImage for all toolbars 
        'that are on the form
        InitializeComponent()

        ' Called directly so the skin applies before any SkinChanged event; its arguments go
        ' unused.
        RepaintControl(New Object(), EventArgs.Empty)
        AddHandler SkinManager.SkinChanged, AddressOf RepaintControl
    End Sub
#End Region '#Region "Ctors"

#Region "Event Handlers"
    Private Sub RepaintControl(ByVal sender As Object, ByVal e As EventArgs)
        If SkinManager.ApplySkin Then
            Me.HighlightBorderColor = SkinManager.ToolBarFrameHighlightColor
            Me.GradientBorderFromColor = SkinManager.ToolBarHighlightFromColor
            Me.GradientBorderToColor = SkinManager.ToolBarHighlightToColor
            Me.ForeColor = SkinManager.EnabledColor

            Me.BackgroundImage = SkinManager.ToolBarBackground
        Else
            ' Unlike the skinned branch, this also resets the separator, selected-button border
            ' and back colours.
            Me.HighlightBorderColor = SystemColors.ControlDark
            Me.GradientBorderFromColor = SystemColors.ControlLight
            Me.GradientBorderToColor = SystemColors.ControlLightLight
            Me.SeparatorColor = SystemColors.ControlDark
            selectedButtonBorderColor = Color.Black

            Me.BackColor = SystemColors.Control
            Me.BackgroundImage = Nothing
        End If
        ' Outside the branch, so the arrow stays black either way.
        dropDownArrowColor = Color.Black
    End Sub
#End Region '#Region "Event Handlers"
End Class
