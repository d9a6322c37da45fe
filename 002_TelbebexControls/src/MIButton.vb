Imports System.ComponentModel

''' <summary>
''' The skinned button of the dialogs: an MITouchButton used with its caption alone. A combo
''' button shows the drop-down arrow even when it has no ContextMenuStrip.
''' </summary>
<ToolboxBitmap(GetType(Button))> _
Public Class MIButton
    Inherits MITouchButton

    Private m_IsComboButton As Boolean

    <DefaultValue(False)> _
    Public Property IsComboButton() As Boolean
        Get
            Return m_IsComboButton
        End Get
        Set(ByVal value As Boolean)
            m_IsComboButton = value
            Me.Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If m_IsComboButton AndAlso ContextMenuStrip Is Nothing Then
            DrawDropDownSymbol(e)
        End If
    End Sub
End Class
