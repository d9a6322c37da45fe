''' <summary>
''' A plain MenuItem with the same two constructors as its base, adding only a Name property that
''' the designer serializes and that ignores assignments in design mode.
''' </summary>
Public Class MIMenuTopItem
    Inherits System.Windows.Forms.MenuItem

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
        Public Overloads Property Name() As System.String
        Get
            Return MyBase.Name
        End Get
        Set(ByVal Value As System.String)
            If Not Me.DesignMode Then
                MyBase.Name = Value
            End If
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal mnuText As String, ByVal e As System.EventHandler)
        MyBase.New(mnuText, e)
    End Sub

End Class
