Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Collections.Generic

''' <summary>
''' State persistency.
''' </summary>
Public Class ElementStatePersistency
	''' <summary>
	''' The state.
	''' </summary>
	Private _state As State

	''' <summary>
	''' Element dictionary.
	''' </summary>
	Private ReadOnly _elementDictionary As New Dictionary(Of String, Element)()

	''' <summary>
	''' The file path used in Load() and Save() methods.
	''' </summary>
	Private stateFilePath As String

	''' <summary>
	''' Shared by all instances, so changing it redirects every later Load and Save to another
	''' subfolder.
	''' </summary>
	Private Shared _folderIndex As String = "1"

	Public Shared Property FolderIndex() As String
		Get
			Return _folderIndex
		End Get
		Set(ByVal value As String)
			_folderIndex = value
		End Set
	End Property

	''' <summary>
	''' Loads the state file with the specified name.
	''' </summary>
	''' <param name="stateFile">
	''' The name of the state file.
	''' </param>
	Public Sub Load(ByVal stateFile As String)
		' Any failure here, such as a missing, empty or malformed file, is swallowed and
		' leaves the empty state created below.
		Try

			' Resolves to CommonApplicationData\Telbebex\Warehouse
			' Pro\Serialization\<FolderIndex>, for example "...\Serialization\1".
			Dim fullFolderPath As String = Path.Combine(Path.Combine(GetApplicationDataPath(), "Serialization"), FolderIndex)

			If Not Directory.Exists(fullFolderPath) Then
				Directory.CreateDirectory(fullFolderPath)
			End If

			' Assigned before opening the file so that a failed read still leaves a usable
			' empty state rather than Nothing.
			_state = New State()

			Using stateFileStream As Stream = File.Open(Path.Combine(fullFolderPath, stateFile), FileMode.OpenOrCreate, FileAccess.Read, FileShare.Read)
				Dim serializer As New XmlSerializer(GetType(State))
				_state = CType(serializer.Deserialize(stateFileStream), State)
			End Using
		Catch
		End Try

		' Runs outside the Try, so duplicate uids in the file throw here. The dictionary is
		' not cleared first, so a second Load without a Save in between re-adds existing uids
		' and throws.
		InitDictionary()
	End Sub

	''' <summary>
	''' Saves the state file with the specified name.
	''' </summary>
	''' <param name="stateFile">
	''' The name of the state file.
	''' </param>
	Public Sub Save(ByVal stateFile As String)
		' Unlike Load, errors here are not caught and reach the caller.
		Dim fullFolderPath As String = Path.Combine(Path.Combine(GetApplicationDataPath(), "Serialization"), FolderIndex)

		If Not Directory.Exists(fullFolderPath) Then
			Directory.CreateDirectory(fullFolderPath)
		End If

		' FileMode.Create truncates any existing file, so the whole state is rewritten each
		' time.
		Using stateFileStream As Stream = File.Open(Path.Combine(fullFolderPath, stateFile), FileMode.Create, FileAccess.Write, FileShare.None)
			Dim serializer As New XmlSerializer(GetType(State))

			Dim namespaces As New XmlSerializerNamespaces()
			' An empty prefix and namespace keep the default xsi and xsd declarations out of
			' the root element.
			namespaces.Add(String.Empty, String.Empty)

			serializer.Serialize(stateFileStream, _state, namespaces)
		End Using

		' After saving, the state is discarded. Load must be called again before any Write
		' call, since the Write methods add to _state.Elements.
		_elementDictionary.Clear()
		_state = Nothing
	End Sub

	''' <summary>
	''' Writes the state for a specified element state.
	''' </summary>
	''' <param name="uid">
	''' The UID.
	''' </param>
	''' <param name="propName">
	''' Property name.
	''' </param>
	''' <param name="value">
	''' The value.
	''' </param>
	Public Sub WriteState(ByVal uid As String, ByVal propName As String, ByVal value As Object)
		' Requires a prior Load. The value is stored as text and later returned as that text,
		' not as the original type.
		If Not _elementDictionary.ContainsKey(uid) Then
			Dim element As New Element()
			element.UId = uid

			Dim prop As New [Property]()
			prop.Name = propName
			prop.Value = CStr(value)

			element.Properties.Add(prop)
			_state.Elements.Add(element)
			_elementDictionary.Add(element.UId, element)
		Else
			Dim element As Element = _elementDictionary(uid)

			If Not Contains(element, propName) Then
				Dim prop As New [Property]()
				prop.Name = propName
				prop.Value = CStr(value)

				element.Properties.Add(prop)
			Else
				Dim prop As [Property] = GetProperty(element, propName)
				prop.Value = CStr(value)
			End If
		End If
	End Sub

	''' <summary>
	''' Only Form instances get properties. Any other object still gets an empty element on
	''' first call, and an existing element is left unchanged.
	''' </summary>
	Public Sub WriteTypeProperties(ByVal uid As String, ByVal objInstance As Object)

		If Not _elementDictionary.ContainsKey(uid) Then
			Dim element As New Element()
			element.UId = uid

			If TypeOf objInstance Is Form Then
				Dim form As Form = DirectCast(objInstance, Form)
				Dim prop As New [Property]()
				prop.Name = "Width"
				prop.Value = CStr(form.Width)
				element.Properties.Add(prop)

				prop = New [Property]()
				prop.Name = "Height"
				prop.Value = CStr(form.Height)
				element.Properties.Add(prop)

				prop = New [Property]()
				prop.Name = "Left"
				prop.Value = CStr(form.Left)
				element.Properties.Add(prop)

				prop = New [Property]()
				prop.Name = "Top"
				prop.Value = CStr(form.Top)
				element.Properties.Add(prop)

				prop = New [Property]()
				prop.Name = "WindowState"
				' CStr on an enum gives its number, so Maximized is stored as "2".
				prop.Value = CStr(form.WindowState)
				element.Properties.Add(prop)
			End If

			_state.Elements.Add(element)
			_elementDictionary.Add(element.UId, element)
		Else
			Dim element As Element = _elementDictionary(uid)
			If TypeOf objInstance Is Form Then
				Dim form As Form = DirectCast(objInstance, Form)
				Dim existingProp As [Property]

				' These names must match the ones ReadTypeProperties looks up.
				If Not Contains(element, "Width") Then
					Dim prop As New [Property]()
					prop.Name = "Width"
					prop.Value = CStr(form.Width)
					element.Properties.Add(prop)
				Else
					existingProp = GetProperty(element, "Width")
					existingProp.Value = CStr(form.Width)
				End If

				If Not Contains(element, "Height") Then
					Dim prop As New [Property]()
					prop.Name = "Height"
					prop.Value = CStr(form.Height)
					element.Properties.Add(prop)
				Else
					existingProp = GetProperty(element, "Height")
					existingProp.Value = CStr(form.Height)
				End If

				If Not Contains(element, "Left") Then
					Dim prop As New [Property]()
					prop.Name = "Left"
					prop.Value = CStr(form.Left)
					element.Properties.Add(prop)
				Else
					existingProp = GetProperty(element, "Left")
					existingProp.Value = CStr(form.Left)
				End If

				If Not Contains(element, "Top") Then
					Dim prop As New [Property]()
					prop.Name = "Top"
					prop.Value = CStr(form.Top)
					element.Properties.Add(prop)
				Else
					existingProp = GetProperty(element, "Top")
					existingProp.Value = CStr(form.Top)
				End If

				If Not Contains(element, "WindowState") Then
					Dim prop As New [Property]()
					prop.Name = "WindowState"
					prop.Value = CStr(form.WindowState)
					element.Properties.Add(prop)
				Else
					existingProp = GetProperty(element, "WindowState")
					existingProp.Value = CStr(form.WindowState)
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' Reads the state for a specified element state.
	''' </summary>
	''' <param name="uid">
	''' The UID.
	''' </param>
	''' <param name="propName">
	''' Property name.
	''' </param>
	''' <param name="defaultValue">
	''' The default value.
	''' </param>
	''' <returns>
	''' The value of the property with the specified name.
	''' </returns>
	Public Function ReadState(ByVal uid As String, ByVal propName As String, ByVal defaultValue As Object) As Object
		' Returns the stored string when found and the caller's default otherwise, so callers
		' must convert the result themselves.
		If _elementDictionary.ContainsKey(uid) Then
			Dim element As Element = _elementDictionary(uid)
			Return GetValue(element, propName, defaultValue)
		Else
			Return defaultValue
		End If
	End Function

       Public Sub ReadTypeProperties(ByVal uid As String, ByRef objInstance As Object)
           If _elementDictionary.ContainsKey(uid) Then
               Dim element As Element = _elementDictionary(uid)
               If TypeOf objInstance Is Form Then
                   Dim form As Form = CType(objInstance, Form)
                   ' Window state is applied before the bounds, so size and position below are
                   ' set on a window already in that state.
                   form.WindowState = CType(GetValue(element, "WindowState", form.WindowState), FormWindowState)
                   form.Width = CInt(GetValue(element, "Width", form.Width))
                   form.Height = CInt(GetValue(element, "Height", form.Height))
                   form.Left = CInt(GetValue(element, "Left", form.Left))
                   form.Top = CInt(GetValue(element, "Top", form.Top))

                   Dim PrimaryScreen = Screen.PrimaryScreen

                   ' Negative coordinates are pulled to the screen edge.
                   If form.Location.X < 0 Then form.Location = New Point(0, form.Location.Y)
                   If form.Location.Y < 0 Then form.Location = New Point(form.Location.X, 0)

                   ' Only the primary screen is checked, so a position on another monitor beyond
                   ' its width is moved back onto it. With width 1920, Left 1500 and Width 800
                   ' give Left 1120.
                   If form.Location.X + form.Width > PrimaryScreen.Bounds.Width Then
                       ' The form is shrunk first when wider than the screen, so the new Left
                       ' never goes below zero.
                       If PrimaryScreen.Bounds.Width < form.Width Then form.Width = PrimaryScreen.Bounds.Width

                       form.Location = New Point(PrimaryScreen.Bounds.Width - form.Width, form.Location.Y)
                   End If

                   If form.Location.Y + form.Height > PrimaryScreen.Bounds.Height Then
                       If PrimaryScreen.Bounds.Height < form.Height Then form.Height = PrimaryScreen.Bounds.Height
                       form.Location = New Point(form.Location.X, PrimaryScreen.Bounds.Height - form.Height)
                   End If
               End If
           End If
       End Sub
#Region "AutoGeneratedImplementations"
	''' <summary>
	''' Initializes the element dictionary.
	''' </summary>
	Private Sub InitDictionary()
		For Each element As Element In _state.Elements
			_elementDictionary.Add(element.UId, element)
		Next element
	End Sub

	''' <summary>
	''' Determines whether an element contains a specified property.
	''' </summary>
	''' <param name="element">
	''' The element.
	''' </param>
	''' <param name="propertyName">
	''' The name of the property.
	''' </param>
	''' <returns>
	''' true if element contains the specified property; false, otherwise.
	''' </returns>
	Private Shared Function Contains(ByVal element As Element, ByVal propertyName As String) As Boolean
		' Returns on the first match, so if a name repeats in a loaded file only its first
		' entry is used.
		For Each prop As [Property] In element.Properties
			If prop.Name = propertyName Then
				Return True
			End If
		Next prop

		Return False
	End Function

	''' <summary>
	''' Gets the property with the specified property name of an element.
	''' </summary>
	''' <param name="element">
	''' The element.
	''' </param>
	''' <param name="propertyName">
	''' The property name.
	''' </param>
	''' <returns>
	''' The property object for a specified property name.
	''' </returns>
	Private Shared Function GetProperty(ByVal element As Element, ByVal propertyName As String) As [Property]
		For Each prop As [Property] In element.Properties
			If prop.Name = propertyName Then
				Return prop
			End If
		Next prop

		Return Nothing
	End Function

	''' <summary>
	''' Gets the value of the property with the specified name.
	''' </summary>
	''' <param name="element">
	''' The element.
	''' </param>
	''' <param name="propertyName">
	''' The name of the property.
	''' </param>
	''' <param name="defaultValue">
	''' The default value.
	''' </param>
	''' <returns>
	''' The value of the property with the specified name.
	''' </returns>
	Private Shared Function GetValue(ByVal element As Element, ByVal propertyName As String, ByVal defaultValue As Object) As Object
		' Returns the stored string as is, with no conversion to the default's type.
		For Each prop As [Property] In element.Properties
			If prop.Name = propertyName Then
				Return prop.Value
			End If
		Next prop

		Return defaultValue
	End Function
#End Region

	Private Function GetApplicationDataPath() As String
		' Under the all-users data folder, so every user on the machine shares the same files.
		Dim fullPath As String = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), "Telbebex\Warehouse Pro")
		If Not Directory.Exists(fullPath) Then
			Directory.CreateDirectory(fullPath)
		End If

		Return fullPath
	End Function
End Class

''' <summary>
''' The state class.
''' </summary>
<XmlRoot("state")> _
Public Class State
	''' <summary>
	''' List of elements.
	''' </summary>
	<XmlElement("element")> _
	Public ReadOnly Elements As New List(Of Element)()
End Class

''' <summary>
''' The element.
''' </summary>
<XmlType("element")> _
Public Class Element
	''' <summary>
	''' The element UID
	''' </summary>
	<XmlAttribute("uid")> _
	Public UId As String

	''' <summary>
	''' List of properties.
	''' </summary>
	<XmlElement("property")> _
	Public ReadOnly Properties As New List(Of [Property])()
End Class

''' <summary>
''' The property.
''' </summary>
<XmlType("property")> _
Public Class [Property]
	''' <summary>
	''' The name of the property.
	''' </summary>
	<XmlAttribute("name")> _
	Public Name As String

	''' <summary>
	''' The value of the property.
	''' </summary>
	<XmlAttribute("value")> _
	Public Value As String
End Class
