' A designer for MIProgressBar. After the base filtering, it removes the image, text, flat-style,
' drop and context-menu properties from the property grid, so only settings the control uses are
' shown.
Imports Telbebex.Common
Imports System.Windows.Forms.Design
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class MIProgressBarDesigner

    Inherits ControlDesigner

    Protected Overrides Sub PostFilterProperties(ByVal Properties As IDictionary)
        Properties.Remove("AllowDrop")
        Properties.Remove("BackgroundImage")
        Properties.Remove("ContextMenu")
        Properties.Remove("FlatStyle")
        Properties.Remove("Image")
        Properties.Remove("ImageAlign")
        Properties.Remove("ImageIndex")
        Properties.Remove("ImageList")
        Properties.Remove("Text")
        Properties.Remove("TextAlign")

    End Sub

End Class
