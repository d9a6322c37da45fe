' A design-time designer for a task-pane frame control. It stops the frame from being resized when
' it sits directly in an MITaskPane and lets it be dropped into any parent. It also shadows the
' component's Visible and IsExpanded properties, so values set in the designer are held in this
' designer's fields instead of on the live control.
Imports Telbebex.Controls.TaskPane
Imports Microsoft.VisualBasic

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.windows.Forms.Design
Imports System.Drawing.Design
Imports System.Security.Permissions
Namespace TaskPane.Design
<SecurityPermissionAttribute(Security.Permissions.SecurityAction.Demand, Flags:=SecurityPermissionFlag.UnmanagedCode)> _
Public Class TaskFrameDesigner
    Inherits ScrollableControlDesigner


#Region "Privte Members"

    Private m_visible As Boolean
    Private m_IsExpanded As Boolean = True

#End Region

#Region "Properties"

    Private Property Visible() As Boolean
        Get
            Return m_visible
        End Get
        Set(ByVal value As Boolean)
            m_visible = value
        End Set
    End Property

    Private Property IsExpanded() As Boolean
        Get
            Return m_IsExpanded
        End Get
        Set(ByVal value As Boolean)
            m_IsExpanded = value
        End Set
    End Property
    ''' <summary>
    ''' Every sizing grip is cleared only when the parent is an MITaskPane; elsewhere the base rules
    ''' apply unchanged.
    ''' </summary>
    Public Overrides ReadOnly Property SelectionRules() As System.Windows.Forms.Design.SelectionRules
        Get
            Dim rules As System.Windows.Forms.Design.SelectionRules = MyBase.SelectionRules

            If TypeOf Me.Control.Parent Is MITaskPane Then
                rules = rules And Not System.Windows.Forms.Design.SelectionRules.AllSizeable
            End If
            Return rules
        End Get
    End Property

#End Region

    Public Sub New()
        MyBase.New()
        m_visible = True
    End Sub
    Public Overrides Function CanBeParentedTo(ByVal in_parentDesigner As System.ComponentModel.Design.IDesigner) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Each listed property the component exposes is replaced by a descriptor built on this
    ''' designer's type, so the Properties window reads and writes the private Visible and
    ''' IsExpanded above. The empty attribute array adds nothing to the attributes copied from the
    ''' original descriptor, and a name the component lacks is skipped.
    ''' </summary>
    Protected Overrides Sub PreFilterProperties(ByVal in_properties As System.Collections.IDictionary)
        Dim l_propertyArray() As String = {"Visible", "IsExpanded"}
        Dim l_attributeArray() As Attribute = New Attribute(-1) {}
        Dim i As Integer = 0
        Dim currentPropertyDescriptor As System.ComponentModel.PropertyDescriptor
        For i = 0 To l_propertyArray.Length - 1 Step 1
            currentPropertyDescriptor = CType(in_properties(l_propertyArray(i)), PropertyDescriptor)
            If currentPropertyDescriptor IsNot Nothing Then
                in_properties(l_propertyArray(i)) = TypeDescriptor.CreateProperty(GetType(TaskFrameDesigner), currentPropertyDescriptor, l_attributeArray)
            End If
        Next
    End Sub

End Class
End Namespace
