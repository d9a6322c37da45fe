Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Resources

''' <summary>
''' The run-time half of MILocalizableForm: the texts that MICodeDomSerializer keeps in
''' Dictionary.&lt;language&gt;.xml, shipped inside this assembly, for the language of Culture.
''' </summary>
Public Class Dictionary

    Private Shared m_Culture As CultureInfo = New CultureInfo("bg-BG")
    Private Shared m_Resources As Hashtable

    ''' <summary>
    ''' The language of the texts. Setting it loads that language's dictionary on the next call.
    ''' </summary>
    Public Shared Property Culture() As CultureInfo
        Get
            Return m_Culture
        End Get
        Set(ByVal value As CultureInfo)
            m_Culture = value
            m_Resources = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Returns the text of the key, or the key itself when the dictionary has no such entry.
    ''' </summary>
    Public Shared Function GetResource(ByVal key As String) As String
        Dim value As Object = Resources()(key)
        If value Is Nothing Then
            Return key
        End If
        Return value.ToString()
    End Function

    ''' <summary>
    ''' Puts the dictionary's texts on the form, its controls, menus and tool tips, as the
    ''' designer does when it loads a localized form.
    ''' </summary>
    Public Shared Sub ApplyResources(ByVal frm As Form)
        MICodeDomSerializer.ReadLocalizedControlCollection(Resources(), GetToolTip(frm), frm)
    End Sub

    ''' <summary>
    ''' At run time the form is not sited: its first ToolTip is among the components that the
    ''' designer code keeps in the form's components field.
    ''' </summary>
    Private Shared Function GetToolTip(ByVal frm As Form) As ToolTip
        Dim field As FieldInfo = frm.GetType().GetField("components", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim components As IContainer = Nothing
        If field IsNot Nothing Then
            components = TryCast(field.GetValue(frm), IContainer)
        End If
        If components IsNot Nothing Then
            For Each comp As IComponent In components.Components
                If TypeOf comp Is ToolTip Then
                    Return CType(comp, ToolTip)
                End If
            Next
        End If
        Return Nothing
    End Function

    Private Shared Function Resources() As Hashtable
        If m_Resources Is Nothing Then
            Dim table As New Hashtable
            Dim name As String = String.Format(MICodeDomSerializer.resourcesFileName, m_Culture.TwoLetterISOLanguageName)
            Using stream As Stream = GetType(Dictionary).Assembly.GetManifestResourceStream(name)
                If stream IsNot Nothing Then
                    Using xr As New ResXResourceReader(stream)
                        For Each entry As DictionaryEntry In xr
                            table(entry.Key) = entry.Value
                        Next
                    End Using
                End If
            End Using
            m_Resources = table
        End If
        Return m_Resources
    End Function

End Class
