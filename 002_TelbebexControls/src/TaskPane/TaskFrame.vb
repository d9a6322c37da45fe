' Extends Panel through a partial class whose design-time behaviour comes from TaskFrameDesigner;
' this part holds only private Boolean flags.
Imports System.ComponentModel.Design
Imports System.Design
Imports System.Windows.Forms.Design

Namespace TaskPane
<System.ComponentModel.Designer(GetType(Design.TaskFrameDesigner))> _
Partial Public Class TaskFrame
    Inherits Panel

#Region "ComponentModel"
    ''' <summary>
    ''' Four of these five flags start True; only frLocation starts False.
    ''' </summary>
    Private frmProperties As Boolean = True
    Private frApperance As Boolean = True
    Private frBehavior As Boolean = True
    Private frTitle As Boolean = True
    Private frLocation As Boolean = False
#End Region
End Class
End Namespace
