' Keeps a form's user-visible texts in per-language resource files and writes a runtime call into
' the designer-generated code so the form applies them. At design time the form's Culture property
' selects a language. MICodeDomSerializer then reads "Dictionary.<two-letter ISO code>.xml" from
' the solution folder when the form is loaded and writes it when the form is saved. The recursive
' Read/Write walkers give each key one format: "<control name>.Text" for texts and "<form
' name>.<control name>.ToolTip" for tooltips. XMLStore merges new values into an existing resx
' file. The converters turn property-grid strings into enum values, sizes and points.
Imports System.CodeDom
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Globalization
Imports System.Resources

Imports System.IO

Imports EnvDTE
Imports System.Xml

''' <summary>
''' Makes the Windows Forms designer use MICodeDomSerializer instead of the plain form serializer
''' when it reads and writes this form's generated code.
''' </summary>
<System.ComponentModel.Design.Serialization.DesignerSerializer(GetType(MICodeDomSerializer), GetType(CodeDomSerializer))> _
Public Class MILocalizableForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each value is passed to the CultureInfo(Integer) constructor as a culture identifier, and
    ''' only its two-letter ISO language name is used. For example German = &amp;H7 gives "de", so
    ''' the file is "Dictionary.de.xml". None means the form is not localized.
    ''' </summary>
    Public Enum SupportedCultures
        None = 0
        Albanian = &H1C 'https://www.microsoft.com/resources/msdn/goglobal/default.mspx
        Bulgarian = &H2 'bg-BG
        English = 9 'en-UK
        German = &H7 'de-DE
        Greek = &H8 'el-GR
        Romanian = &H18 'ro-RO
        Russian = &H19 'ru-RU
        Serbian = &H81A 'sr-CS
        Turkish = &H1F 'tr-TR
        EnglishUS = &H409
        Armenian = 43 '0x2B-Armenian
        Georgian = 55
        Spanish = 10 'es(10)
    End Enum

    ''' <summary>
    ''' Holds the culture whose texts are currently on the design surface. It gets the previous
    ''' Culture when the property is changed interactively, and the incoming value while the
    ''' designer is loading. Serialize writes the current control texts into this culture's file.
    ''' </summary>
    Public SaveCulture As SupportedCultures

    ''' <summary>
    ''' Assigned only in CreateHandle when the form is sited, and cast to CodeDomDesignerLoader by
    ''' the Culture setter.
    ''' </summary>
    Dim _designerLoader As IDesignerLoaderService
    Dim _designerSerializer As IDesignerSerializationManager
    Dim _designerCodeDomSerializer As CodeDomSerializer

    ''' <summary>
    ''' The custom converter shows each culture under its display name in the property grid.
    ''' RefreshProperties.All makes the grid re-read every property after a change.
    ''' </summary>
    <Category("Localization Properties"), _
            DefaultValue(SupportedCultures.None), _
            DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
            Browsable(True), _
            Description("Determines if localizable resources will be generated for this object in selected language"), _
            TypeConverter(GetType(SupportedCulturesConverter)), _
            RefreshProperties(RefreshProperties.All Or RefreshProperties.Repaint)> _
    Public Property Culture() As SupportedCultures
        Get
            Return _culture
        End Get
        Set(ByVal Value As SupportedCultures)
            ' Sited means the form is open in a designer. At run time the value is simply recorded
            ' in both fields.
            If Me.Site IsNot Nothing Then
                ' When the user changes the value interactively, the designer is asked to reload.
                ' SaveCulture keeps the old culture so the next save goes to the language being
                ' left. During loading, the value comes from the generated code and becomes the
                ' saved culture too.
                If Not CType(_designerLoader, CodeDomDesignerLoader).Loading Then
                    _designerLoader.Reload()
                    SaveCulture = _culture
                Else
                    'Zatova li ne go zapazva....
                    SaveCulture = Value
                End If
            Else
                SaveCulture = Value
            End If
            _culture = Value
        End Set
    End Property
    Private _culture As SupportedCultures

    ''' <summary>
    ''' The directory of the open solution file. It is set only in CreateHandle at design time, so
    ''' it stays Nothing when the form runs outside a designer.
    ''' </summary>
    Public ReadOnly Property ResourcePath() As String
        Get
            Return _resourcePath
        End Get
    End Property
    Private _resourcePath As String

    ''' <summary>
    ''' Shows each SupportedCultures member in the property grid by a fixed display name and maps a
    ''' chosen name back to the member. Every enum member has an entry, and a member added without
    ''' one makes ConvertTo fail with a missing dictionary key.
    ''' </summary>
    Public Class SupportedCulturesConverter
        Inherits EnumConverter
        Dim _enumType As Type
        Dim _enumValues As Dictionary(Of SupportedCultures, String)

        Public Sub New(ByVal enumType As Type)
            MyBase.New(enumType)
            _enumType = enumType

            If _enumValues Is Nothing Then
                _enumValues = New Dictionary(Of SupportedCultures, String)
                _enumValues.Add(SupportedCultures.None, "Не се локализира")
                _enumValues.Add(SupportedCultures.Albanian, "Албански")
                _enumValues.Add(SupportedCultures.Bulgarian, "Български")
                _enumValues.Add(SupportedCultures.English, "Английски")
                _enumValues.Add(SupportedCultures.German, "Немски")
                _enumValues.Add(SupportedCultures.Greek, "Гръцки")
                _enumValues.Add(SupportedCultures.Romanian, "Румънски")
                _enumValues.Add(SupportedCultures.Russian, "Руски")
                _enumValues.Add(SupportedCultures.Serbian, "Сръбски")
                _enumValues.Add(SupportedCultures.Turkish, "Турски")

                _enumValues.Add(SupportedCultures.EnglishUS, "Американски")
                _enumValues.Add(SupportedCultures.Armenian, "Арменски")
                _enumValues.Add(SupportedCultures.Georgian, "Грузински")

                _enumValues.Add(SupportedCultures.Spanish, "Испански")
            End If
        End Sub

        ''' <summary>
        ''' Reverse lookup by display name. A string that matches no entry yields Nothing instead of
        ''' falling back to the base enum parsing. Non-string sources use the base EnumConverter.
        ''' </summary>
        Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal src As Object) As Object
            If TypeOf src Is String Then
                ' The ContainsValue check and the loop both scan the dictionary, and the loop
                ' returns the first member whose name is equal.
                If _enumValues.ContainsValue(CStr(src)) Then
                    For Each kvp As KeyValuePair(Of SupportedCultures, String) In _enumValues
                        If kvp.Value = CStr(src) Then
                            Return kvp.Key
                        End If
                    Next
                End If
                Return Nothing
            Else
                Return MyBase.ConvertFrom(context, culture, src)
            End If
        End Function
        Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal src As Object, ByVal destinationType As System.Type) As Object
            ' Only the enum-to-string direction is customized. Other destination types use the
            ' base EnumConverter.
            If Object.ReferenceEquals(destinationType, GetType(String)) AndAlso TypeOf src Is SupportedCultures Then
                Return _enumValues(CType(src, SupportedCultures))
            End If
            Return MyBase.ConvertTo(context, culture, src, destinationType)
        End Function
    End Class

    '******************************************************************************
    Public Sub New()
        ' The config file is read once per form instance, during construction.
        isRightToLeftEnabled = GetRightToLeft()
    End Sub

    ''' <summary>
    ''' The designer services are available only after the form is sited, so they are fetched when
    ''' the handle is created, which happens after siting in a designer.
    ''' </summary>
    Protected Overrides Sub CreateHandle()
        MyBase.CreateHandle()
        Dim dte As _DTE
        If Me.Site IsNot Nothing Then
            Dim itrs As ITypeResolutionService = CType(Me.Site.GetService(GetType(ITypeResolutionService)), ITypeResolutionService)
            _designerLoader = CType(Me.Site.GetService(GetType(IDesignerLoaderService)), IDesignerLoaderService)
            dte = CType(Me.Site.GetService(GetType(_DTE)), _DTE)
            ' Resource files are kept beside the solution file, so every form in the solution
            ' shares the same Dictionary.<lang>.xml files.
            _resourcePath = Path.GetDirectoryName(dte.Solution.FullName)
        End If
    End Sub
    ''' <summary>
    ''' Starts as True, and the constructor overwrites it with the result of GetRightToLeft.
    ''' </summary>
    Private isRightToLeftEnabled As Boolean = True
    ''' <summary>
    ''' Reads the RightToLeft appSettings entry from a shared App.config under the common
    ''' application-data folder. It returns True only when the value is exactly "True", a
    ''' case-sensitive comparison. A missing file, a missing entry and any exception all give True.
    ''' A missing entry is also added to the file.
    ''' </summary>
    Private Function GetRightToLeft() As Boolean
        Const rightToLeft = "RightToLeft"
        Const rightToLeftValue = "True"

        Dim configRightToLeft As String
        Dim strDB_CommonAppConfig, strPathtoConfig As String
        ' The common application-data folder is machine-wide, so the setting is shared by all
        ' users of the machine.
        strDB_CommonAppConfig = _
            System.IO.Path.Combine(Environment.GetFolderPath( _
            Environment.SpecialFolder.CommonApplicationData), _
            "Telbebex\Warehouse Pro")
        strPathtoConfig = System.IO.Path.Combine(strDB_CommonAppConfig, "App.config")

        Try
            If File.Exists(strPathtoConfig) Then
                Dim doc As New XmlDocument()
                ' With no resolver, loading the file does not fetch external resources such as
                ' referenced DTDs.
                doc.XmlResolver = Nothing
                doc.Load(strPathtoConfig)
                Dim ndNode As XmlElement
                Dim nodes As XmlNode

                ' XPath for the appSettings "add" element whose key attribute is RightToLeft. For
                ' example <add key="RightToLeft" value="False"/> makes the function return False.
                ndNode = CType(doc.DocumentElement.SelectSingleNode( _
                    "/configuration/appSettings/add[@key='" + rightToLeft + "']"), XmlElement)
                If ( _
                Not (ndNode Is Nothing)) Then
                    'if the node holds the right-to-left setting,
                    'obtain it
                    configRightToLeft = _
                        ndNode.Attributes.GetNamedItem("value").Value
                Else
                    'else the setting is missing, so create
                    'a child node and add it 
                    'to the "appSettings" section.
                    ndNode = doc.CreateElement("add")
                    ' The new element gets only a key attribute, so the saved file records the key
                    ' without a value.
                    ndNode.SetAttribute("key", rightToLeft)

                    'Now add the node to the document
                    nodes = doc.DocumentElement.SelectSingleNode( _
                        "/configuration/appSettings")
                    ' The appSettings section is created under /configuration when it is missing,
                    ' so the entry can be appended. This assumes the root element is
                    ' configuration.
                    If ( _
                    Not (nodes Is Nothing)) Then
                        'the node "appSettings" exists so simply
                        'append the "add key" node in it
                        nodes.AppendChild(ndNode)
                    Else
                        'the node "appSettings" does not exist,
                        'so create it, and then add
                        'the "add key" node in it
                        nodes = doc.DocumentElement.SelectSingleNode( _
                            "/configuration")
                        nodes.AppendChild(doc.CreateElement("appSettings"))
                        nodes = doc.DocumentElement.SelectSingleNode( _
                            "/configuration/appSettings")
                        nodes.AppendChild(ndNode)
                    End If

                    'write the effect of code back to
                    'the app.config file
                    doc.Save(strPathtoConfig)

                    ' A newly added entry is treated as enabled.
                    configRightToLeft = rightToLeftValue
                End If
                Return (configRightToLeft = rightToLeftValue)
            Else
                ' Without a config file the default is right-to-left enabled, and no file is
                ' created.
                Return True
            End If
        Catch
            ' Any failure, such as malformed XML or a locked file, falls back to True.
            configRightToLeft = rightToLeftValue
            Return True
        End Try
    End Function

End Class

''' <summary>
''' Wraps the standard form serializer. Loading applies texts from the selected culture's file to
''' the controls. Saving writes the current texts into a culture file and, once a culture has been
''' saved, appends a resource-applying call to the generated statements.
''' </summary>
Class MICodeDomSerializer
    Inherits CodeDomSerializer

    ''' <summary>
    ''' Format for the file name. {0} is the two-letter ISO language name, for example
    ''' "Dictionary.ru.xml" for Russian (&amp;H19).
    ''' </summary>
    Friend Const resourcesFileName As String = "Dictionary.{0}.xml"
    ''' <summary>
    ''' Reloaded from scratch on each Deserialize call.
    ''' </summary>
    Dim resourcesTable As Hashtable

    ''' <summary>
    ''' Lets the base serializer build the form first, so that Culture and ResourcePath already hold
    ''' the loaded values. Then it overwrites the control texts and tooltips with the entries from
    ''' the culture's file.
    ''' </summary>
    Public Overrides Function Deserialize(ByVal manager As IDesignerSerializationManager, _
        ByVal codeObject As Object) As Object

        Dim baseClassSerializer As CodeDomSerializer = _
            CType(manager.GetSerializer(GetType(MILocalizableForm).BaseType, _
            GetType(CodeDomSerializer)), CodeDomSerializer)

        Dim statements As Object

        statements = baseClassSerializer.Deserialize(manager, codeObject)

        Dim frm As MILocalizableForm

        ' Takes the first component in the designer container to be the root form.
        frm = CType(CType(manager, DesignerSerializationManager).Container.Components(0), MILocalizableForm)

        ' An unlocalized form keeps the texts produced by the generated code.
        If frm.Culture = MILocalizableForm.SupportedCultures.None Then
            'da ne zapishem nishto v slu4aj, 4e ne Udovoletvorqva usloviqta
            Return statements
        End If

        ' For example Culture = Bulgarian (&H2) gives "bg", so the file read is "<solution
        ' folder>\Dictionary.bg.xml".
        Dim twoLetterLanguage As String = New CultureInfo(CInt(frm.Culture)).TwoLetterISOLanguageName

        Dim resPath As String
        resPath = frm.ResourcePath

        Dim resFileName As String = String.Empty
        resFileName = Path.Combine(resPath, String.Format(resourcesFileName, twoLetterLanguage))

        If Not (resFileName = String.Empty) Then
            ' A missing file is first created as an empty resx, so the reader below always has a
            ' file to open. Every control without an entry then shows "NOT TRANSLATED".
            If Not File.Exists(resFileName) Then
                Dim rw As New ResXResourceWriter(resFileName)
                rw.Generate()
                rw.Close()
            End If
            Dim xr As New ResXResourceReader(resFileName)
            resourcesTable = New Hashtable

            Dim entry As DictionaryEntry
            ' Duplicate keys keep the last value read.
            For Each entry In xr
                If resourcesTable.ContainsKey(entry.Key) Then
                    resourcesTable(entry.Key) = entry.Value
                Else
                    resourcesTable.Add(entry.Key, entry.Value)
                End If
            Next
            xr.Close()

            Dim formToolTip As ToolTip
            formToolTip = GetToolTipComponent(frm)

            ' Walks the form and all nested containers, using the single form-level ToolTip
            ' component, which may be Nothing.
            ReadLocalizedControlCollection(resourcesTable, formToolTip, frm)
        End If

        Return statements
    End Function

    ''' <summary>
    ''' Saving has two modes. While SaveCulture is None, a file for the current Culture is written
    ''' only if it does not yet exist, so existing translations are never replaced by the texts on
    ''' the surface. Otherwise the generated code gets an ApplyResources call, and the current texts
    ''' are merged into the SaveCulture file.
    ''' </summary>
    Public Overrides Function Serialize(ByVal manager As IDesignerSerializationManager, _
        ByVal value As Object) As Object

        ' The serializer registered for the base Form type produces the normal InitializeComponent
        ' statements, and this serializer only adds to them.
        Dim baseClassSerializer As CodeDomSerializer = _
            CType(manager.GetSerializer(GetType(MILocalizableForm).BaseType, _
            GetType(CodeDomSerializer)), CodeDomSerializer)

        Dim statements As Object
        statements = baseClassSerializer.Serialize( _
            manager, value)

        Dim frm As MILocalizableForm
        frm = CType(value, MILocalizableForm)

        ' SaveCulture stays None until a culture has been loaded or switched away from in the
        ' designer.
        If frm.SaveCulture = MILocalizableForm.SupportedCultures.None Then
            If frm.Culture = MILocalizableForm.SupportedCultures.None Then
                'da ne zapishem nishto v slu4aj, 4e ne Udovoletvorqva usloviqta
                Return statements
            End If
            Dim twoLetterLanguage As String = New CultureInfo(CInt(frm.Culture)).TwoLetterISOLanguageName
            Dim resFileName As String = String.Empty
            Dim resPath As String
            resPath = frm.ResourcePath
            resFileName = Path.Combine(resPath, String.Format(resourcesFileName, twoLetterLanguage))
            If Not (resFileName = String.Empty) Then
                ' Seeds a new language file with the current texts, so translators start from
                ' existing keys.
                If Not File.Exists(resFileName) Then
                    Dim xw As New XMLStore(resFileName)
                    Dim formToolTip As ToolTip
                    formToolTip = GetToolTipComponent(frm)

                    WriteLocalizedControlCollection(formToolTip, frm, xw)

                    xw.Generate()
                    xw.Close()
                End If
            End If

            Return statements
        End If


        ' The appended statement runs last in the generated code, so the resource texts override
        ' the literal texts assigned above it. It calls ApplyResources on the Dictionary class
        ' with the form as its argument.
        If TypeOf statements Is CodeStatementCollection Then
            Dim collection As CodeStatementCollection = _
                 CType(statements, CodeStatementCollection)

            'Brez tova ne raboti. Ne sme zadali code namespace prefix i bez nego ne razpoznava klas Dictionary
            For Each statement As CodeStatement In collection
            Next

            ' A snippet is used because "Me" is the Visual Basic self-reference and is emitted
            ' verbatim.
            Dim thisRef As New CodeSnippetExpression("Me")
            Dim classRef As New CodeTypeReferenceExpression("Telbebex.Resources.Dictionary")
            Dim applyResourcesCall As _
                New CodeMethodInvokeExpression(classRef, _
                "ApplyResources", thisRef)

            Dim applyResourcesStatement As New _
                 CodeExpressionStatement(applyResourcesCall)
            collection.Add(applyResourcesStatement)
        End If

        ' The file is chosen by SaveCulture, not Culture, because the texts on the surface belong
        ' to the culture that was loaded.
        Dim twoLetterLanguage1 As String = New CultureInfo(CInt(frm.SaveCulture)).TwoLetterISOLanguageName

        Dim resourcesFullPathFileName As String
        Dim resourcesPath As String

        resourcesPath = frm.ResourcePath
        resourcesFullPathFileName = String.Empty

        resourcesFullPathFileName = _
            Path.Combine( _
            resourcesPath, String.Format(resourcesFileName, _
            twoLetterLanguage1))

        If resourcesFullPathFileName = String.Empty Then
            Return statements
        End If

        Dim xw1 As XMLStore

        ' XMLStore reads the existing entries first. Keys not present on the form survive, and
        ' keys present are overwritten with the current texts.
        xw1 = New XMLStore(resourcesFullPathFileName)

        Dim formToolTip1 As ToolTip
        formToolTip1 = GetToolTipComponent(frm)

        WriteLocalizedControlCollection(formToolTip1, frm, xw1)

        xw1.Generate()
        xw1.Close()

        Return statements
    End Function
    ''' <summary>
    ''' Returns the first ToolTip among the container's components, or Nothing. All tooltips are
    ''' then read from and written to this one provider.
    ''' </summary>
    Private Function GetToolTipComponent(ByRef frm As MILocalizableForm) As ToolTip
        For Each comp As Object In frm.Container.Components
            If TypeOf comp Is ToolTip Then
                Return CType(comp, ToolTip)
            End If
        Next
        Return Nothing
    End Function
    Private Shared Function GetMainMenuComponent(ByRef frm As Form) As System.Windows.Forms.MainMenu
        ' At run time the form is not sited and its menu is the form's own.
        If frm.Container Is Nothing Then Return frm.Menu
        For Each comp As Object In frm.Container.Components
            If TypeOf comp Is System.Windows.Forms.MainMenu Then
                Return CType(comp, System.Windows.Forms.MainMenu)
            End If
        Next
        Return Nothing
    End Function
    Private Function GetToolTipName(ByVal tt As ToolTip) As String
        Dim s As String = tt.ToString()
        Return s.Split(" "c)(0)
    End Function

    ''' <summary>
    ''' Recursively records texts into resWriter. The form contributes "&lt;form name&gt;.Text" and
    ''' its menu items. Container controls are walked into. Data-bound and list-like controls
    ''' contribute no text, and every other control contributes "&lt;name&gt;.Text". Every child
    ''' with a non-blank tooltip also adds "&lt;form name&gt;.&lt;name&gt;.ToolTip".
    ''' </summary>
    Private Sub WriteLocalizedControlCollection(ByVal formToolTip As ToolTip, ByVal parent As System.Windows.Forms.Control, ByRef resWriter As XMLStore)
        Dim child As System.Windows.Forms.Control

        ' Only the root form has a menu to record. Nested controls skip this block on recursion.
        If TypeOf parent Is Form Then
            Dim frm As Form = CType(parent, Form)
            resWriter.AddResource(parent.Name & ".Text", parent.Text)

            Dim mnuCmp As System.Windows.Forms.MainMenu = GetMainMenuComponent(frm)
            If Not (mnuCmp Is Nothing) Then
                WriteMenuItemsCollection(resWriter, mnuCmp.MenuItems)
            End If
        End If

        For Each child In parent.Controls
            ' TabPage derives from Panel, so it is excluded here to reach its own branch below and
            ' have its tab caption recorded.
            If TypeOf child Is Panel AndAlso Not TypeOf child Is TabPage Then
                WriteLocalizedControlCollection(formToolTip, child, resWriter)
            ElseIf TypeOf child Is GroupBox Then
                WriteLocalizedControlCollection(formToolTip, child, resWriter)
                resWriter.AddResource(child.Name & ".Text", child.Text)
            ElseIf TypeOf child Is TabControl Then
                WriteLocalizedControlCollection(formToolTip, child, resWriter)
            ElseIf TypeOf child Is TabPage Then
                WriteLocalizedControlCollection(formToolTip, child, resWriter)
                resWriter.AddResource(child.Name & ".Text", child.Text)
            ElseIf TypeOf child Is TableLayoutPanel Then
                WriteLocalizedControlCollection(formToolTip, child, resWriter)
            ElseIf TypeOf child Is SplitContainer Then
                WriteLocalizedControlCollection(formToolTip, child, resWriter)
            ElseIf TypeOf child Is TextBox Then
                ' Blank text boxes are not recorded, so an earlier translation of the same key in
                ' the file is kept.
                If Not (child.Text.Trim() = String.Empty) Then
                    resWriter.AddResource(child.Name & ".Text", child.Text)
                End If
                'Tui kato imame editor na resreces v samiq design, ne zapisvame indireniq neshto
            ElseIf child.GetType.Name = "MIComboBox" Then
            ElseIf TypeOf child Is ListBox Then
            ElseIf TypeOf child Is ListView Then
            ElseIf TypeOf child Is CheckedListBox Then
            ElseIf TypeOf child Is DataGridView Then
            ElseIf TypeOf child Is MaskedTextBox Then
            ElseIf TypeOf child Is ToolBar Then
            ElseIf TypeOf child Is System.Windows.Forms.StatusBar Then
            ElseIf TypeOf child Is TreeView Then
            ElseIf TypeOf child Is PictureBox Then
            Else
                ' The fallback covers labels, buttons, check boxes and any other control type not
                ' listed above.
                resWriter.AddResource(child.Name & ".Text", child.Text)
            End If

            If Not (formToolTip Is Nothing) Then
                ' Control text keys carry no form prefix, but tooltip keys do. Two forms sharing a
                ' control name therefore share its text key but not its tooltip key.
                Dim controlkey As String = child.FindForm().Name & "." & child.Name & ".ToolTip"
                Dim tooltip As String = formToolTip.GetToolTip(child).Trim
                If Not (tooltip = String.Empty) Then
                    resWriter.AddResource(controlkey, tooltip)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' The mirror of WriteLocalizedControlCollection, and shared so that it can run without a
    ''' serializer instance. Missing text keys set "NOT TRANSLATED" on the form and on ordinary
    ''' controls, so untranslated items are visible. Missing tooltip keys clear the tooltip.
    ''' </summary>
    Friend Shared Sub ReadLocalizedControlCollection(ByVal resourcesTable As Hashtable, ByVal formToolTip As ToolTip, ByVal parent As System.Windows.Forms.Control)
        Dim child As System.Windows.Forms.Control

        If TypeOf parent Is Form Then
            Dim frm As Form = CType(parent, Form)
            ' Hashtable.Contains checks keys, so the lookup matches the "<name>.Text" keys that
            ' were written.
            If resourcesTable.Contains(parent.Name & ".Text") Then
                parent.Text = resourcesTable(parent.Name & ".Text").ToString()
            Else
                parent.Text = "NOT TRANSLATED"
            End If

            Dim mnuCmp As System.Windows.Forms.MainMenu = GetMainMenuComponent(frm)
            If Not (mnuCmp Is Nothing) Then
                LocalizeMenuCollection(resourcesTable, mnuCmp.MenuItems)
            End If
        End If

        For Each child In parent.Controls
            ' TabPage derives from Panel, so tab pages take this branch and are walked into
            ' without their own Text being set. Group boxes are also only walked into.
            If TypeOf child Is Panel Then
                ReadLocalizedControlCollection(resourcesTable, formToolTip, child)
            ElseIf TypeOf child Is GroupBox Then
                ReadLocalizedControlCollection(resourcesTable, formToolTip, child)
            ElseIf TypeOf child Is TabControl Then
                ReadLocalizedControlCollection(resourcesTable, formToolTip, child)
            ElseIf TypeOf child Is TabPage Then
                ReadLocalizedControlCollection(resourcesTable, formToolTip, child)
            ElseIf TypeOf child Is TableLayoutPanel Then
                ReadLocalizedControlCollection(resourcesTable, formToolTip, child)
            ElseIf TypeOf child Is SplitContainer Then
                ReadLocalizedControlCollection(resourcesTable, formToolTip, child)
            ElseIf TypeOf child Is TextBox Then
                ' Text boxes keep their current text when no entry exists, unlike the fallback
                ' branch below.
                If resourcesTable.Contains(child.Name & ".Text") Then
                    child.Text = resourcesTable(child.Name & ".Text").ToString()
                End If
                'Tui kato imame editor na resreces v samiq design, ne zapisvame indireniq neshto
            ElseIf child.GetType.Name = "MIComboBox" Then
            ElseIf TypeOf child Is ListBox Then
            ElseIf TypeOf child Is ListView Then
            ElseIf TypeOf child Is CheckedListBox Then
            ElseIf TypeOf child Is DataGridView Then
            ElseIf TypeOf child Is MaskedTextBox Then
            ElseIf TypeOf child Is ToolBar Then
            ElseIf TypeOf child Is System.Windows.Forms.StatusBar Then
            ElseIf TypeOf child Is TreeView Then
            ElseIf TypeOf child Is PictureBox Then
            Else
                If resourcesTable.Contains(child.Name & ".Text") Then
                    child.Text = resourcesTable(child.Name & ".Text").ToString()
                Else
                    child.Text = "NOT TRANSLATED"
                End If
            End If

            ' The key uses the same "<form name>.<control name>.ToolTip" format as the writer, for
            ' example "frmMain.btnOk.ToolTip".
            Dim controlkey As String = child.FindForm().Name & "." & child.Name & ".ToolTip"
            If Not (formToolTip Is Nothing) Then
                If resourcesTable.Contains(controlkey) Then
                    formToolTip.SetToolTip(child, resourcesTable(controlkey).ToString)
                Else
                    ' A missing tooltip entry removes any tooltip the designer code had set.
                    formToolTip.SetToolTip(child, String.Empty)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Walks the whole menu tree depth-first. A missing key leaves that item's text unchanged
    ''' rather than marking it untranslated.
    ''' </summary>
    Private Shared Sub LocalizeMenuCollection(ByVal resourcesTable As Hashtable, ByVal menus As System.Windows.Forms.Menu.MenuItemCollection)
        For Each menu As System.Windows.Forms.MenuItem In menus
            If resourcesTable.Contains(menu.Name & ".Text") Then
                menu.Text = resourcesTable(menu.Name & ".Text").ToString()
            End If
            LocalizeMenuCollection(resourcesTable, menu.MenuItems)
        Next
    End Sub
    ''' <summary>
    ''' Records every menu item at every depth under "&lt;item name&gt;.Text", parents before their
    ''' children.
    ''' </summary>
    Private Sub WriteMenuItemsCollection(ByRef resWriter As XMLStore, ByVal menus As System.Windows.Forms.Menu.MenuItemCollection)
        For Each menu As System.Windows.Forms.MenuItem In menus
            resWriter.AddResource(menu.Name & ".Text", menu.Text)
            WriteMenuItemsCollection(resWriter, menu.MenuItems)
        Next
    End Sub
End Class

''' <summary>
''' Parses "width,height" from a string using only the first two comma-separated parts, so
''' "10,20,30" gives Size(10, 20). Each part goes through CDbl and then CInt, which rounds half to
''' even, so "12.5,7" gives Size(12, 7). Any other string yields Nothing.
''' </summary>
Public Class ResourceSizeConverter		'Sizeble objects
    Inherits System.ComponentModel.TypeConverter

    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal src As Object) As Object
        If TypeOf src Is String Then
            If CStr(src).Contains(",") Then
                If IsNumeric(CStr(src).Split(","c)(0)) Then
                    If IsNumeric(CStr(src).Split(","c)(1)) Then
                        ' Both parts were checked with IsNumeric above, so the conversions here do
                        ' not fail on non-numeric text.
                        Return New Size(CInt(CDbl(CStr(src).Split(","c)(0))), CInt(CDbl(CStr(src).Split(","c)(1))))
                    End If
                End If
            End If
            Return Nothing
        Else
            Return MyBase.ConvertFrom(context, culture, src)
        End If
    End Function
End Class
''' <summary>
''' Same parsing rules as ResourceSizeConverter, producing a Point, for example "3.5,8" gives
''' Point(4, 8) because of half-to-even rounding.
''' </summary>
Public Class ResourceLocationConverter	'Locatable objects
    Inherits System.ComponentModel.TypeConverter

    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal src As Object) As Object
        If TypeOf src Is String Then
            If CStr(src).Contains(",") Then
                If IsNumeric(CStr(src).Split(","c)(0)) Then
                    If IsNumeric(CStr(src).Split(","c)(1)) Then
                        Return New Point(CInt(CDbl(CStr(src).Split(","c)(0))), CInt(CDbl(CStr(src).Split(","c)(1))))
                    End If
                End If
            End If
            Return Nothing
        Else
            Return MyBase.ConvertFrom(context, culture, src)
        End If
    End Function
End Class

''' <summary>
''' Merges key/value pairs into an existing resx file. The constructor loads the current entries,
''' AddResource adds new keys or replaces existing ones, and Generate writes the whole merged table.
''' Callers must call Generate and then Close, in that order, for the file to be written and
''' released.
''' </summary>
Public Class XMLStore
    Dim nodes As Hashtable
    Dim rw As ResXResourceWriter

    ''' <summary>
    ''' All existing entries are read and the reader is disposed before the writer is created on the
    ''' same path. Nothing from the old file is lost unless it is overwritten through AddResource.
    ''' </summary>
    Public Sub New(ByVal fileName As String)
        If Not (fileName Is Nothing) Then
            nodes = New Hashtable
            ' For a new file the table starts empty.
            If File.Exists(fileName) Then
                Using xr As New ResXResourceReader(fileName)

                    Dim entry As DictionaryEntry
                    For Each entry In xr
                        If nodes.ContainsKey(entry.Key) Then
                            nodes(entry.Key) = entry.Value
                        Else
                            nodes.Add(entry.Key, entry.Value)
                        End If
                    Next
                End Using
            End If
            rw = New ResXResourceWriter(fileName)
        End If
    End Sub


    ''' <summary>
    ''' Overwrites the value of a key that is already present, so the last call for a key wins.
    ''' </summary>
    Public Sub AddResource(ByVal key As String, ByVal value As String)
        If nodes.ContainsKey(key) Then
            nodes(key) = value
        Else
            nodes.Add(key, value)
        End If
    End Sub

    Public Sub AddResource(ByVal key As String, ByVal value As Object)
        If nodes.ContainsKey(key) Then
            nodes(key) = value
        Else
            nodes.Add(key, value)
        End If
    End Sub

    ''' <summary>
    ''' Writes every entry in the merged table, in the Hashtable's unordered enumeration order, then
    ''' finalizes the resx output.
    ''' </summary>
    Public Sub Generate()
        Dim entry As DictionaryEntry
        For Each entry In nodes
            rw.AddResource(entry.Key.ToString(), entry.Value)
        Next

        rw.Generate()
    End Sub

    ''' <summary>
    ''' Releases the writer. It is called after Generate so that the merged table has been written.
    ''' </summary>
    Public Sub [Close]()
        rw.Close()
    End Sub

End Class
