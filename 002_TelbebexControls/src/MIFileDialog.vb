' A modal open/save file dialog that browses the process's current directory instead of keeping a
' path of its own. Each navigation step pushes the old directory onto HistoryStack, calls
' Directory.SetCurrentDirectory, then calls PopulateSaveInCombo, which rebuilds the "Save in"
' breadcrumb and calls PopulateListView to list that folder. The selected file type supplies
' Pattern and extensions, and these filter the listing. The upd flag stops the selection changes
' made during a rebuild from navigating a second time. btnOK_Click reads the typed text as a
' folder, a wildcard filter or a file name, depending on the text and on WindowType, and FileName
' resolves the result against the current directory.
Imports System.Text.RegularExpressions
Imports Telbebex.Common
Imports System.IO
Imports System.ComponentModel
Imports Telbebex.Resources.Dictionary

<Description("Telbebex File Dialog"), _
 ToolboxBitmapAttribute(GetType(System.Windows.Forms.FileDialog))> _
Public Class MIFileDialog

    ''' <summary>
    ''' Picks the button captions in Load and the branch that btnOK_Click takes; Save is 1 and Open
    ''' takes the next value, 2.
    ''' </summary>
    Public Enum WindowType As Byte
        [Save] = 1
        [Open]
    End Enum

    ''' <summary>
    ''' Direction toggled by clicking the Name column; Sort reads it both for the ListView order and
    ''' to decide whether folders or files are pulled to the top.
    ''' </summary>
    Private Enum SortType As Byte
        [Ascending] = 1
        [Descending]
    End Enum

#Region "Members"
    ''' <summary>
    ''' Typed text from the previous TextChanged, cut before any completed tail; completion only
    ''' happens while the text grows past this length, so Backspace never re-completes.
    ''' </summary>
    Private strOldText As String = String.Empty
    ''' <summary>
    ''' Folder the autocomplete searches; PopulateListView resets it to the listed folder, and
    ''' KeyPress moves it to the full path of the typed text once the part before the caret names an
    ''' existing directory.
    ''' </summary>
    Private ValidDirectory As String
    ''' <summary>
    ''' Built in TextChanged from the typed part after ValidDirectory plus "*" (files also get the
    ''' type's extension), then passed to GetDirectories and GetFiles.
    ''' </summary>
    Private DirectoryPattern As String
    Private FilePattern As String
    ''' <summary>
    ''' Raised while TextChanged writes the completed name back into the box, so the nested
    ''' TextChanged that this write fires does not try to complete again.
    ''' </summary>
    Private flNoUpdate As Boolean
    Private m_Action As WindowType
    ''' <summary>
    ''' Directories left by navigation; the Last Folder button pops them, and PopulateListView
    ''' enables that button only while the stack is non-empty.
    ''' </summary>
    Private HistoryStack As New Stack
    Private m_FormCaption As String
    ''' <summary>
    ''' Raw type patterns handed in through FileTypes; ExplainFileTypes rewrites the entries of this
    ''' same array into captions in place.
    ''' </summary>
    Private m_Types() As String
    ''' <summary>
    ''' Wildcard that PopulateListView passes to GetFiles when the type names at most one extension,
    ''' e.g. "*.txt"; a wildcard typed by the user replaces it.
    ''' </summary>
    Private Pattern As String
    ''' <summary>
    ''' Set by a left-button MouseDown and cleared by a right one, so only a left double click opens
    ''' a folder or accepts a file.
    ''' </summary>
    Private dblClick As Boolean
    ''' <summary>
    ''' When False, the next cbSaveIn selection change does not navigate; the handler sets it back
    ''' to True after every change, so each lowering covers one change.
    ''' </summary>
    Private upd As Boolean
    Private ins As Boolean
    Private chk As Boolean = True
    Private m_SortType As SortType
    ''' <summary>
    ''' Small images for the "Save in" items, in the order recent, desktop, documents, drive, open
    ''' folder, network; cbSaveIn_DrawItem picks them by these indices.
    ''' </summary>
    Private ilCombo As ImageList
    Private drvCount As Integer
    ''' <summary>
    ''' Item captured in BeforeLabelEdit; AfterLabelEdit reads its type column to choose between
    ''' folder and file handling.
    ''' </summary>
    Private editedItem As ListViewItem
    ''' <summary>
    ''' Free "New Folder" name chosen by CreateNewFolder; AfterLabelEdit puts it back, and creates
    ''' that folder, when the edited name is rejected.
    ''' </summary>
    Private OldName As String
    Private FoldersCount, FilesCount As Integer
    ''' <summary>
    ''' True from CreateNewFolder until the next AfterLabelEdit; it tells AfterLabelEdit to create
    ''' the folder rather than rename an existing one.
    ''' </summary>
    Private CreateDirectory As Boolean
    ''' <summary>
    ''' Shared, so the last constructed dialog sets it for every instance; it is the fallback start
    ''' folder and the target of the product button.
    ''' </summary>
    Private Shared m_appPath As String
    Private m_DefaultFileName As String = String.Empty

    ''' <summary>
    ''' State file shared by Serialization.Restore in Load and Serialization.Save in Closing; the
    ''' last folder travels through cbSaveIn.Tag.
    ''' </summary>
    Private Const SerializationFileName As String = "FilesDialog.dat"
    ''' <summary>
    ''' Maps a file extension to its index in the small image list, so each extension's icon is
    ''' added once; the list is not cleared between listings, so stored indices stay valid.
    ''' </summary>
    Private iconsIndex As New System.Collections.Generic.Dictionary(Of String, Integer)
    ''' <summary>
    ''' Split from the selected type caption, e.g. "*.xls;*.xlsx" gives {"*.xls","*.xlsx"}; more
    ''' than one entry makes PopulateListView filter by extension instead of by Pattern.
    ''' </summary>
    Private extensions() As String
    ''' <summary>
    ''' Caption of the last file-type entry; it is compared literally in several handlers, so every
    ''' use must match this text exactly.
    ''' </summary>
    Private Const ALL_FILES As String = "All Files (*.*)"
    ''' <summary>
    ''' Text of the fourth quick-navigation button; set through ProductCaption before the dialog
    ''' loads.
    ''' </summary>
    Private Shared m_productCaption As String = "Application"
#End Region

    ''' <summary>
    ''' Designer constructor; it leaves the action, caption and application path unset.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Resources and culture-specific resizing are applied after InitializeComponent, so they
    ''' adjust the designed layout rather than being overwritten by it.
    ''' </summary>
    Public Sub New(ByVal act As WindowType, ByVal frmCaption As String, ByVal AppPath As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ApplyResources(Me)

        m_FormCaption = frmCaption
        m_appPath = AppPath

        m_Action = act

        LocalizeControlsByLanguage()
    End Sub

    ''' <summary>
    ''' Order matters: Restore runs first so cbSaveIn.Tag can hold the saved folder, the image lists
    ''' exist before any listing, and the file types are set before PopulateSaveInCombo lists the
    ''' first folder.
    ''' </summary>
    Private Sub MIFileDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Serialization.Restore(SerializationFileName, Me, cbSaveIn, lvFiles)

        If m_Action = WindowType.Open Then
            lblSaveIn.Text = GetResource("strLookIn")
            btnSave.Text = GetResource("strOpen")
        End If

        m_SortType = SortType.Ascending

        InitListView()
        InitImageListsAndToolBars()

        ' An empty Tag (no saved folder yet) starts in the application path.
        If CStr(cbSaveIn.Tag) = "" Then
            Directory.SetCurrentDirectory(m_appPath)
        Else
            ' Any failure to re-enter the saved folder, such as a removed drive, falls back to the
            ' application path.
            Try
                Directory.SetCurrentDirectory(CStr(cbSaveIn.Tag))
            Catch ex As DirectoryNotFoundException
                Directory.SetCurrentDirectory(m_appPath)
            Catch ex As IO.FileNotFoundException
                Directory.SetCurrentDirectory(m_appPath)
            Catch ex As Exception
                Directory.SetCurrentDirectory(m_appPath)
            End Try
        End If

        lvFiles.Sorting = SortOrder.Ascending
        ' upd is still False here, so selecting the first type sets Pattern and extensions without
        ' listing; PopulateSaveInCombo below lists the folder once.
        PopulateFileTypeCombo()

        ' Lets the combo rebuild navigate normally.
        upd = True
        PopulateSaveInCombo()

        ' For "Text Files (*.txt)" this gives "*.txt"; for ALL_FILES, GetPattern finds no
        ' extension and Pattern becomes "*", which still matches every file.
        Pattern = "*" & GetPattern(cbSaveAsType.SelectedItem.ToString)

        ' A blank or all-space default name is ignored.
        If m_DefaultFileName.Trim <> "" Then
            tbFileName.Text = m_DefaultFileName.Trim
        End If

        Me.Text = m_FormCaption

        ' The window icon comes from the skin when skinning is on, otherwise from the embedded
        ' bitmap resource.
        If SkinManager.ApplySkin Then
            Icon = Icon.FromHandle(New Bitmap(SkinManager.GetSmallIcon("OpenDatabase")).GetHicon)
        Else
            Dim loader As New System.Resources.ResourceManager(GetType(MIFileDialog))
            Icon = Icon.FromHandle(New Bitmap(DirectCast(loader.GetObject("OpenDatabase.png"), System.Drawing.Bitmap)).GetHicon)
        End If
    End Sub

    ''' <summary>
    ''' Widens the layout for some UI languages, chosen by the two-letter code of the resource
    ''' culture: "hy" by 55 pixels, "ka" and "sr" by 20, while "tk" widens both buttons by 10,
    ''' narrows the type and name fields by 10 and moves the buttons 10 to the left; other languages
    ''' keep the designed layout.
    ''' </summary>
    Private Sub LocalizeControlsByLanguage()
        Select Case Telbebex.Resources.Dictionary.Culture.TwoLetterISOLanguageName.ToLower
            Case "hy"
                LocalizeControlsByLanguage(55)
            Case "ka", "sr"
                LocalizeControlsByLanguage(20)
            Case "tk"
                'move buttons 
                'save
                With btnSave
                    .Width += 10
                End With
                'cancel
                With btnCancel
                    .Width += 10
                End With
                With cbSaveAsType
                    .Width -= 10
                End With
                With tbFileName
                    .Width -= 10
                End With
                btnSave.Location = New Point(btnSave.Location.X - 10, btnSave.Location.Y)
                btnCancel.Location = New Point(btnCancel.Location.X - 10, btnCancel.Location.Y)
        End Select
    End Sub

    ''' <summary>
    ''' Grows the form, quick bar and label by shiftX, moves the combo, top toolbar and list right
    ''' by shiftX and narrows the list by the same amount; with shiftX 20 the list starts 20 pixels
    ''' further right and its right edge stays put.
    ''' </summary>
    Private Sub LocalizeControlsByLanguage(ByVal shiftX As Integer)
        Width += shiftX
        With tlbrQuickNavigation
            .Width += shiftX
        End With

        With lblSaveIn
            .Width += shiftX
        End With

        cbSaveIn.Location = New Point(cbSaveIn.Location.X + shiftX, cbSaveIn.Location.Y)
        tlbrTopNavigation.Location = New Point(tlbrTopNavigation.Location.X + shiftX, _
                                               tlbrTopNavigation.Location.Y)
        lvFiles.Location = New Point(lvFiles.Location.X + shiftX, lvFiles.Location.Y)
        With lvFiles
            .Width -= shiftX
        End With
    End Sub

    ''' <summary>
    ''' Every activation returns focus to the name box, so typing goes straight to the name or the
    ''' autocomplete.
    ''' </summary>
    Private Sub MIFileDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        tbFileName.Focus()
    End Sub

    ''' <summary>
    ''' Builds the three image lists from embedded resources; the insertion order is the index
    ''' contract used by the toolbar buttons and by cbSaveIn_DrawItem.
    ''' </summary>
    Private Sub InitImageListsAndToolBars()

        Dim cImageList As New System.Windows.Forms.ImageList
        cImageList.ColorDepth = ColorDepth.Depth32Bit
        cImageList.ImageSize = New System.Drawing.Size(32, 32)

        Dim icoStream As Stream
        Dim curIcon As Icon

        icoStream = [GetType]().Assembly.GetManifestResourceStream("Recent Documents.ico")
        curIcon = New Icon(icoStream)
        cImageList.Images.Add(curIcon)

        icoStream = [GetType]().Assembly.GetManifestResourceStream("Desktop.ico")
        curIcon = New Icon(icoStream)
        cImageList.Images.Add(curIcon)

        icoStream = [GetType]().Assembly.GetManifestResourceStream("My Documents.ico")
        curIcon = New Icon(icoStream)
        cImageList.Images.Add(curIcon)

        icoStream = [GetType]().Assembly.GetManifestResourceStream("App Folder.ico")
        curIcon = New Icon(icoStream)
        cImageList.Images.Add(curIcon)

        ' Quick-bar buttons 0 to 3 match the cases in tlbrQuickNavigation_ButtonClick.
        tlbrQuickNavigation.Buttons(0).Text = Telbebex.Resources.Dictionary.GetResource("strRecent")
        tlbrQuickNavigation.Buttons(0).ImageIndex = 0

        tlbrQuickNavigation.Buttons(1).Text = Telbebex.Resources.Dictionary.GetResource("strDesktop")
        tlbrQuickNavigation.Buttons(1).ImageIndex = 1

        tlbrQuickNavigation.Buttons(2).Text = Telbebex.Resources.Dictionary.GetResource("strDocuments")
        tlbrQuickNavigation.Buttons(2).ImageIndex = 2

        ' The fourth button shows ProductCaption rather than a resource string.
        tlbrQuickNavigation.Buttons(3).Text = m_productCaption
        tlbrQuickNavigation.Buttons(3).ImageIndex = 3

        tlbrQuickNavigation.ImageList = cImageList

        Dim cTopImageList As New System.Windows.Forms.ImageList
        cTopImageList.ColorDepth = ColorDepth.Depth32Bit
        cTopImageList.ImageSize = New System.Drawing.Size(16, 16)

        icoStream = [GetType]().Assembly.GetManifestResourceStream("Last Folder.png")
        cTopImageList.Images.Add(Image.FromStream(icoStream))

        icoStream = [GetType]().Assembly.GetManifestResourceStream("Up Level.ico")
        curIcon = New Icon(icoStream)
        cTopImageList.Images.Add(curIcon)

        icoStream = [GetType]().Assembly.GetManifestResourceStream("New Folder.ico")
        curIcon = New Icon(icoStream)
        cTopImageList.Images.Add(curIcon)

        icoStream = [GetType]().Assembly.GetManifestResourceStream("View Menu.ico")
        curIcon = New Icon(icoStream)
        cTopImageList.Images.Add(curIcon)

        ' Top buttons are last folder, up one level, new folder and view menu;
        ' tlbrTopNavigation_ButtonClick and PopulateListView address them by these indices.
        tlbrTopNavigation.Buttons(0).ImageIndex = 0

        tlbrTopNavigation.Buttons(1).ImageIndex = 1

        tlbrTopNavigation.Buttons(2).ImageIndex = 2

        tlbrTopNavigation.Buttons(3).ImageIndex = 3

        tlbrTopNavigation.ImageList = cTopImageList

        ' ilCombo order must stay recent, desktop, documents, drive, open folder, network, because
        ' cbSaveIn_DrawItem uses the indices 0 to 5.
        ilCombo = New ImageList
        ilCombo.ColorDepth = ColorDepth.Depth32Bit
        ilCombo.ImageSize = New System.Drawing.Size(16, 16)

        icoStream = [GetType]().Assembly.GetManifestResourceStream("Recent Documents-combo.ico")
        curIcon = New Icon(icoStream)
        ilCombo.Images.Add(curIcon)

        icoStream = [GetType]().Assembly.GetManifestResourceStream("Desktop-combo.ico")
        curIcon = New Icon(icoStream)
        ilCombo.Images.Add(curIcon)

        icoStream = [GetType]().Assembly.GetManifestResourceStream("My Documents-combo.ico")
        curIcon = New Icon(icoStream)
        ilCombo.Images.Add(curIcon)

        icoStream = [GetType]().Assembly.GetManifestResourceStream("Drive.ico")
        curIcon = New Icon(icoStream)
        ilCombo.Images.Add(curIcon)

        icoStream = [GetType]().Assembly.GetManifestResourceStream("Open Folder.ico")
        curIcon = New Icon(icoStream)
        ilCombo.Images.Add(curIcon)

        icoStream = [GetType]().Assembly.GetManifestResourceStream("Network Places-combo.ico")
        curIcon = New Icon(icoStream)
        ilCombo.Images.Add(curIcon)


        ' Update toolbar tooltip strings with translations
        tlbtnLastFolder.ToolTipText = Telbebex.Resources.Dictionary.GetResource("strLastFolderTooltipText")
        tlbtnUpOneLevel.ToolTipText = Telbebex.Resources.Dictionary.GetResource("strUpOneLevelTooltipText")
        tlbtnNewFolder.ToolTipText = Telbebex.Resources.Dictionary.GetResource("strNewFolderTooltipText")
        tlbtnViewMenu.ToolTipText = Telbebex.Resources.Dictionary.GetResource("strViewMenuTooltipText")

        QuickRecent.ToolTipText = Telbebex.Resources.Dictionary.GetResource("strQuickRecentTooltipText")
        QuickDesktop.ToolTipText = Telbebex.Resources.Dictionary.GetResource("strQuickDesktopTooltipText")
        QuickDocuments.ToolTipText = Telbebex.Resources.Dictionary.GetResource("strQuickDocumentsTooltipText")
        QuickProduct.ToolTipText = Telbebex.Resources.Dictionary.GetResource("strQuickProductTooltipText")

        curIcon.Dispose()
    End Sub

    ''' <summary>
    ''' Enter in the name box runs the same path as the OK button.
    ''' </summary>
    Private Sub tbFileName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbFileName.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnOK_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Tests the typed text in order: empty, an existing directory (navigate), a wildcard (filter),
    ''' then Open or Save handling; setting DialogResult to OK closes the modal dialog, and every
    ''' other path leaves it open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If tbFileName.Text.Trim = "" Then
            tbFileName.SelectAll()
            tbFileName.Focus()
            Exit Sub
        End If

        Busy(True)
        If Directory.Exists(tbFileName.Text) Then
            ' "C:" becomes "C:\" so SetCurrentDirectory goes to the drive root and not to the
            ' drive's own current folder.
            If Not tbFileName.Text.Substring(tbFileName.Text.Length - 1, 1) <> ":" Then tbFileName.Text &= "\"
            HistoryStack.Push(Directory.GetCurrentDirectory)
            Directory.SetCurrentDirectory(tbFileName.Text)
            upd = True
            PopulateSaveInCombo()
            tbFileName.Focus()
            tbFileName.SelectAll()
            Busy(False)
        ElseIf tbFileName.Text.IndexOf("*") > -1 Or tbFileName.Text.IndexOf("?") > -1 Then
            ' A filter may hold only ASCII letters, digits, dot, underscore, whitespace, "*" and
            ' "?"; anything else is reported and the dialog stays as it was.
            Dim rgxName As New Regex("^([abcdefghijklmnopqrstuvwxyzzABCDEFGHIJKLMNOPQRSTUVWXYZZ0123456789\._\s\*\?]*)$")
            If Not rgxName.IsMatch(tbFileName.Text) Then
                MIMessageBox.Show(GetResource("strInvalidFileName"), GetResource("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Stop)
                tbFileName.Focus()
                Busy(False)
                Exit Sub
            End If
            ' upd is lowered around SetPattern so a type change it makes does not list the folder;
            ' PopulateSaveInCombo below lists it once. Typing "rep*" while "Text Files (*.txt)" is
            ' selected leaves one extension, so GetFiles("rep*") lists every file starting with
            ' "rep".
            Pattern = tbFileName.Text
            upd = False
            SetPattern()
            upd = True

            If Pattern.IndexOf("\") > -1 Then
                Dim sPath As String = ""

                Dim Count As Integer
                ' Scans from the end for the last backslash, so "C:\temp\*.log" splits into sPath
                ' "C:\temp" and Pattern "*.log".
                For Count = Pattern.Length - 1 To 0 Step -1
                    If Pattern.Substring(Count, 1) = "\" Then
                        sPath = Pattern.Substring(0, Count)
                        Pattern = Pattern.Substring(Count + 1)
                        Exit For
                    End If
                Next

                ' Same drive-root rule as above: "C:" becomes "C:\".
                If sPath.Substring(sPath.Length - 1, 1) = ":" Then sPath &= "\"
                Try
                    HistoryStack.Push(Directory.GetCurrentDirectory)
                    Directory.SetCurrentDirectory(sPath)
                Catch ex As IO.FileNotFoundException
                    ErrorReport.ShowError(ex, "MIFileDialog.btnOK_Click", GetResource("strFileNotExists"))
                    Busy(False)
                    Exit Sub
                End Try
                upd = False
                SetPattern()
            End If
            upd = True
            PopulateSaveInCombo()
            tbFileName.Focus()
            tbFileName.SelectAll()
            Busy(False)
        ElseIf m_Action = WindowType.Open Then
            ' Open accepts the name as typed or with the selected type's extension, so "report"
            ' with "(*.txt)" selected finds report.txt; relative names resolve against the current
            ' directory.
            If Not File.Exists(tbFileName.Text) And Not File.Exists(tbFileName.Text & GetPattern(cbSaveAsType.SelectedItem.ToString)) Then
                MIMessageBox.Show(GetResource("strFileNotExists"), GetResource("strErrorCaption"), Telbebex.Controls.MIMessageBox.MIMessageBoxButtons.OK, Telbebex.Controls.MIMessageBox.MIMessageBoxIcon.Warning)
            Else
                ' The extension is appended only when the name has no dot and a specific type is
                ' selected, so FileName then points at the file that was found.
                If tbFileName.Text.IndexOf(".") = -1 AndAlso CStr(cbSaveAsType.SelectedItem) <> ALL_FILES Then
                    tbFileName.Text &= GetPattern(cbSaveAsType.SelectedItem.ToString)
                End If
                DialogResult = DialogResult.OK
            End If
            Busy(False)
        ElseIf m_Action = WindowType.Save Then
            ' Save branch: validates the bare name, strips a matching extension, adds it back once
            ' and asks before overwriting.
            Dim enteredName As String = tbFileName.Text.Trim()
            Dim extension As String = GetPattern(cbSaveAsType.SelectedItem.ToString())

            Dim invalidPathChars() As Char = System.IO.Path.GetInvalidPathChars
            Dim invalidFileNameChars() As Char = System.IO.Path.GetInvalidFileNameChars

            ' Backslash and colon are invalid file-name characters, so Save accepts only a bare
            ' name, saved in the current directory.
            If enteredName.IndexOfAny(invalidFileNameChars) > -1 OrElse enteredName.IndexOfAny(invalidPathChars) > -1 Then
                MIMessageBox.Show( _
                    GetResource("strInvalidCharactersFile"), _
                    GetResource("strErrorCaption"), _
                    MIMessageBox.MIMessageBoxButtons.OK, _
                    MIMessageBox.MIMessageBoxIcon.Warning)
                tbFileName.SelectAll()
                tbFileName.Focus()
                Busy(False)
                Exit Sub
            End If
            ' A name made only of an extension, such as ".txt", has an empty base name and is sent
            ' back for editing.
            If System.IO.Path.GetFileNameWithoutExtension(enteredName).Trim.Length = 0 Then
                tbFileName.SelectAll()
                tbFileName.Focus()
                Busy(False)
                Exit Sub
            End If
            ' A typed extension equal to the selected one is removed so it is added only once:
            ' "data.csv" with CSV selected becomes "data" and then "data.csv", while "data.bak"
            ' becomes "data.bak.csv"; with All Files the extension is empty and the name is kept.
            If extension <> String.Empty AndAlso _
                       extension = System.IO.Path.GetExtension(enteredName) Then
                enteredName = System.IO.Path.GetFileNameWithoutExtension(enteredName)
            End If
            'Any file with extension
            If File.Exists(enteredName & extension) Then
                ' Overwrite goes ahead only when the box returns OK. Any other answer keeps the
                ' dialog open with the name unchanged.
                If MIMessageBox.Show(IO.Path.Combine(Directory.GetCurrentDirectory, enteredName) & GetResource("strFileExist1") & vbCrLf & GetResource("strFileExist2"), _
                                   GetResource("strWarning"), _
                                   MIMessageBox.MIMessageBoxButtons.OKCancel, _
                                   MIMessageBox.MIMessageBoxIcon.Warning, _
                                   MIMessageBox.MessageBoxDefaultButtonEx.Button1) = Telbebex.Controls.MIMessageBox.DialogResult.OK Then
                    DialogResult = DialogResult.OK
                Else
                    Busy(False)
                    Exit Sub
                End If
            End If

            ' The final name, extension included, is written back because FileName reads the box
            ' after the dialog closes.
            tbFileName.Text = enteredName & extension
            DialogResult = DialogResult.OK
            Busy(False)
        Else
            Busy(False)
        End If
    End Sub

    ''' <summary>
    ''' "*.*" selects ALL_FILES; any other Pattern selects the type whose caption, prefixed with
    ''' "*", equals it. Selecting a type fires cbSaveAsType_SelectedIndexChanged, which recomputes
    ''' Pattern from that caption.
    ''' </summary>
    Private Sub SetPattern()
        If Pattern = "*.*" Then
            chk = False
            cbSaveAsType.SelectedItem = ALL_FILES
            tbFileName.Focus()
            tbFileName.SelectAll()
            Exit Sub
        Else
            Dim i As Integer
            For i = 0 To cbSaveAsType.Items.Count - 1
                If "*" & CType(cbSaveAsType.Items(i), String) = Pattern Then
                    chk = False
                    cbSaveAsType.SelectedIndex = i
                    tbFileName.Focus()
                    tbFileName.SelectAll()
                    Exit Sub
                End If
            Next
        End If
    End Sub

#Region "Methods"


    ''' <summary>
    ''' Both image lists begin with the file image at index 0 and the folder image at 1;
    ''' PopulateListView and CreateNewFolder fall back to these indices and append shell icons after
    ''' them. The third column (SubItems(2)) holds "File" or "File Folder", which the sort, delete,
    ''' edit and key handlers compare as literal text.
    ''' </summary>
    Private Sub InitListView()
        Dim cSmallImageList As New ImageList
        Dim cLargeImageList As New ImageList
        lvFiles.SmallImageList = cSmallImageList
        cSmallImageList.ImageSize = New System.Drawing.Size(16, 16)
        cSmallImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Dim icoStream As Stream = [GetType]().Assembly.GetManifestResourceStream("File.ico")
        cSmallImageList.Images.Add(Image.FromStream(icoStream))
        icoStream = [GetType]().Assembly.GetManifestResourceStream("Closed Folder Big.ico")
        cSmallImageList.Images.Add(Image.FromStream(icoStream))
        lvFiles.LargeImageList = cLargeImageList
        cLargeImageList.ImageSize = New System.Drawing.Size(32, 32)
        cLargeImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        icoStream = [GetType]().Assembly.GetManifestResourceStream("File.ico")
        cLargeImageList.Images.Add(Image.FromStream(icoStream))
        icoStream = [GetType]().Assembly.GetManifestResourceStream("Closed Folder Big.ico")
        cLargeImageList.Images.Add(Image.FromStream(icoStream))
        icoStream.Close()
        lvFiles.Columns.Add(GetResource("strName"), 150, HorizontalAlignment.Left)
        lvFiles.Columns.Add(GetResource("strViewSize"), 70, HorizontalAlignment.Right)
        lvFiles.Columns.Add(GetResource("strViewType"), 80, HorizontalAlignment.Left)
        lvFiles.Columns.Add(GetResource("strViewModified"), 130, HorizontalAlignment.Left)
    End Sub

    ''' <summary>
    ''' Rebuilds the combo from scratch: recent, desktop and documents at fixed indices 0 to 2, one
    ''' item per logical drive, then breadcrumb items for the current directory. The item matching
    ''' the current directory is selected with upd False and its folder is listed directly.
    ''' </summary>
    Private Sub PopulateSaveInCombo()
        Dim i, m, n, a As Integer

        cbSaveIn.Items.Clear()

        cbSaveIn.Items.Add(New SaveInComboItem(Environment.GetFolderPath(Environment.SpecialFolder.Recent), "My Recent Documents"))

        cbSaveIn.Items.Add(New SaveInComboItem(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), "Desktop"))

        cbSaveIn.Items.Add(New SaveInComboItem(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "My Documents"))

        Dim drv As IEnumerator = Directory.GetLogicalDrives.GetEnumerator
        While drv.MoveNext
            drvCount += 1
            cbSaveIn.Items.Add(New SaveInComboItem(CType(drv.Current, String), CType(drv.Current, String)))
        End While
        Dim curFolder As New SaveInComboItem

        ' If current directory is FS directory other than driver root directory 
        If Directory.GetCurrentDirectory.Length > 3 Then
            ' If it is the recent documents folder
            If Directory.GetCurrentDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Recent) Then
                ' Special folders are selected by their fixed index, and no breadcrumb items are
                ' added under them.
                upd = False
                cbSaveIn.SelectedIndex = 0
                PopulateListView(Directory.GetCurrentDirectory)

                ' If it is the desktop folder
            ElseIf Directory.GetCurrentDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) Then
                upd = False
                cbSaveIn.SelectedIndex = 1
                PopulateListView(Directory.GetCurrentDirectory)

                ' If it is My Documents folder
            ElseIf Directory.GetCurrentDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal) Then
                upd = False
                cbSaveIn.SelectedIndex = 2
                PopulateListView(Directory.GetCurrentDirectory)
            Else
                ' If it is network directory
                If Directory.GetCurrentDirectory.Substring(0, 2) = "\\" Then
                    ' "\\server\share\a" splits to {"server","share","a"}. The share item then
                    ' gets FullPath "\\server\share" and the text "share on server", indented five
                    ' spaces; "a" gets "\\server\share\a\".
                    Dim arrPath() As String = Directory.GetCurrentDirectory.Substring(2).Split("\")
                    ' The network entry has an empty FullPath, so cbSaveIn_SelectedIndexChanged
                    ' does not change directory when it is chosen.
                    cbSaveIn.Items.Add(New SaveInComboItem("", "My Network Places"))
                    curFolder = New SaveInComboItem
                    curFolder.FullPath = "\\" & Path.Combine(arrPath(0), arrPath(1))
                    curFolder.Text = Space(5) & arrPath(1) & " on " & arrPath(0)
                    curFolder.Spaces = Space(5)
                    cbSaveIn.Items.Add(curFolder)
                    ' Each deeper UNC level is indented five more spaces, and its FullPath ends
                    ' with a backslash.
                    For i = 2 To arrPath.GetUpperBound(0)
                        curFolder = New SaveInComboItem
                        curFolder.Spaces = Space(i * 5)
                        curFolder.Text = Space(i * 5) & arrPath(i)
                        curFolder.FullPath = "\\"
                        For n = 0 To i
                            curFolder.FullPath &= arrPath(n) & "\"
                        Next
                        cbSaveIn.Items.Add(curFolder)
                    Next

                    upd = False
                    cbSaveIn.SelectedItem = curFolder
                    PopulateListView(Directory.GetCurrentDirectory)

                    ' If it is local directory
                Else
                    ' Finds the drive item whose text equals the current root, ignoring case, and
                    ' inserts one item per folder level right after it. For "C:\Data\Reports" the
                    ' split is {"C:","Data","Reports"}, giving "     Data" (C:\Data\) and "
                    ' Reports" (C:\Data\Reports\), and the latter is selected.
                    For i = 0 To cbSaveIn.Items.Count - 1
                        ' If current directory is on this driver
                        If CType(cbSaveIn.Items(i), SaveInComboItem).Text.ToLowerInvariant = Path.GetPathRoot(Directory.GetCurrentDirectory).ToLowerInvariant Then
                            m = i + 1
                            ' Make an entry in the Save In combo box for each subfolder in current folder
                            For n = 1 To SplittedDirs(Directory.GetCurrentDirectory).GetUpperBound(0)
                                ' Create an item for the ~n level subfolder
                                curFolder = New SaveInComboItem
                                ' Assemble full path
                                For a = 0 To n
                                    curFolder.FullPath &= SplittedDirs(Directory.GetCurrentDirectory)(a) & "\"
                                Next
                                ' Set the indent to the size of 5 spaces for n level subfolder
                                curFolder.Spaces = Space(n * 5)
                                ' Set the text of the item
                                curFolder.Text = Space(n * 5) & SplittedDirs(Directory.GetCurrentDirectory)(n)
                                cbSaveIn.Items.Insert(m, curFolder)
                                m = m + 1
                                ' Make the ~n level subfolder the selected folder in the combo
                                If n = SplittedDirs(Directory.GetCurrentDirectory).GetUpperBound(0) Then
                                    ' upd is False so that selecting the item does not trigger a
                                    ' second navigation. The list is filled explicitly below.
                                    upd = False
                                    cbSaveIn.SelectedItem = curFolder
                                End If
                            Next
                            ' Lists through the selected item's FullPath, which carries a trailing
                            ' backslash.
                            PopulateListView(CType(cbSaveIn.SelectedItem, SaveInComboItem).FullPath)
                            Exit For
                        End If
                    Next
                End If
            End If
        Else
            ' If current directory is the driver root directory 
            Dim prevFolder As New SaveInComboItem
            ' Drive roots such as "C:\" (3 characters) land here and match a drive item's
            ' FullPath; Exit Sub skips the Desktop check below.
            For Each prevFolder In cbSaveIn.Items
                If prevFolder.FullPath.ToLowerInvariant = Directory.GetCurrentDirectory.ToLowerInvariant Then
                    upd = False
                    cbSaveIn.SelectedItem = prevFolder
                    PopulateListView(prevFolder.FullPath)
                    Exit Sub
                End If
            Next
        End If

        ' If desktop selected in combo
        If Not IsNothing(cbSaveIn.SelectedItem) AndAlso CType(cbSaveIn.SelectedItem, SaveInComboItem).Text = "Desktop" Then
            tlbrTopNavigation.Buttons(1).Enabled = False
        Else
            tlbrTopNavigation.Buttons(1).Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Enters fullpath, lists subfolders and then the files that pass the type filter, records
    ''' ValidDirectory and sorts with folders first. A bad path shows a not-found message, other
    ''' failures go to ErrorReport, and Busy is always cleared in Finally.
    ''' </summary>
    Private Sub PopulateListView(ByVal fullpath As String)
        Try
            Busy(True)
            Dim strCurDir As String
            Dim cListItem As ListViewItem

            lvFiles.Items.Clear()

            ' Set Last Folder button
            If HistoryStack.Count Then
                tlbrTopNavigation.Buttons(0).Enabled = True
            Else
                tlbrTopNavigation.Buttons(0).Enabled = False
            End If

            Directory.SetCurrentDirectory(fullpath)
            strCurDir = Directory.GetCurrentDirectory

            ' Set Up One Level button
            If strCurDir = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) Then
                tlbrTopNavigation.Buttons(1).Enabled = False
            Else
                tlbrTopNavigation.Buttons(1).Enabled = True
            End If

            lvFiles.SmallImageList.ImageSize = New System.Drawing.Size(20, 20)

            ' Add directories
            Dim curDir As New DirectoryInfo(strCurDir)
            Dim files() As FileInfo
            For Each subDir As DirectoryInfo In curDir.GetDirectories("*.*", SearchOption.TopDirectoryOnly)
                ' The image index is the list count before the folder's own shell icon is added
                ' below, so it points at that icon. Without a shell icon the folder gets the
                ' dialog's own folder image (index 1, as a new folder does).
                Dim folderIcon As Bitmap = NativeMethods.GetShellIcon(subDir.FullName)
                cListItem = New ListViewItem(subDir.Name, If(folderIcon Is Nothing, 1, lvFiles.SmallImageList.Images.Count))
                cListItem.SubItems.Add("")
                cListItem.SubItems.Add("File Folder")
                ' Folders show their last access time in the modified column; files show their
                ' last write time.
                cListItem.SubItems.Add(subDir.LastAccessTime.ToString(Common.CommonModule.SystemDTFI))
                If folderIcon IsNot Nothing Then lvFiles.SmallImageList.Images.Add(folderIcon)
                lvFiles.Items.Add(cListItem)
            Next

            ' With several extensions, every file is fetched and kept when its lowercased
            ' extension occurs in the comma-joined list, e.g. ".csv" in
            ' "*.xlsx,*.xls,*.csv,*.txt".
            If extensions.Length > 1 Then
                Dim allowedExtensions As String = String.Join(",", extensions)
                files = Array.FindAll(Of FileInfo)(curDir.GetFiles("*.*"), _
                                                     Function(s As FileInfo) _
                                                         allowedExtensions.Contains(s.Extension.ToLowerInvariant))
            Else
                ' One extension, including "*.*" for All Files, uses Pattern directly in GetFiles.
                files = curDir.GetFiles(Pattern)
            End If

            Dim bmpIcon As Bitmap

            ' Add files 
            For Each fileItem As FileInfo In files

                ' The associated icon is tried first and the shell icon second; when both fail,
                ' nothing is cached, so the next file with that extension tries again and
                ' meanwhile uses index 0.
                If Not iconsIndex.ContainsKey(fileItem.Extension) Then

                    bmpIcon = System.Drawing.Icon.ExtractAssociatedIcon(fileItem.FullName)?.ToBitmap
                    If bmpIcon Is Nothing Then
                        ' we failed to load the icon from the file association
                        ' on most systems we have one or two default associations for .exe files
                        bmpIcon = NativeMethods.GetShellIcon(fileItem.FullName)
                    End If
                    If Not bmpIcon Is Nothing Then
                        iconsIndex.Add(fileItem.Extension, lvFiles.SmallImageList.Images.Count)
                        lvFiles.SmallImageList.Images.Add(bmpIcon)
                    End If

                End If

                ' A file without any icon gets the dialog's own file image (index 0).
                cListItem = New ListViewItem(fileItem.Name, If(iconsIndex.ContainsKey(fileItem.Extension), iconsIndex.Item(fileItem.Extension), 0))
                ' Size is whole kilobytes rounded down, with a floor of 1 KB: 5000 bytes shows "4
                ' KB", 0 bytes shows "1 KB".
                cListItem.SubItems.Add(If(fileItem.Length > 1024, fileItem.Length \ 1024 & " KB", "1 KB"))
                cListItem.SubItems.Add("File")
                cListItem.SubItems.Add(fileItem.LastWriteTime.ToString(Common.CommonModule.SystemDTFI))
                lvFiles.Items.Add(cListItem)

            Next

            ' Resets the autocomplete base to the folder just listed.
            ValidDirectory = Directory.GetCurrentDirectory
            ' Reapplies the current direction after every listing, moving folders or files to the
            ' top.
            Sort(0)
            lvFiles.Focus()

        Catch ex As ArgumentException
            MIMessageBox.Show(GetResource("strFileNotExists"), GetResource("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Warning)
        Catch ex As Exception
            ' The message names the selected combo item.
            ErrorReport.ShowError(ex, "MIFileDialog.PopulateListView", cbSaveIn.SelectedItem.ToString & GetResource("strNotAccessibleError"))
        Finally
            Busy(False)
        End Try
    End Sub

    ''' <summary>
    ''' Caller types (as captions) come first and ALL_FILES last; selecting index 0 fires the type
    ''' handler, which sets Pattern and extensions. Without FileTypes, only All Files is offered.
    ''' </summary>
    Private Sub PopulateFileTypeCombo()
        ExplainFileTypes()
        If m_Types IsNot Nothing Then
            cbSaveAsType.Items.AddRange(m_Types)
        End If
        cbSaveAsType.Items.Add(ALL_FILES)
        cbSaveAsType.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Probes access by listing subfolders; any exception shows the not-accessible message and
    ''' returns False. fullPath is not changed.
    ''' </summary>
    Private Function IsPathAccessible(ByRef fullPath As String) As Boolean
        Dim dirInfo As New DirectoryInfo(fullPath)
        Try
            dirInfo.GetDirectories("*.*", SearchOption.TopDirectoryOnly)
        Catch ex As Exception
            MIMessageBox.Show(fullPath & GetResource("strNotAccessibleError"), GetResource("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Warning)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns the first "." followed by at least three word characters: "Text Files (*.txt)" gives
    ''' ".txt", "(*.xls;*.xlsx)" gives ".xls", while "*.*" or a two-letter extension gives an empty
    ''' string.
    ''' </summary>
    Private Function GetPattern(ByVal strCaption As String) As String
        Return Regex.Match(strCaption, "(\.\w\w\w+)").Value
    End Function

    ''' <summary>
    ''' Replaces known raw patterns with display captions in place; unknown entries stay as given,
    ''' and GetPattern and the extensions regex still read them.
    ''' </summary>
    Private Sub ExplainFileTypes()
        If m_Types Is Nothing Then Exit Sub
        Dim i As Integer
        For i = 0 To m_Types.GetLength(0) - 1
            Select Case m_Types(i)
                Case "*.txt" : m_Types(i) = "Text Files (*.txt)"
                Case "*.doc" : m_Types(i) = "Microsoft Word Documents (*.doc)"
                Case "*.xls" : m_Types(i) = "Microsoft Excel 97-2003 Worksheet (*.xls)"
                Case "*.xlsx" : m_Types(i) = "Microsoft Excel Worksheet (*.xlsx)"
                Case "*.mdb" : m_Types(i) = GetResource("strDatabaseFileType") & " (*.mdb)"
                Case "*.xml" : m_Types(i) = "XML Files (*.xml)"
                Case "*.html" : m_Types(i) = "HTML Files (*.html)"
                Case "*.zip" : m_Types(i) = "ZIP Files (*.zip)"
                Case "*.mic" : m_Types(i) = GetResource("strBackupFileType") & " (*.mic)"
                Case "*.csv" : m_Types(i) = "CSV (Comma delimited) (*.csv)"
                Case "*.xlsx;*.xls;*.csv;*.txt" : m_Types(i) = "All Supported Files (*.xlsx;*.xls;*.csv;*.txt)"
                Case "*.xls;*.xlsx" : m_Types(i) = "Microsoft Excel Worksheet (*.xls;*.xlsx)"
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Sorts by item text in the chosen direction, then sets Sorting to None so the manual moves
    ''' below are not re-sorted away. Ascending pulls folders to the front and descending pulls
    ''' files to the front, each keeping its sorted order.
    ''' </summary>
    Private Sub Sort(ByVal column As Integer)
        If m_SortType = SortType.Ascending Then
            lvFiles.Sorting = SortOrder.Ascending
        ElseIf m_SortType = SortType.Descending Then
            lvFiles.Sorting = SortOrder.Descending
        End If

        lvFiles.Sort()
        lvFiles.Sorting = SortOrder.None

        Dim i As Integer
        Dim m As ListViewItem
        Dim FolderIndex As Integer = 0
        Dim FilesIndex As Integer = 0

        ins = False

        ' Sort folders first
        Dim itemsCount As Integer = lvFiles.Items.Count
        ' Removing at i and inserting at a lower index leaves later items in place, so i stays
        ' valid. Example: [a.txt, b(folder), c.doc, d(folder)] becomes [b, a.txt, c.doc, d] at
        ' i=1, then [b, d, a.txt, c.doc] at i=3.
        If m_SortType = SortType.Ascending Then
            For i = 0 To itemsCount - 1
                If lvFiles.Items(i).SubItems(2).Text = "File Folder" Then
                    If ins Then
                        m = CType(lvFiles.Items(i).Clone, ListViewItem)
                        lvFiles.Items.RemoveAt(i)
                        lvFiles.Items.Insert(FolderIndex, m)
                    End If
                    FolderIndex += 1
                Else
                    ins = True
                End If
            Next
        ElseIf m_SortType = SortType.Descending Then
            For i = 0 To itemsCount - 1
                If lvFiles.Items(i).SubItems(2).Text = "File" Then
                    If ins Then
                        m = CType(lvFiles.Items(i).Clone, ListViewItem)
                        lvFiles.Items.RemoveAt(i)
                        lvFiles.Items.Insert(FilesIndex, m)
                    End If
                    FilesIndex += 1
                Else
                    ins = True
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Moves to the parent folder; Recent and Documents go up to Desktop, and a drive root also
    ''' goes to Desktop. The old folder is pushed onto HistoryStack before the combo is rebuilt.
    ''' </summary>
    Private Sub UpOneLevel()
        Dim i, n As Integer
        n = 0

        Dim strPrevDir As String = ""
        Dim strCurDir As String = Directory.GetCurrentDirectory


        If strCurDir = Environment.GetFolderPath(Environment.SpecialFolder.Recent) Or strCurDir = Environment.GetFolderPath(Environment.SpecialFolder.Personal) Then
            strPrevDir = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        Else
            ' Count the backslashes in the full path of current folder
            For i = 0 To strCurDir.Length - 1
                If strCurDir(i) = "\"c OrElse strCurDir(i) = Path.DirectorySeparatorChar Then
                    n += 1
                End If
            Next

            ' Assemble previous folder path
            If n > 0 And strCurDir.Length >= 4 Then
                For i = 0 To SplittedDirs(strCurDir).GetUpperBound(0) - 1
                    strPrevDir &= SplittedDirs(strCurDir)(i) & "\"
                Next
                ' Up directly to driver root directory
            ElseIf n = 1 And strCurDir.Length < 4 Then
                strPrevDir = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            End If
        End If
        HistoryStack.Push(Directory.GetCurrentDirectory)

        ' A parent shorter than the root, such as an empty string when no rule applied, falls back
        ' to Desktop.
        If (strPrevDir.Length < Directory.GetDirectoryRoot(Directory.GetCurrentDirectory).Length) Then
            Directory.SetCurrentDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
        Else
            Directory.SetCurrentDirectory(strPrevDir)
        End If
        chk = False
        PopulateSaveInCombo()
    End Sub

    ''' <summary>
    ''' Picks the first free name among "New Folder", "New Folder (2)", "New Folder (3)" and so on,
    ''' adds a folder item and starts label editing; the directory itself is created in
    ''' AfterLabelEdit because CreateDirectory is set.
    ''' </summary>
    Private Sub CreateNewFolder()
        CreateDirectory = True
        Dim cNewFolder As New ListViewItem
        cNewFolder.Text = "New Folder"
        Dim i As Integer = 2
        Dim OldName As String = "New Folder"
        While Directory.Exists(Path.Combine(Directory.GetCurrentDirectory, OldName))
            OldName = "New Folder (" & i & ")"
            i += 1
        End While

        Me.OldName = OldName
        cNewFolder.Text = OldName
        cNewFolder.ImageIndex = 1
        cNewFolder.SubItems.Add("")
        cNewFolder.SubItems.Add("File Folder")
        lvFiles.Items.Add(cNewFolder)
        lvFiles.Items(lvFiles.Items.Count - 1).BeginEdit()
    End Sub

    ''' <summary>
    ''' Acts on the first selected item only, after confirmation. Directory.Delete without recursion
    ''' fails on a non-empty folder, and that failure is recognised by its message text. A read-only
    ''' file needs its own confirmation, and its attributes are reset before File.Delete.
    ''' </summary>
    Private Sub DeleteItem()
        If lvFiles.SelectedItems.Count > 0 Then
            If lvFiles.SelectedItems(0).SubItems(2).Text = "File Folder" Then
                If MIMessageBox.Show(GetResource("strDeleteFolder") & "'" & lvFiles.SelectedItems(0).SubItems(0).Text & "' ?", _
                       GetResource("strWarning"), _
                       MIMessageBox.MIMessageBoxButtons.OKCancel, _
                       MIMessageBox.MIMessageBoxIcon.Warning) = MIMessageBox.DialogResult.OK Then
                    Try

                        Directory.Delete(Path.Combine(Directory.GetCurrentDirectory, lvFiles.SelectedItems(0).Text))
                        lvFiles.SelectedItems(0).Remove()
                    Catch ex As Exception
                        If ex.Message.IndexOf("The directory is not empty") > -1 Then
                            MIMessageBox.Show(GetResource("strDirectoryInUse1") & "'" & lvFiles.SelectedItems(0).SubItems(0).Text & "'" & GetResource("strDirectoryInUse2"), GetResource("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Error)
                        Else
                            ErrorReport.ShowError(ex, "MIFileDialog.DeleteItem", "")
                        End If
                    End Try
                End If
            ElseIf lvFiles.SelectedItems(0).SubItems(2).Text = "File" Then
                Try
                    If (File.GetAttributes(Path.Combine(Directory.GetCurrentDirectory, lvFiles.SelectedItems(0).SubItems(0).Text)) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                        If (MIMessageBox.Show(GetResource("strDelReadOnly"), _
                           GetResource("strWarning"), _
                           MIMessageBox.MIMessageBoxButtons.OKCancel, _
                           MIMessageBox.MIMessageBoxIcon.Warning) = MIMessageBox.DialogResult.OK) Then

                            File.SetAttributes(Path.Combine(Directory.GetCurrentDirectory, lvFiles.SelectedItems(0).SubItems(0).Text), FileAttributes.Normal)
                            File.Delete(Path.Combine(Directory.GetCurrentDirectory, lvFiles.SelectedItems(0).Text))
                            lvFiles.SelectedItems(0).Remove()
                        End If
                    Else
                        If (MIMessageBox.Show(GetResource("strDeleteFile") & "'" & lvFiles.SelectedItems(0).SubItems(0).Text & "' ?", _
                            GetResource("strWarning"), _
                            MIMessageBox.MIMessageBoxButtons.OKCancel, _
                            MIMessageBox.MIMessageBoxIcon.Warning) = MIMessageBox.DialogResult.OK) Then
                            File.Delete(Path.Combine(Directory.GetCurrentDirectory, lvFiles.SelectedItems(0).Text))
                            lvFiles.SelectedItems(0).Remove()
                        End If
                    End If


                Catch ex As IO.IOException
                    ' A sharing failure, recognised by its message, gets a friendly message; other
                    ' IO errors go to ErrorReport.
                    If ex.Message.IndexOf("being used by another process") > -1 Then
                        MIMessageBox.Show(GetResource("strFileInUse1") & "'" & lvFiles.SelectedItems(0).SubItems(0).Text & "'" & GetResource("strFileInUse2"), GetResource("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Error)
                    Else
                        ErrorReport.ShowError(ex, "MIFileDialog.DeleteItem", "")
                    End If
                End Try

            End If
        End If
    End Sub

    ''' <summary>
    ''' Autocompletes only in Open mode and never during its own write-back. The first file (with
    ''' the type's extension), or failing that the first subfolder, in ValidDirectory that starts
    ''' with the typed fragment replaces the text, with a trailing "\" for folders. The added tail
    ''' is then selected, and exceptions are swallowed so a half-typed path never interrupts typing.
    ''' </summary>
    Private Sub tbFileName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbFileName.TextChanged
        Dim intScrap As Integer
        Dim strBaseName As String
        Dim strSep As String
        Dim strPattern As String
        Dim iStrPatternLen As Integer
        Dim strExtName As String = ""
        Dim strTextData As String

        strTextData = RTrim(tbFileName.Text)

        ' If Action is not Save then AutoComplete 
        If m_Action <> WindowType.Save Then
            If Not flNoUpdate Then
                Try
                    If cbSaveAsType.SelectedItem.ToString <> ALL_FILES Then
                        strExtName = GetPattern(cbSaveAsType.SelectedItem.ToString)
                    End If
                    ' Store current directory in case of future rollback
                    If strTextData <> "" Then
                        If Path.GetFullPath(strTextData).Length < ValidDirectory.Length Then
                            ValidDirectory = Directory.GetCurrentDirectory()
                        End If
                    End If

                    ' intScrap is where the searched fragment starts in the text: 0 inside the
                    ' current directory, the whole ValidDirectory length for drive or UNC text,
                    ' otherwise that length minus the root. With ValidDirectory "C:\Data\" and
                    ' text "C:\Data\re", intScrap is 8 and the fragment is "re".
                    If ValidDirectory = Directory.GetCurrentDirectory Then
                        DirectoryPattern = strTextData
                        FilePattern = strTextData
                        intScrap = 0
                    Else
                        If tbFileName.Text.IndexOf(":") > -1 Or tbFileName.Text.Substring(0, 2) = "\\" Then
                            DirectoryPattern = strTextData.Substring(ValidDirectory.Length)
                            FilePattern = strTextData.Substring(ValidDirectory.Length)
                            intScrap = ValidDirectory.Length
                        Else
                            DirectoryPattern = strTextData.Substring(ValidDirectory.Length - Directory.GetDirectoryRoot(ValidDirectory).Length)
                            FilePattern = strTextData.Substring(ValidDirectory.Length - Directory.GetDirectoryRoot(ValidDirectory).Length)
                            intScrap = ValidDirectory.Length - Directory.GetDirectoryRoot(ValidDirectory).Length
                        End If
                    End If

                    ' The fragment length is kept before the wildcard is added, e.g. "re" gives
                    ' FilePattern "re*.txt" and DirectoryPattern "re*".
                    iStrPatternLen = DirectoryPattern.Length
                    DirectoryPattern &= "*"
                    FilePattern &= "*" & strExtName

                    ' QualifyUNCPath strips separators and other invalid characters so the search
                    ' pattern is a bare name in ValidDirectory.
                    Dim strFiles() As String = Directory.GetFiles(ValidDirectory, QualifyUNCPath(FilePattern))
                    Dim strDirectories() As String = Directory.GetDirectories(ValidDirectory, QualifyUNCPath(DirectoryPattern))

                    'Check to find out first match
                    If strFiles.Length <> 0 Then
                        ' Use the first matching file
                        strBaseName = Path.GetFileName(strFiles(0))
                        strSep = ""
                        strPattern = FilePattern
                    ElseIf strDirectories.Length <> 0 Then
                        ' Use first matching directory
                        strBaseName = Path.GetFileName(strDirectories(0))
                        strSep = "\"
                        strPattern = DirectoryPattern
                    Else
                        Exit Sub
                    End If

                    ' Auto complete match if all characters of current text match the first match and the first match is longer than the text
                    If strPattern.Length <= strBaseName.Length Then
                        If strTextData.Substring(intScrap, iStrPatternLen).ToUpperInvariant = strBaseName.Substring(0, iStrPatternLen).ToUpperInvariant Then
                            If strOldText.Length < tbFileName.Text.Length Then
                                flNoUpdate = True
                                ' Insert the remaining matching text
                                If ValidDirectory = Directory.GetCurrentDirectory Then
                                    tbFileName.Text = strBaseName & strSep
                                Else
                                    If tbFileName.Text.IndexOf(":") > -1 Or tbFileName.Text.Substring(0, 2) = "\\" Then
                                        tbFileName.Text = Path.Combine(ValidDirectory, strBaseName & strSep)
                                    Else
                                        tbFileName.Text = Path.Combine(ValidDirectory.Substring(Directory.GetDirectoryRoot(ValidDirectory).Length), strBaseName & strSep)
                                    End If
                                End If
                                flNoUpdate = False
                                ' select the auto-completed part so movong the cursor further will wipe out this forecasted text. 
                                tbFileName.SelectionStart = (iStrPatternLen + intScrap)
                                tbFileName.SelectionLength = (tbFileName.Text.Length - iStrPatternLen + intScrap)
                            End If
                        End If
                    End If
                    ' Remembers the typed part without the completion, for the growth test above.
                    strOldText = strTextData.Substring(0, iStrPatternLen + intScrap)
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drops \ / : ? " &lt; &gt; | wherever they occur and trims leading whitespace; "*" is kept,
    ''' so "sub\re*" becomes "subre*".
    ''' </summary>
    Private Function QualifyUNCPath(ByVal inputPath As String) As String
        Dim TempPath As String = ""
        Dim DirText As String
        Dim i As Integer
        Const InvalidChars As String = "\/:?" & Chr(34) & "<>|"

        For i = 0 To inputPath.Length - 1
            DirText = inputPath.Substring(i, 1)
            If InvalidChars.IndexOf(DirText) <> -1 Then
                DirText = ""
            End If
            TempPath &= DirText
        Next
        Return TempPath.TrimStart()
    End Function

    ''' <summary>
    ''' Runs before the pressed character enters the box: if the text up to the caret is an existing
    ''' directory, ValidDirectory becomes the full path of the whole text, with relative text
    ''' resolved against the current directory.
    ''' </summary>
    Private Sub tbFileName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbFileName.KeyPress
        Dim strPath As String
        Dim strTextData As String

        strTextData = RTrim(tbFileName.Text)
        If tbFileName.SelectionStart > strTextData.Length Then
            strPath = strTextData
        Else
            strPath = strTextData.Substring(0, tbFileName.SelectionStart)
        End If
        If Directory.Exists(strPath) Then
            ValidDirectory = Path.GetFullPath(strTextData)
        End If
    End Sub

    ''' <summary>
    ''' When upd is True, navigates to the selected FullPath unless it is already current.
    ''' Breadcrumb paths end in "\", so their directory part is the folder itself ("C:\Data\" gives
    ''' "C:\Data"), and reselecting the current folder does nothing.
    ''' </summary>
    Private Sub cbSaveIn_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSaveIn.SelectedIndexChanged
        Dim selectedFolder As SaveInComboItem = CType(cbSaveIn.SelectedItem, SaveInComboItem)
        If upd Then
            chk = False

            Try
                Dim previusPath As String = System.IO.Path.GetDirectoryName(System.IO.Directory.GetCurrentDirectory())
                Dim newPath As String = System.IO.Path.GetDirectoryName(selectedFolder.FullPath)
                ' Drive roots have no parent, so the path itself is used on both sides; "C:\" then
                ' compares equal to "C:\".
                If IsNothing(previusPath) Then
                    previusPath = System.IO.Directory.GetCurrentDirectory
                End If
                If IsNothing(newPath) Then
                    newPath = selectedFolder.FullPath
                End If

                If Path.Combine(previusPath, IO.Path.GetFileName(System.IO.Directory.GetCurrentDirectory)) <> newPath Then
                    HistoryStack.Push(Directory.GetCurrentDirectory)
                    If selectedFolder.FullPath <> "" Then
                        Directory.SetCurrentDirectory(selectedFolder.FullPath)
                    End If
                    PopulateSaveInCombo()
                End If
            Catch ex As DirectoryNotFoundException
                MIMessageBox.Show(cbSaveIn.SelectedItem.ToString & GetResource("strNotAccessibleError"), GetResource("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Error)
            Catch ex As IO.IOException
                MIMessageBox.Show(GetResource("strIOError"), GetResource("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Error)
            End Try
        End If
        ' Restored after every change, so a lowered flag suppresses exactly one navigation.
        upd = True
    End Sub

    ''' <summary>
    ''' Pattern becomes "*.*" for ALL_FILES, otherwise "*" plus the first extension. "All Supported
    ''' Files (*.xlsx;*.xls;*.csv;*.txt)" yields four extensions, which makes PopulateListView use
    ''' the extension filter.
    ''' </summary>
    Private Sub cbSaveAsType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSaveAsType.SelectedIndexChanged
        Pattern = "*" & If(CStr(cbSaveAsType.SelectedItem) = ALL_FILES, ".*", GetPattern(cbSaveAsType.SelectedItem.ToString))
        extensions = Regex.Match(cbSaveAsType.SelectedItem.ToString, "(\*\.(\*|\w\w\w+);*)+").Value.Split(";"c)
        If upd Then
            PopulateListView(Directory.GetCurrentDirectory)
        End If
    End Sub

    Private Sub lvFiles_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvFiles.MouseDown
        If e.Button = MouseButtons.Left Then
            dblClick = True
        ElseIf e.Button = MouseButtons.Right Then
            dblClick = False
        End If
    End Sub

    ''' <summary>
    ''' Selecting a file copies its name into the box; selecting a folder leaves the box alone.
    ''' </summary>
    Private Sub lvFiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvFiles.SelectedIndexChanged
        If lvFiles.SelectedItems.Count Then
            If lvFiles.SelectedItems(0).SubItems(2).Text = "File" Then
                tbFileName.Text = lvFiles.SelectedItems(0).Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' A folder is entered after an access probe and a history push; a file goes to the box and
    ''' then through btnOK_Click. Any exception, such as a double click with nothing selected, is
    ''' ignored.
    ''' </summary>
    Private Sub lvFiles_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvFiles.DoubleClick
        Try
            If dblClick Then
                If lvFiles.Items.Item(lvFiles.SelectedIndices(0)).SubItems(2).Text = "File Folder" Then
                    Dim curItem As String = Path.Combine(Directory.GetCurrentDirectory, lvFiles.Items.Item(lvFiles.SelectedIndices(0)).Text)
                    If Not IsPathAccessible(curItem) Then Exit Sub

                    HistoryStack.Push(Directory.GetCurrentDirectory)
                    Directory.SetCurrentDirectory(Directory.GetCurrentDirectory & "\" & lvFiles.Items.Item(lvFiles.SelectedIndices(0)).Text)
                    chk = False
                    PopulateSaveInCombo()
                ElseIf lvFiles.Items.Item(lvFiles.SelectedIndices(0)).SubItems(2).Text = "File" Then
                    tbFileName.Text = lvFiles.Items.Item(lvFiles.SelectedIndices(0)).SubItems(0).Text
                    btnOK_Click(sender, e)
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Last Folder pops without pushing, so going back does not grow the history; PopulateListView
    ''' disables the button once the stack is empty.
    ''' </summary>
    Private Sub tlbrTopNavigation_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlbrTopNavigation.ButtonClick
        Select Case tlbrTopNavigation.Buttons.IndexOf(e.Button)
            Case 0 'Last Folder Button
                Directory.SetCurrentDirectory(CType(HistoryStack.Pop, String))
                PopulateSaveInCombo()
            Case 1 'One Level Up Button
                UpOneLevel()
            Case 2 'Create New Folder Button
                CreateNewFolder()
        End Select
    End Sub

    ''' <summary>
    ''' Only the Name column toggles the direction; other column clicks are ignored.
    ''' </summary>
    Private Sub lvFiles_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvFiles.ColumnClick
        If e.Column = 0 Then
            If m_SortType = SortType.Ascending Then
                m_SortType = SortType.Descending
            ElseIf m_SortType = SortType.Descending Then
                m_SortType = SortType.Ascending
            End If
            Sort(e.Column)
        End If
    End Sub

    ''' <summary>
    ''' The current folder is stored in cbSaveIn.Tag before Save, and Load reads it back after
    ''' Restore; this runs on both OK and Cancel.
    ''' </summary>
    Private Sub MIFileDialog_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        cbSaveIn.Tag = Directory.GetCurrentDirectory()
        Serialization.Save(SerializationFileName, Me, cbSaveIn, lvFiles)
    End Sub

    ''' <summary>
    ''' Owner-draws each "Save in" item: indices 0 to 2 get their own icons and the rest get the
    ''' open-folder icon. The closed box shows a drive icon for items whose path and text both
    ''' contain ":" and draws the text without its indent, while the open list indents breadcrumb
    ''' icons by the measured width of their leading spaces.
    ''' </summary>
    Private Sub cbSaveIn_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cbSaveIn.DrawItem
        If e.Index <> -1 Then
            Dim iconIn As Integer
            Select Case e.Index
                Case 0
                    iconIn = 0
                Case 1
                    iconIn = 1
                Case 2
                    iconIn = 2
                Case Else
                    iconIn = 4
            End Select

            e.DrawBackground()

            Dim scbi As SaveInComboItem = CType(cbSaveIn.Items(e.Index), SaveInComboItem)
            ' MeasureTrailingSpaces is needed because the string is all spaces, which would
            ' otherwise measure near zero.
            Dim textSize As SizeF = GraphicsHelper.MeasureString(scbi.Spaces, cbSaveIn.Font, 500, New StringFormat(StringFormatFlags.MeasureTrailingSpaces))

            If Not cbSaveIn.DroppedDown Then
                If scbi.FullPath.IndexOf(":") > -1 And scbi.Text.IndexOf(":") > -1 Then
                    iconIn = 3
                End If
                ilCombo.Draw(e.Graphics, e.Bounds.X, e.Bounds.Y, iconIn)

                ' The indent is trimmed in the closed box so the text sits right after the icon.
                e.Graphics.DrawString(Trim(scbi.Text), cbSaveIn.Font, New SolidBrush(e.ForeColor), e.Bounds.X + 1 + ilCombo.ImageSize.Width, e.Bounds.Y)
            Else
                ' The network item gets the network icon only in the open list.
                If scbi.Text = "My Network Places" Then
                    iconIn = 5
                End If
                If e.Bounds.Y = 3 Then
                    ilCombo.Draw(e.Graphics, e.Bounds.X, e.Bounds.Y, iconIn)
                    e.Graphics.DrawString(Trim(scbi.Text), cbSaveIn.Font, New SolidBrush(e.ForeColor), e.Bounds.X + 1 + ilCombo.ImageSize.Width, e.Bounds.Y)
                Else
                    If IsNothing(scbi.Spaces) Then
                        If scbi.FullPath.IndexOf(":") > -1 And scbi.Text.IndexOf(":") > -1 Then
                            iconIn = 3
                        End If
                        ilCombo.Draw(e.Graphics, CInt(e.Bounds.X + 1 + textSize.Width), e.Bounds.Y, iconIn)
                        e.Graphics.DrawString(scbi.Text, cbSaveIn.Font, New SolidBrush(e.ForeColor), e.Bounds.X + ilCombo.ImageSize.Width, e.Bounds.Y)
                    Else
                        ' Breadcrumb icons move right by the width of their indent less 5 pixels;
                        ' the text is drawn from the left with its leading spaces, so it follows
                        ' the icon.
                        ilCombo.Draw(e.Graphics, CInt(e.Bounds.X + 1 + textSize.Width - 5), e.Bounds.Y, iconIn)
                        e.Graphics.DrawString(scbi.Text, cbSaveIn.Font, New SolidBrush(e.ForeColor), e.Bounds.X + ilCombo.ImageSize.Width, e.Bounds.Y)
                    End If
                End If
            End If
            e.DrawFocusRectangle()
        End If
    End Sub

    ''' <summary>
    ''' Enter opens a folder or accepts a file, Backspace goes up, Delete removes the selected item,
    ''' and F2 renames it.
    ''' </summary>
    Private Sub lvFiles_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvFiles.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If lvFiles.SelectedItems.Count > 0 Then
                    Select Case lvFiles.SelectedItems(0).SubItems(2).Text
                        Case "File Folder"
                            Try
                                HistoryStack.Push(Directory.GetCurrentDirectory)
                                Directory.SetCurrentDirectory(Directory.GetCurrentDirectory & "\" & lvFiles.Items.Item(lvFiles.SelectedIndices(0)).Text)
                                chk = False
                                PopulateSaveInCombo()
                            Catch ex As UnauthorizedAccessException
                                ' this can happen when pressing ENTER on [root]\System Volume Information
                            End Try
                        Case "File"
                            btnOK_Click(sender, e)
                    End Select
                End If
            Case Keys.Back
                UpOneLevel()
            Case Keys.Delete
                DeleteItem()
            Case Keys.F2
                If lvFiles.SelectedItems.Count > 0 Then
                    lvFiles.SelectedItems(0).BeginEdit()
                End If
        End Select
    End Sub

    Private Sub lvFiles_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles lvFiles.BeforeLabelEdit
        editedItem = lvFiles.Items(e.Item)
    End Sub


    ''' <summary>
    ''' e.Label is Nothing when the edit leaves the text unchanged or is cancelled. A new folder is
    ''' created under the edited name, an existing folder is renamed with Directory.Move, and a file
    ''' is renamed with File.Move; a rejected name cancels the edit.
    ''' </summary>
    Private Sub lvFiles_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles lvFiles.AfterLabelEdit
        Dim NewName As String
        ' The branch is chosen by the type of the edited item, which is captured in BeforeLabelEdit.
        If editedItem.SubItems(2).Text = "File Folder" Then
            If CreateDirectory Then
                If e.Label Is Nothing Then
                    NewName = lvFiles.Items(e.Item).Text
                Else
                    NewName = e.Label.ToString
                End If
                ' A name already taken reopens editing; any casing of "new folder" skips this
                ' check.
                If NewName.ToLowerInvariant <> "new folder" And Directory.Exists(Directory.GetCurrentDirectory & "\" & NewName) Then
                    MIMessageBox.Show(GetResource("strRenameError"), GetResource("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Error)
                    e.CancelEdit = True
                    lvFiles.Items(e.Item).BeginEdit()
                    Exit Sub
                End If
                ' CreateNewFolder appended the new item at the end of the list, so the last item
                ' is the one being named.
                lvFiles.Items(lvFiles.Items.Count - 1).Text = NewName
                Try
                    Directory.CreateDirectory(Path.Combine(Directory.GetCurrentDirectory, NewName))
                    ' Adds the fourth column (last access time) to the new folder's item.
                    lvFiles.Items(e.Item).SubItems.Add(Directory.GetLastAccessTime(Path.Combine(Directory.GetCurrentDirectory, NewName)).ToString)
                Catch ex As ArgumentException
                    ' An invalid name restores the free name from CreateNewFolder and creates that
                    ' folder instead, so the item still matches a real directory.
                    e.CancelEdit = True
                    lvFiles.Items(lvFiles.Items.Count - 1).Text = OldName
                    Directory.CreateDirectory(OldName)
                    MIMessageBox.Show(GetResource("strInvalidCharacters"), GetResource("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Error)
                End Try
                ' Cleared so later edits of this folder are treated as renames.
                CreateDirectory = False
            Else
                Try
                    If (e.Label Is Nothing) = False Then
                        ' Only a changed label renames; an IO failure, such as the name already
                        ' existing, cancels silently.
                        Directory.Move(Path.Combine(Directory.GetCurrentDirectory, editedItem.Text), Path.Combine(Directory.GetCurrentDirectory, e.Label.ToString))
                    End If
                Catch ex As IO.IOException
                    e.CancelEdit = True
                Catch ex As ArgumentException
                    e.CancelEdit = True
                    MIMessageBox.Show(GetResource("strInvalidCharacters"), GetResource("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Error)
                End Try
            End If
        ElseIf editedItem.SubItems(2).Text = "File" Then
            If (e.Label Is Nothing) = False Then
                Try
                    ' Both names are relative, so the move happens in the current directory; any
                    ' failure cancels the edit.
                    File.Move(editedItem.Text, e.Label.ToString)
                Catch ex As Exception
                    e.CancelEdit = True
                End Try

                tbFileName.Text = e.Label
            End If
        ElseIf Directory.GetDirectories(Directory.GetCurrentDirectory).Length = 0 AndAlso CreateDirectory Then
            Dim nameNewFolder As String
            If e.Label Is Nothing Then
                nameNewFolder = "New Folder"
            Else
                nameNewFolder = e.Label.ToString
            End If

            lvFiles.Items(lvFiles.Items.Count - 1).Text = nameNewFolder
            Directory.CreateDirectory(Directory.GetCurrentDirectory() & "\" & nameNewFolder)
            lvFiles.Items(e.Item).SubItems.Add(Directory.GetLastAccessTime(Directory.GetCurrentDirectory & "\" & nameNewFolder).ToString)
            CreateDirectory = False
        End If
    End Sub

    ''' <summary>
    ''' Splits on "\" and the platform separator; "C:\Data\Reports" gives {"C:","Data","Reports"}.
    ''' </summary>
    Private Function SplittedDirs(ByVal pth As String) As String()
        Return pth.Split("\"c, Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' Text without ":" is combined with the current directory; text with ":" is treated as a full
    ''' path.
    ''' </summary>
    Public ReadOnly Property FileName() As String
        Get
            If tbFileName.Text.IndexOf(":") = -1 Then
                Return Path.Combine(Directory.GetCurrentDirectory, tbFileName.Text)
            Else
                Return tbFileName.Text
            End If
        End Get
    End Property

    ''' <summary>
    ''' Raw patterns such as "*.txt" or "*.xls;*.xlsx", set before the dialog loads; known ones are
    ''' shown as captions.
    ''' </summary>
    Public WriteOnly Property FileTypes() As String()
        Set(ByVal Value As String())
            m_Types = Value
        End Set
    End Property

    ''' <summary>
    ''' Read once in Load, trimmed and shown in the name box when not blank.
    ''' </summary>
    Public Property DefaultFileName() As String
        Get
            Return m_DefaultFileName
        End Get
        Set(ByVal Value As String)
            m_DefaultFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Shared by all instances; the text of the fourth quick-bar button at load time.
    ''' </summary>
    Public Shared Property ProductCaption() As String
        Get
            Return m_productCaption
        End Get
        Set(ByVal Value As String)
            m_productCaption = Value
        End Set
    End Property

    Private Sub mnuViewDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewDetails.Click
        lvFiles.View = View.Details
    End Sub

    Private Sub mnuViewLarge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewLarge.Click
        lvFiles.View = View.LargeIcon
    End Sub

    Private Sub mnuViewList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewList.Click
        lvFiles.View = View.List
    End Sub

    Private Sub mnuViewSmall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewSmall.Click
        lvFiles.View = View.SmallIcon
    End Sub

    ''' <summary>
    ''' Clears every check mark, then checks only the entry for the current list view.
    ''' </summary>
    Private Sub mnuView_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView.Popup
        Dim mnuTmpMenuItem As MenuItem
        For Each mnuTmpMenuItem In mnuView.MenuItems
            If mnuTmpMenuItem.Checked Then
                mnuTmpMenuItem.Checked = False
            End If
        Next

        Select Case lvFiles.View
            Case View.Details
                mnuViewDetails.Checked = True
            Case View.LargeIcon
                mnuViewLarge.Checked = True
            Case View.List
                mnuViewList.Checked = True
            Case View.SmallIcon
                mnuViewSmall.Checked = True
        End Select
    End Sub

    ''' <summary>
    ''' Buttons 0 to 2 select the fixed combo indices, and the combo handler navigates. The product
    ''' button opens the application folder in the shell when Ctrl is held; otherwise it navigates
    ''' there unless that folder is already current.
    ''' </summary>
    Private Sub tlbrQuickNavigation_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlbrQuickNavigation.ButtonClick

        Select Case tlbrQuickNavigation.Buttons.IndexOf(e.Button)
            Case 0 'Recent Button
                cbSaveIn.SelectedIndex = 0
            Case 1 'Desktop Button
                cbSaveIn.SelectedIndex = 1
            Case 2 'My Documents Button
                cbSaveIn.SelectedIndex = 2
            Case 3 'product Button
                'if Ctrl key is pressed open the application folder
                If (Control.ModifierKeys And Keys.Control) <> 0 Then
                    Process.Start(m_appPath)
                Else
                    If Directory.GetCurrentDirectory <> m_appPath Then
                        HistoryStack.Push(Directory.GetCurrentDirectory)
                        Directory.SetCurrentDirectory(m_appPath)
                        PopulateSaveInCombo()
                    End If
                End If
        End Select
    End Sub

    Private Sub mnuItemNewFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItemNewFolder.Click
        CreateNewFolder()
    End Sub

    Private Sub mnuItemDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItemDelete.Click
        DeleteItem()
    End Sub
#End Region

    ''' <summary>
    ''' While the list is closed, Down or Right opens it with upd lowered, and Up or Left are
    ''' swallowed so arrows do not switch folders. While it is open, every key lowers upd so moving
    ''' through items does not navigate, and Enter lists the highlighted item's FullPath directly,
    ''' without a history push.
    ''' </summary>
    Private Sub cbSaveIn_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cbSaveIn.KeyDown
        If Not cbSaveIn.DroppedDown Then
            If (e.KeyCode = Keys.Down) Or (e.KeyCode = Keys.Right) Then
                upd = False
                cbSaveIn.DroppedDown = True
                e.Handled = True

            ElseIf (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Left) Then
                e.Handled = True
            End If
        ElseIf cbSaveIn.DroppedDown Then
            upd = False
            If (e.KeyCode = Keys.Enter) Then
                PopulateListView(CType(cbSaveIn.SelectedItem, SaveInComboItem).FullPath)
            End If
        End If
    End Sub

End Class
