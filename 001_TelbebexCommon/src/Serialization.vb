Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Holds only shared members behind a private constructor, so it is used through the class name and
''' never instantiated. Save writes control values to a file, Restore reads them back into the same
''' controls, and Delete removes the files. All three work under a folder built from
''' SerializationFolder, DatabaseName and SerializationIndex.
''' </summary>
Public Class Serialization
    Private Sub New()
    End Sub

#Region "Private Class"
    ''' <summary>
    ''' Marked Serializable so BinaryFormatter can write the whole instance. The file stores this
    ''' type, so Restore can only read files whose stored type matches it.
    ''' </summary>
    <Serializable()> _
    Private Class clsConfig
        ''' <summary>
        ''' Each array is declared with upper bound 60, which gives 61 slots (0 to 60) for each kind
        ''' of value. A Save call that produces more than 61 values of one kind throws
        ''' IndexOutOfRangeException from the collecting loop, which sits outside the Try and so
        ''' reaches the caller.
        ''' </summary>
        Private Const MAXELEMENTS As Integer = 60

        ''' <summary>
        ''' There is one array per kind of value: strings and Tags, Booleans, integers and enum
        ''' values, Size values, Point locations, and ArrayList payloads. Save and Restore keep a
        ''' separate cursor for each array, so values must keep the same order within one array but
        ''' not across arrays.
        ''' </summary>
        Public arrStr(MAXELEMENTS) As Object
        Public arrBln(MAXELEMENTS) As Object
        Public arrInt(MAXELEMENTS) As Object
        Public arrSze(MAXELEMENTS) As Object
        Public arrLct(MAXELEMENTS) As Object
        ''' <summary>
        ''' This array is typed as ArrayList, so anything stored here, such as a TreeView or toolbar
        ''' Tag, must be an ArrayList or Nothing for the assignment to succeed.
        ''' </summary>
        Public arrLst(MAXELEMENTS) As Collections.ArrayList

        ''' <summary>
        ''' Called after deserializing. ReDim Preserve sets each array back to 61 slots, padding a
        ''' shorter stored array with Nothing and cutting off a longer one, so every index up to 60
        ''' can be read.
        ''' </summary>
        Public Sub ReDimArrays()
            ReDim Preserve arrStr(MAXELEMENTS)
            ReDim Preserve arrBln(MAXELEMENTS)
            ReDim Preserve arrInt(MAXELEMENTS)
            ReDim Preserve arrSze(MAXELEMENTS)
            ReDim Preserve arrLct(MAXELEMENTS)
            ReDim Preserve arrLst(MAXELEMENTS)
        End Sub
    End Class
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' When False, Save and Restore return at once without touching files or controls. Delete does
    ''' not check it.
    ''' </summary>
    Private Shared m_isSerializationEnabled As Boolean
    Public Shared Property IsSerializationEnabled() As Boolean
        Get
            Return m_isSerializationEnabled
        End Get
        Set(ByVal value As Boolean)
            m_isSerializationEnabled = value
        End Set
    End Property


    Private Shared m_serializationFolder As String
    Public Shared Property SerializationFolder() As String
        Get
            Return m_serializationFolder
        End Get
        Set(ByVal value As String)
            ' The setter appends a "Serialization" subfolder, so setting "Data" makes the getter
            ' return "Data\Serialization". Feeding the getter's result back into the setter nests
            ' a second "Serialization" level.
            m_serializationFolder = System.IO.Path.Combine(value, "Serialization")
        End Set
    End Property

    ''' <summary>
    ''' Turned into text and used as a folder name below the database level, so each index keeps its
    ''' own set of files.
    ''' </summary>
    Private Shared m_serializationIndex As Integer
    Public Shared Property SerializationIndex() As Integer
        Get
            Return m_serializationIndex
        End Get
        Set(ByVal value As Integer)
            m_serializationIndex = value
        End Set
    End Property

    ''' <summary>
    ''' An optional folder level. When it is Nothing or empty, the index folder sits directly under
    ''' SerializationFolder.
    ''' </summary>
    Private Shared m_databaseName As String
    Public Shared Property DatabaseName() As String
        Get
            Return m_databaseName
        End Get
        Set(ByVal value As String)
            m_databaseName = value
        End Set
    End Property

    'PARAM
    'strFile - (File) Name of the file in which the serialization will be saved
    'ParamArray objArr() - (Object ...) Array of objects which will be serialized in the file

#End Region

#Region "Serialization.Save()"
    ''' <summary>
    ''' Walks objArr in order and copies one or more values from each recognised object into the
    ''' matching array of a new clsConfig. It then writes that object with BinaryFormatter to
    ''' SerializationFolder\[DatabaseName\]SerializationIndex\strFile. Restore must later receive
    ''' the same objects in the same order, because it reads the arrays back by position. Objects of
    ''' types not handled here add nothing.
    ''' </summary>
    Public Shared Sub Save(ByVal strFile As String, ByVal ParamArray objArr() As Object)
        If Not IsSerializationEnabled Then Exit Sub

        ' Each cursor holds the next free slot in one array. Every branch below advances exactly
        ' the cursors it writes to, and Restore advances the same ones.
        Dim intBln As Integer
        Dim intInt As Integer
        Dim intStr As Integer
        Dim intLct As Integer
        Dim intSze As Integer
        Dim intLst As Integer
        Dim clsArr As New clsConfig
        Dim objTmp As Object

        ' Members are reached by late binding on Object, so each branch relies on the runtime type
        ' having the named property or method. Form and the specific controls are tested before
        ' the general Control branch, so that branch only sees controls not matched above.
        For Each objTmp In objArr
            If TypeOf objTmp Is MenuItem Then
                ' MenuItem is not a Control, so it is tested on its own; its Checked state goes to
                ' the Boolean array.
                clsArr.arrBln(intBln) = objTmp.Checked
                intBln = intBln + 1

            ElseIf TypeOf objTmp Is MaskedTextBox Then
                clsArr.arrStr(intStr) = objTmp.Text
                intStr = intStr + 1

            ElseIf TypeOf objTmp Is TextBox Then
                ' A TextBox takes two string slots, Text first and Tag second, and Restore reads
                ' them in that order.
                clsArr.arrStr(intStr) = objTmp.Text
                intStr = intStr + 1
                clsArr.arrStr(intStr) = objTmp.Tag
                intStr = intStr + 1

            ElseIf TypeOf objTmp Is Form Then
                ' Only resizable forms store WindowState and Size. Forms with FixedDialog or
                ' FixedSingle borders store just their Location, and Restore applies the same test
                ' so it uses the same slots.
                If objTmp.FormBorderStyle <> FormBorderStyle.FixedDialog AndAlso objTmp.FormBorderStyle <> FormBorderStyle.FixedSingle Then
                    clsArr.arrInt(intInt) = objTmp.WindowState
                    intInt = intInt + 1
                    clsArr.arrSze(intSze) = objTmp.Size
                    intSze = intSze + 1
                End If
                clsArr.arrLct(intLct) = objTmp.Location
                intLct = intLct + 1

            ElseIf TypeOf objTmp Is CheckBox Then
                clsArr.arrBln(intBln) = objTmp.Checked
                intBln = intBln + 1
            ElseIf TypeOf objTmp Is RadioButton Then
                clsArr.arrBln(intBln) = objTmp.Checked
                intBln = intBln + 1

            ElseIf TypeOf objTmp Is ListBox Then
                Dim objItem As Object
                Dim arLst As New ArrayList

                ' The items are stored as they are, so each one must be serializable for the later
                ' BinaryFormatter call to succeed.
                For Each objItem In objTmp.Items
                    arLst.Add(objItem)
                Next
                clsArr.arrLst(intLst) = arLst
                intLst = intLst + 1

            ElseIf TypeOf objTmp Is ListView Then
                clsArr.arrInt(intInt) = objTmp.View
                intInt = intInt + 1

            ElseIf TypeOf objTmp Is TreeView Then
                ' The Tag is stored as the list payload, so it must be an ArrayList or Nothing.
                clsArr.arrLst(intLst) = objTmp.Tag
                intLst = intLst + 1

            ElseIf TypeOf objTmp Is ComboBox Then
                ' A ComboBox saves its Tag as a string and its SelectedIndex as an integer; the
                ' index is -1 when nothing is selected.
                clsArr.arrStr(intStr) = objTmp.Tag
                intStr = intStr + 1
                clsArr.arrInt(intInt) = objTmp.SelectedIndex
                intInt = intInt + 1

            ElseIf TypeOf objTmp Is Button Then
                clsArr.arrStr(intStr) = objTmp.Tag
                intStr = intStr + 1

            ElseIf TypeOf objTmp Is DataGrid Then
                ' The Tag goes into the integer array, followed by the current row position of the
                ' CurrencyManager that BindingContext returns for the DataSource. The grid
                ' therefore needs a DataSource that yields a CurrencyManager.
                clsArr.arrInt(intInt) = CType(objTmp, DataGrid).Tag
                intInt = intInt + 1
                clsArr.arrInt(intInt) = CType(objTmp.BindingContext(objTmp.DataSource), CurrencyManager).Position
                intInt = intInt + 1
            ElseIf TypeOf objTmp Is DataGridView Then
                clsArr.arrInt(intInt) = CType(objTmp, DataGridView).Tag
                intInt = intInt + 1
                ' Without a DataSource the second slot stays Nothing. The cursor still advances
                ' below, so a DataGridView always uses two slots.
                If objTmp.DataSource IsNot Nothing Then
                    clsArr.arrInt(intInt) = CType(objTmp.BindingContext(objTmp.DataSource), CurrencyManager).Position
                End If
                intInt = intInt + 1
            ElseIf TypeOf objTmp Is Splitter Then
                clsArr.arrInt(intInt) = CType(objTmp, Splitter).SplitPosition
                intInt = intInt + 1
            ElseIf TypeOf objTmp Is TabControl Then
                clsArr.arrInt(intInt) = CType(objTmp, TabControl).SelectedIndex
                intInt = intInt + 1

            ElseIf TypeOf objTmp Is Control Then
                ' Custom controls are told apart by their exact runtime type name, so a subclass
                ' with a different name falls through to Case Else.
                Select Case objTmp.GetType().Name
                    Case "MIComboBox"
                        clsArr.arrInt(intInt) = objTmp.GetSelectedIndex
                        intInt = intInt + 1

                    Case "MIDockableToolBar"
                        ' This toolbar uses two Size slots, dock size first and current size
                        ' second, plus one slot each for location, Tag list and Dock value.
                        clsArr.arrSze(intSze) = objTmp.GetDockSize
                        intSze = intSze + 1
                        clsArr.arrSze(intSze) = objTmp.Size
                        intSze = intSze + 1
                        clsArr.arrLct(intLct) = objTmp.Location
                        intLct = intLct + 1
                        clsArr.arrLst(intLst) = objTmp.Tag
                        intLst = intLst + 1
                        ' Dock is stored as its integer value. Restore converts it back and falls
                        ' back to 0 if the conversion fails.
                        clsArr.arrInt(intInt) = CInt(objTmp.Dock)
                        intInt = intInt + 1
                    Case "MIDataGridViewer"
                        clsArr.arrLst(intLst) = objTmp.Tag
                        intLst = intLst + 1
                    Case "MITaskPane"
                        clsArr.arrLst(intLst) = objTmp.Tag
                        intLst = intLst + 1
                        ' CInt gives -1 for True and 0 for False; Restore turns the value back
                        ' with CBool, where any non-zero value is True.
                        clsArr.arrInt(intInt) = CInt(objTmp.Visible)
                        intInt = intInt + 1
                    Case Else
                        'принадлежи на RepGenerator
                        Select Case objTmp.ControlType
                            Case "Calendar"
                                clsArr.arrStr(intStr) = objTmp.Tag
                                intStr = intStr + 1
                            Case "ComboBox"
                                clsArr.arrInt(intInt) = objTmp.GetSelectedIndex
                                intInt = intInt + 1
                                clsArr.arrStr(intStr) = objTmp.Tag
                                intStr = intStr + 1
                            Case "PictureComboBox"
                                ' Skips the object entirely without using any slot. Restore does
                                ' the same, so the cursors stay aligned.
                                Continue For
                            Case "ToolBar"
                                ' DefaultFloatingSize goes into the Size array, and Restore later
                                ' applies that slot to the toolbar's Size.
                                clsArr.arrSze(intSze) = objTmp.DefaultFloatingSize
                                intSze = intSze + 1
                                clsArr.arrLct(intLct) = objTmp.Location
                                intLct = intLct + 1
                                clsArr.arrLst(intLst) = objTmp.Tag
                                intLst = intLst + 1
                                clsArr.arrInt(intInt) = CInt(objTmp.Dock)
                                intInt = intInt + 1
                            Case "ReportComboBox", "ReportUniversalComboBox"
                                clsArr.arrInt(intInt) = objTmp.GetIndex
                                intInt = intInt + 1
                                ' Each report filter control ends with one Boolean taken from
                                ' GetIncludeInSELECT, which Restore reads back last for that
                                ' control.
                                clsArr.arrBln(intBln) = objTmp.GetIncludeInSELECT
                                intBln = intBln + 1
                            Case "ReportComparedTextBox"
                                clsArr.arrInt(intInt) = objTmp.GetIndex
                                intInt = intInt + 1
                                clsArr.arrStr(intStr) = objTmp.GetFilterText
                                intStr = intStr + 1
                                clsArr.arrBln(intBln) = objTmp.GetIncludeInSELECT
                                intBln = intBln + 1
                            Case "ReportDateTextBox"
                                ' Uses four string slots in a fixed order: from-date Text,
                                ' from-date Tag, to-date Text, to-date Tag, followed by one
                                ' Boolean.
                                clsArr.arrStr(intStr) = objTmp.GetDateControlFrom.Text
                                intStr = intStr + 1
                                clsArr.arrStr(intStr) = objTmp.GetDateControlFrom.Tag
                                intStr = intStr + 1
                                clsArr.arrStr(intStr) = objTmp.GetDateControlTo.Text
                                intStr = intStr + 1
                                clsArr.arrStr(intStr) = objTmp.GetDateControlTo.Tag
                                intStr = intStr + 1
                                clsArr.arrBln(intBln) = objTmp.GetIncludeInSELECT
                                intBln = intBln + 1
                            Case "ReportDocumentNumberTextBox"
                                clsArr.arrStr(intStr) = objTmp.GetDocumentNumberFrom
                                intStr = intStr + 1
                                clsArr.arrStr(intStr) = objTmp.GetDocumentNumberTo
                                intStr = intStr + 1
                                clsArr.arrBln(intBln) = objTmp.GetIncludeInSELECT
                                intBln = intBln + 1
                            Case "ReportTextBox"
                                clsArr.arrStr(intStr) = objTmp.GetFilterText
                                intStr = intStr + 1
                                clsArr.arrBln(intBln) = objTmp.GetIncludeInSELECT
                                intBln = intBln + 1
                        End Select 'Принадлежие към RepGenerator
                End Select
            End If
        Next

        ' Only the folder and file work is guarded. Exceptions here are passed to WriteError with
        ' this method's label, and the method returns without raising them.
        Try
            Dim strPath As String
            Dim strDBName As String = DatabaseName()
            Dim strSerIndex As String = SerializationIndex().ToString()
            Dim strRoot As String = SerializationFolder()

            strPath = strRoot
            ' Each folder level is created in turn: the root, then the database folder when
            ' DatabaseName is set, then the index folder. With DatabaseName "Main" and
            ' SerializationIndex 3, a file "frm.bin" lands in Serialization\Main\3\frm.bin; with
            ' no database name it lands in Serialization\3\frm.bin.
            If Not Directory.Exists(strPath) Then
                Directory.CreateDirectory(strPath)
            End If

            If Not String.IsNullOrEmpty(strDBName) Then
                strPath = System.IO.Path.Combine(strRoot, strDBName)
                If Not Directory.Exists(strPath) Then
                    Directory.CreateDirectory(strPath)
                End If
            End If

            strPath = System.IO.Path.Combine(strPath, strSerIndex)

            If Not Directory.Exists(strPath) Then
                Directory.CreateDirectory(strPath)
            End If

            ' File.Create replaces any existing file of that name, so each Save overwrites the
            ' previous stored state.
            Dim stmFile As Stream = File.Create(System.IO.Path.Combine(strPath, strFile))
            Dim Serializer As New BinaryFormatter()
            Serializer.Serialize(stmFile, clsArr)
            stmFile.Close()
        Catch ex As Exception
            WriteError(ex, "CommonClasses.Serialization.Save")
        End Try
    End Sub
#End Region

#Region "Serialization.Restore()"
    ''' <summary>
    ''' Reads the file Save wrote for strFile under the same folder layout and pushes the stored
    ''' values back into the objects of objArr. The objects must come in the same order and with the
    ''' same types as in the Save call. A missing file or a read error leaves every object
    ''' unchanged.
    ''' </summary>
    Public Shared Sub Restore(ByVal strFile As String, ByVal ParamArray objArr() As Object)
        ' Reads the backing field directly, which has the same effect as the property that Save
        ' uses.
        If Not m_isSerializationEnabled Then Exit Sub

        Dim objTmp As Object
        Dim objItem As Object
        Dim intBln As Integer
        Dim intInt As Integer
        Dim intStr As Integer
        Dim intLct As Integer
        Dim intSze As Integer
        Dim intLst As Integer
        ' Set for each form to decide whether the stored location is applied; a maximized form
        ' keeps its own position.
        Dim bolLct As Boolean
        Dim clsArr As New clsConfig
        Dim scrMainScreen As Screen

        Try
            Dim strFolder As String = SerializationFolder()
            Dim strDBName As String = DatabaseName()
            Dim strSerIndex As String = SerializationIndex().ToString()
            Dim strRoot As String = strFolder
            If Not String.IsNullOrEmpty(strDBName) Then
                strRoot = System.IO.Path.Combine(strFolder, strDBName)
            End If
            strRoot = System.IO.Path.Combine(strRoot, strSerIndex)

            ' A missing file is not treated as an error. The method just returns, so a run before
            ' any Save keeps the controls' current values.
            If System.IO.File.Exists(IO.Path.Combine(strRoot, strFile)) Then
                Dim Stm As System.IO.Stream = System.IO.File.OpenRead(IO.Path.Combine(strRoot, strFile))
                Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                ' The deserialized object replaces the empty clsConfig created above, and the
                ' assignment from Object relies on late conversion.
                clsArr = formatter.Deserialize(Stm)
                ' Resizing here makes sure every index up to 60 can be read below, even when the
                ' file holds shorter arrays.
                clsArr.ReDimArrays()
                Stm.Close()
            Else
                Exit Sub
            End If
        Catch ex As Exception
            ' Read failures go to WriteError and end the method before any control is changed, so
            ' a file that cannot be read applies no partial state.
            WriteError(ex, "CommonClasses.Serialization.Restore")
            Exit Sub
        End Try

        ' Uses the same branch order and slot order as Save. Each branch advances the cursors Save
        ' advanced for that type, so each object reads back the values written by the object in
        ' the same position.
        For Each objTmp In objArr
            If TypeOf objTmp Is MenuItem Then
                objTmp.Checked = clsArr.arrBln(intBln)
                intBln = intBln + 1

            ElseIf TypeOf objTmp Is MaskedTextBox Then
                objTmp.Text = clsArr.arrStr(intStr)
                intStr = intStr + 1
            ElseIf TypeOf objTmp Is TextBox Then
                objTmp.Text = clsArr.arrStr(intStr)
                intStr = intStr + 1
                objTmp.Tag = clsArr.arrStr(intStr)
                intStr = intStr + 1

            ElseIf TypeOf objTmp Is Form Then
                bolLct = True
                If objTmp.FormBorderStyle <> FormBorderStyle.FixedDialog AndAlso objTmp.FormBorderStyle <> FormBorderStyle.FixedSingle Then
                    ' A saved Maximized state is applied and the stored size is skipped. Any other
                    ' saved state, including Minimized, restores only the Size and leaves
                    ' WindowState as it is.
                    If clsArr.arrInt(intInt) = FormWindowState.Maximized Then
                        objTmp.WindowState = clsArr.arrInt(intInt)
                        bolLct = False
                    Else
                        objTmp.Size = clsArr.arrSze(intSze)
                    End If
                    ' Both cursors advance whether or not the size was used, which keeps the slot
                    ' count equal to what Save wrote for a resizable form.
                    intSze = intSze + 1
                    intInt = intInt + 1
                End If

                If bolLct Then
                    ' After the stored location is applied, the form is pulled back onto the
                    ' primary screen; a negative X or Y becomes 0. On a 1920-pixel-wide screen, a
                    ' form 800 wide at X 1500 would end at 2300, so X becomes 1920 - 800 = 1120. A
                    ' form 2000 wide is first shrunk to 1920 and placed at X 0.
                    objTmp.Location = clsArr.arrLct(intLct)

                    ' проверка за това дали не е извън Windows
                    scrMainScreen = Screen.PrimaryScreen

                    'Left
                    If objTmp.Location.X < 0 Then objTmp.Location = New Point(0, objTmp.Location.Y)
                    'Top
                    If objTmp.Location.Y < 0 Then objTmp.Location = New Point(objTmp.Location.X, 0)
                    'Width
                    If objTmp.Location.X + objTmp.Width > scrMainScreen.Bounds.Width Then
                        If scrMainScreen.Bounds.Width < objTmp.Width Then objTmp.Width = scrMainScreen.Bounds.Width
                        objTmp.Location = New Point(scrMainScreen.Bounds.Width - objTmp.Width, objTmp.Location.Y)
                    End If
                    'Height
                    If objTmp.Location.Y + objTmp.Height > scrMainScreen.Bounds.Height Then
                        If scrMainScreen.Bounds.Height < objTmp.Height Then objTmp.Height = scrMainScreen.Bounds.Height
                        objTmp.Location = New Point(objTmp.Location.X, scrMainScreen.Bounds.Height - objTmp.Height)
                    End If
                End If
                ' The location cursor advances for every form, because Save stores a location for
                ' each form, fixed or resizable.
                intLct = intLct + 1

            ElseIf TypeOf objTmp Is CheckBox Then
                objTmp.Checked = clsArr.arrBln(intBln)
                intBln = intBln + 1
            ElseIf TypeOf objTmp Is RadioButton Then
                objTmp.Checked = clsArr.arrBln(intBln)
                intBln = intBln + 1

            ElseIf TypeOf objTmp Is ListBox Then
                ' Stored items are added to whatever the ListBox already holds; the list is not
                ' cleared first.
                For Each objItem In clsArr.arrLst(intLst)
                    objTmp.Items.Add(objItem)
                Next
                intLst = intLst + 1

            ElseIf TypeOf objTmp Is ListView Then
                ' The stored integer is assigned back to View through late binding.
                objTmp.View = clsArr.arrInt(intInt)
                intInt = intInt + 1

            ElseIf TypeOf objTmp Is TreeView Then
                objTmp.Tag = clsArr.arrLst(intLst)
                intLst = intLst + 1

            ElseIf TypeOf objTmp Is ComboBox Then
                objTmp.Tag = clsArr.arrStr(intStr)
                intStr = intStr + 1
                Try
                    ' The stored index is applied only when it is not above the last item index. A
                    ' saved 5 with 3 items (last index 2) is skipped, while -1 passes and clears
                    ' the selection. Out-of-range errors, such as a value below -1, go to
                    ' WriteError and the restore carries on.
                    If objTmp.Items.Count - 1 >= clsArr.arrInt(intInt) Then objTmp.SelectedIndex = clsArr.arrInt(intInt)
                Catch ex As ArgumentOutOfRangeException
                    WriteError(ex, "CommonClasses.Serialization.Restore")
                End Try
                intInt = intInt + 1

            ElseIf TypeOf objTmp Is Button Then
                objTmp.Tag = clsArr.arrStr(intStr)
                intStr = intStr + 1

            ElseIf TypeOf objTmp Is DataGrid Then
                ' Two integer slots are used, the same count Save wrote, so the controls that
                ' follow read the right slots.
                objTmp.Tag = clsArr.arrInt(intInt)
                intInt = intInt + 1
                objTmp.Text = clsArr.arrInt(intInt)
                intInt = intInt + 1

            ElseIf TypeOf objTmp Is DataGridView Then
                objTmp.Tag = clsArr.arrInt(intInt)
                intInt = intInt + 1
                objTmp.Text = clsArr.arrInt(intInt)
                intInt = intInt + 1

            ElseIf TypeOf objTmp Is Splitter Then
                CType(objTmp, Splitter).SplitPosition = clsArr.arrInt(intInt)
                intInt = intInt + 1

            ElseIf TypeOf objTmp Is TabControl Then
                CType(objTmp, TabControl).SelectedIndex = clsArr.arrInt(intInt)
                intInt = intInt + 1

            ElseIf TypeOf objTmp Is Control Then
                ' Matched by exact type name, as in Save.
                Select Case objTmp.GetType().Name
                    Case "MIComboBox"
                        Try
                            ' Uses the same bound test as for ComboBox, checked against the
                            ' control's ItemsCount.
                            If objTmp.ItemsCount - 1 >= clsArr.arrInt(intInt) Then objTmp.SetSelectedIndex(clsArr.arrInt(intInt))
                        Catch ex As ArgumentOutOfRangeException
                            WriteError(ex, "CommonClasses.Serialization.Restore")
                        End Try
                        intInt = intInt + 1
                    Case "MIDockableToolBar"
                        objTmp.Tag = clsArr.arrLst(intLst)
                        intLst = intLst + 1
                        ' When the stored Dock value cannot be converted, Dock is set to 0 and the
                        ' integer cursor stays where it is.
                        Try
                            objTmp.Dock = CInt(clsArr.arrInt(intInt))
                            intInt = intInt + 1
                        Catch ex As InvalidCastException
                            objTmp.Dock = 0
                        End Try
                        ' Location is applied before the two sizes, so the screen check below
                        ' works on the restored Size.
                        objTmp.Location = clsArr.arrLct(intLct)
                        intLct = intLct + 1

                        ' The first Size slot is the dock size and the second is the current size,
                        ' in the order Save wrote them.
                        objTmp.SetDockSize(clsArr.arrSze(intSze))
                        intSze = intSze + 1
                        objTmp.Size = clsArr.arrSze(intSze)
                        intSze = intSze + 1

                        ' Clamps to the primary screen in the same way as for forms.
                        scrMainScreen = Screen.PrimaryScreen

                        'Left
                        If objTmp.Location.X < 0 Then objTmp.Location = New Point(0, objTmp.Location.Y)
                        'Top
                        If objTmp.Location.Y < 0 Then objTmp.Location = New Point(objTmp.Location.X, 0)
                        'Width
                        If objTmp.Location.X + objTmp.Width > scrMainScreen.Bounds.Width Then
                            If scrMainScreen.Bounds.Width < objTmp.Width Then objTmp.Width = scrMainScreen.Bounds.Width
                            objTmp.Location = New Point(scrMainScreen.Bounds.Width - objTmp.Width, objTmp.Location.Y)
                        End If
                        'Height
                        If objTmp.Location.Y + objTmp.Height > scrMainScreen.Bounds.Height Then
                            If scrMainScreen.Bounds.Height < objTmp.Height Then objTmp.Height = scrMainScreen.Bounds.Height
                            objTmp.Location = New Point(objTmp.Location.X, scrMainScreen.Bounds.Height - objTmp.Height)
                        End If

                    Case "MIDataGridViewer"
                        objTmp.Tag = clsArr.arrLst(intLst)
                        intLst = intLst + 1
                    Case "MITaskPane"
                        objTmp.Tag = clsArr.arrLst(intLst)
                        intLst = intLst + 1
                        ' CBool turns the stored -1 back into True and 0 into False.
                        objTmp.Visible = CBool(clsArr.arrInt(intInt))
                        intInt = intInt + 1
                    Case Else
                        'принадлежие на RepGenerator
                        Select Case objTmp.ControlType
                            Case "Calendar"
                                objTmp.Tag = clsArr.arrStr(intStr)
                                intStr = intStr + 1
                            Case "ComboBox"
                                Try
                                    If objTmp.ItemsCount - 1 >= clsArr.arrInt(intInt) Then objTmp.SetSelectedIndex(clsArr.arrInt(intInt))
                                Catch ex As ArgumentOutOfRangeException
                                    WriteError(ex, "CommonClasses.Serialization.Restore")
                                End Try
                                intInt = intInt + 1
                                objTmp.Tag = clsArr.arrStr(intStr)
                                intStr = intStr + 1
                            Case "PictureComboBox"
                                Continue For
                            Case "ToolBar"
                                ' The list, location and size are read first, the screen clamp
                                ' then runs on the restored size, and Dock is applied last.
                                objTmp.Tag = clsArr.arrLst(intLst)
                                intLst = intLst + 1
                                objTmp.Location = clsArr.arrLct(intLct)
                                intLct = intLct + 1
                                objTmp.Size = clsArr.arrSze(intSze)
                                intSze = intSze + 1

                                scrMainScreen = Screen.PrimaryScreen

                                'Left
                                If objTmp.Location.X < 0 Then objTmp.Location = New Point(0, objTmp.Location.Y)
                                'Top
                                If objTmp.Location.Y < 0 Then objTmp.Location = New Point(objTmp.Location.X, 0)
                                'Width
                                If objTmp.Location.X + objTmp.Width > scrMainScreen.Bounds.Width Then
                                    If scrMainScreen.Bounds.Width < objTmp.Width Then objTmp.Width = scrMainScreen.Bounds.Width
                                    objTmp.Location = New Point(scrMainScreen.Bounds.Width - objTmp.Width, objTmp.Location.Y)
                                End If
                                'Height
                                If objTmp.Location.Y + objTmp.Height > scrMainScreen.Bounds.Height Then
                                    If scrMainScreen.Bounds.Height < objTmp.Height Then objTmp.Height = scrMainScreen.Bounds.Height
                                    objTmp.Location = New Point(objTmp.Location.X, scrMainScreen.Bounds.Height - objTmp.Height)
                                End If

                                Try
                                    objTmp.Dock = CInt(clsArr.arrInt(intInt))
                                    intInt = intInt + 1
                                Catch ex As InvalidCastException
                                    objTmp.Dock = 0
                                End Try
                            ' Errors from SetIndex go to WriteError, and both cursors still
                            ' advance, so later controls stay aligned.
                            Case "ReportComboBox", "ReportUniversalComboBox"
                                Try
                                    objTmp.SetIndex(clsArr.arrInt(intInt))
                                Catch ex As ArgumentOutOfRangeException
                                    WriteError(ex, "CommonClasses.Serialization.Restore")
                                End Try
                                intInt = intInt + 1
                                objTmp.SetIncludeInSELECT = clsArr.arrBln(intBln)
                                intBln = intBln + 1
                            Case "ReportComparedTextBox"
                                ' SetIndex has no local Try here, and the restore loop is not
                                ' inside one, so an exception here reaches the caller and later
                                ' objects are not restored.
                                objTmp.SetIndex(clsArr.arrInt(intInt))
                                intInt = intInt + 1
                                objTmp.SetFilterText(clsArr.arrStr(intStr))
                                intStr = intStr + 1
                                objTmp.SetIncludeInSELECT(clsArr.arrBln(intBln))
                                intBln = intBln + 1
                            Case "ReportDateTextBox"
                                ' Reads the four string slots in the order Save wrote them: from
                                ' Text, from Tag, to Text, to Tag.
                                objTmp.GetDateControlFrom.Text = clsArr.arrStr(intStr)
                                intStr = intStr + 1
                                objTmp.GetDateControlFrom.Tag = clsArr.arrStr(intStr)
                                intStr = intStr + 1
                                objTmp.GetDateControlTo.Text = clsArr.arrStr(intStr)
                                intStr = intStr + 1
                                objTmp.GetDateControlTo.Tag = clsArr.arrStr(intStr)
                                intStr = intStr + 1
                                objTmp.SetIncludeInSELECT(clsArr.arrBln(intBln))
                                intBln = intBln + 1
                            Case "ReportDocumentNumberTextBox"
                                objTmp.SetDocumentNumberFrom(clsArr.arrStr(intStr))
                                intStr = intStr + 1
                                objTmp.SetDocumentNumberTo(clsArr.arrStr(intStr))
                                intStr = intStr + 1
                                objTmp.SetIncludeInSELECT(clsArr.arrBln(intBln))
                                intBln = intBln + 1
                            Case "ReportTextBox"
                                objTmp.SetFilterText(clsArr.arrStr(intStr))
                                intStr = intStr + 1
                                objTmp.SetIncludeInSELECT(clsArr.arrBln(intBln))
                                intBln = intBln + 1
                        End Select 'Принадлежие на RepGenerator
                End Select

            End If
        Next
    End Sub
#End Region

#Region "Serialization.Delete"
    ''' <summary>
    ''' Deletes every file directly inside the current index folder,
    ''' SerializationFolder\[DatabaseName\]SerializationIndex, leaving subfolders in place, and
    ''' reports progress through SetMDIPercent. Returns False when the folder does not exist or a
    ''' deletion fails; files removed before a failure stay removed.
    ''' </summary>
    Public Shared Function Delete(ByVal UserID As Integer) As Boolean
        Dim strFolder As String = SerializationFolder()
        Dim strDBName As String = DatabaseName()
        Dim strSerIndex As String = SerializationIndex().ToString()

        ' The path is built before the Try, so a failure while combining it, for example when
        ' SerializationFolder was never set, reaches the caller instead of returning False.
        Dim strRoot As String = strFolder
        If Not String.IsNullOrEmpty(strDBName) Then
            strRoot = System.IO.Path.Combine(strFolder, strDBName)
        End If
        strRoot = System.IO.Path.Combine(strRoot, strSerIndex)

        Try

            If Directory.Exists(strRoot) Then
                ' An empty folder skips the loop, still passes -1 to SetMDIPercent, and returns
                ' True.
                Dim strFiles() As String = Directory.GetFiles(strRoot)
                Dim fiFile As FileInfo
                Dim i As Integer

                ' For n files, progress is i / (n - 1) * 100, so 5 files report 0, 25, 50, 75 and
                ' 100. A single file reports 100 directly, since n - 1 would be 0.
                For i = 0 To strFiles.Length - 1
                    fiFile = New FileInfo(strFiles(i))
                    fiFile.Delete()
                    If strFiles.Length <> 1 Then
                        SetMDIPercent((CDbl(i) / CDbl(strFiles.Length - 1)) * 100.0)
                    Else
                        SetMDIPercent(100.0)
                    End If
                Next
                ' -1 is passed once the loop ends, and the Catch passes it as well on failure.
                SetMDIPercent(-1)
            Else
                Return False
            End If
        Catch ex As Exception
            SetMDIPercent(-1)
            WriteError(ex, "CommonClasses.Serialization.Delete")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Works like the first overload but removes only files matching searchPattern, a
    ''' Directory.GetFiles wildcard such as "*.bin". The path is built inside the Try here, so any
    ''' failure while building it returns False.
    ''' </summary>
    Public Shared Function Delete(ByVal UserID As Integer, ByVal searchPattern As String) As Boolean
        Try
            Dim strFolder As String = SerializationFolder()
            Dim strDBName As String = DatabaseName()
            Dim strSerIndex As String = SerializationIndex().ToString()

            Dim strRoot As String = strFolder
            If Not String.IsNullOrEmpty(strDBName) Then
                strRoot = Path.Combine(strFolder, strDBName)
            End If
            strRoot = Path.Combine(strRoot, strSerIndex)

            If Directory.Exists(strRoot) Then
                ' With no matches the loop does nothing, and the method still returns True.
                Dim strFiles() As String = Directory.GetFiles(strRoot, searchPattern)
                Dim fiFile As FileInfo
                Dim i As Integer

                For i = 0 To strFiles.Length - 1
                    fiFile = New FileInfo(strFiles(i))
                    fiFile.Delete()
                    If strFiles.Length <> 1 Then
                        SetMDIPercent((CDbl(i) / CDbl(strFiles.Length - 1)) * 100.0)
                    Else
                        SetMDIPercent(100.0)
                    End If
                Next
                SetMDIPercent(-1)
            Else
                Return False
            End If

        Catch ex As Exception
            SetMDIPercent(-1)
            WriteError(ex, "CommonClasses.Serialization.Delete")
            Return False
        End Try

        Return True
    End Function

#End Region
End Class
