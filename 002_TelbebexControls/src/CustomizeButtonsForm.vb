''' <summary>
''' A toolbar customization dialog: it groups the supplied toolbar buttons by category, lets the
''' user drag a button out, and edits dock position, visibility, icon size and tooltips. It changes
''' nothing itself; each user edit is raised as an event for the owner to apply. The constructor
''' fills the categories, and selecting the first one fills the button list. The three Boolean
''' properties must be set before the form loads, because Load copies them into the checkboxes only
''' once.
''' </summary>
Public Class CustomizeButtonsForm
    Private initialSetFlag As Boolean  'used to set initial checkbox values for toolbar visibility, icons size and tooltips visibility
    ''' <summary>
    ''' Source for both the category list and the button list; it is only read here.
    ''' </summary>
    Private btnToDisplayList As List(Of MIToolBarButton)
    Public Event ButtonDragStarted As EventHandler
    Public Event DockStyleChangedFromCustomize As DockStyleChangedFromCustomizeEventHandler
    Public Event SizeChangedFromCustomize As SizeChangedFromCustomizeEventHandler
    Public Event VisibleChangedFromCustomize As VisibleChangedFromCustomizeEventHandler
    Public Event TooltipEnableChangedFromCustomize As TooltipEnableChangedFromCustomizeEventHandler
    Public Event ResetButtonClickedFromCustomize As EventHandler

    ''' <summary>
    ''' Used only by FillDockStyles to pick the initial combo entry; a later combo change does not
    ''' update it.
    ''' </summary>
    Dim m_toolBarDock As DockStyle
    ''' <summary>
    ''' This and the next two fields back the public properties and are read by Load.
    ''' </summary>
    Dim m_toolBarVisible As Boolean
    Dim m_smallIcons As Boolean
    Dim m_showToolTip As Boolean

    Public Sub New(ByVal btnList As List(Of MIToolBarButton), ByVal imgList As ImageList, ByVal toolBarDock As DockStyle)
        btnToDisplayList = btnList
        m_toolBarDock = toolBarDock
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        FillCategories()
        FillDockStyles()
        lvButtons.SmallImageList = imgList
    End Sub


    Private Sub CustomizeButtonsForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The flag makes the CheckedChanged handlers skip raising events, so setting the stored
        ' values is not reported as a user change.
        initialSetFlag = True
        chbShowToolBar.Checked = m_toolBarVisible
        chbSmallIcons.Checked = m_smallIcons
        chbShowTooltips.Checked = m_showToolTip
        initialSetFlag = False
        Telbebex.Common.CommonModule.SetHelpKeyword(Me, Telbebex.Resources.Dictionary.GetResource("strHelpCustomizeToolBar"))
    End Sub

#Region "Event Handlers"
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub lbCategories_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbCategories.SelectedIndexChanged
        FillButtons()
    End Sub

    ''' <summary>
    ''' The dragged data is the MIToolBarButton object placed in the item's Tag by FillButtons, not
    ''' its text.
    ''' </summary>
    Private Sub lvButtons_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles lvButtons.ItemDrag
        ' Raised before DoDragDrop, which does not return until the drop finishes, so listeners
        ' can prepare a drop target.
        RaiseEvent ButtonDragStarted(sender, New EventArgs)
        Dim ItemToDrag As Object = CType(e.Item, ListViewItem).Tag
        DoDragDrop(ItemToDrag, DragDropEffects.Move)
    End Sub

    Private Sub cmbDock_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDock.SelectedIndexChanged
        Dim NewDockStyle As New MIDockStyleEventArgs
        ' The index order must match the order of the items added in FillDockStyles; for example,
        ' index 2 is the third item, so it maps to Left.
        Select Case cmbDock.SelectedIndex
            Case 0
                NewDockStyle.Dock = DockStyle.Top
            Case 1
                NewDockStyle.Dock = DockStyle.Bottom
            Case 2
                NewDockStyle.Dock = DockStyle.Left
            Case 3
                NewDockStyle.Dock = DockStyle.Right
            Case 4
                NewDockStyle.Dock = DockStyle.None
        End Select
        ' FillDockStyles sets SelectedIndex during construction, so this event is raised before
        ' any handler can be attached and reaches no one.
        RaiseEvent DockStyleChangedFromCustomize(sender, NewDockStyle)
    End Sub

    Private Sub chbShowToolBar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbShowToolBar.CheckedChanged
        If initialSetFlag = False Then
            RaiseEvent VisibleChangedFromCustomize(sender, New MIVisibleChangedEventArgs(chbShowToolBar.Checked))
        End If
    End Sub

    Private Sub chbSmallIcons_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbSmallIcons.CheckedChanged
        If initialSetFlag = False Then
            RaiseEvent SizeChangedFromCustomize(sender, New MIToolBarSizeEventArgs(chbSmallIcons.Checked))
        End If
    End Sub

    Private Sub chbShowTooltips_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbShowTooltips.CheckedChanged
        If initialSetFlag = False Then
            RaiseEvent TooltipEnableChangedFromCustomize(sender, New MITooltipEnabledChangedEventArgs(chbShowTooltips.Checked))
        End If
    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' Only forwards the click; the owner does the reset.
        RaiseEvent ResetButtonClickedFromCustomize(sender, e)
    End Sub

#End Region

#Region "Methods"
    Private Sub FillDockStyles()
        cmbDock.Items.Add(Telbebex.Resources.Dictionary.GetResource("strDockTop"))
        cmbDock.Items.Add(Telbebex.Resources.Dictionary.GetResource("strDockBottom"))
        cmbDock.Items.Add(Telbebex.Resources.Dictionary.GetResource("strDockLeft"))
        cmbDock.Items.Add(Telbebex.Resources.Dictionary.GetResource("strDockRight"))
        cmbDock.Items.Add(Telbebex.Resources.Dictionary.GetResource("strDockNone"))
        ' Any other style, such as Fill, falls back to index 0, which is Top.
        Select Case m_toolBarDock
            Case DockStyle.Top
                cmbDock.SelectedIndex = 0
            Case DockStyle.Bottom
                cmbDock.SelectedIndex = 1
            Case DockStyle.Left
                cmbDock.SelectedIndex = 2
            Case DockStyle.Right
                cmbDock.SelectedIndex = 3
            Case DockStyle.None
                cmbDock.SelectedIndex = 4
            Case Else
                cmbDock.SelectedIndex = 0
        End Select
    End Sub

    Private Sub FillCategories()
        'Adding all categories that are not already present to the Categories ListBox
        Dim btn As MIToolBarButton
        ' Categories keep the order in which they are first met, and repeats are skipped; for
        ' buttons in File, Edit, File the list is File, Edit.
        For Each btn In btnToDisplayList
            If lbCategories.FindStringExact(btn.CategoryName) = ListBox.NoMatches Then
                lbCategories.Items.Add(btn.CategoryName)
            End If
        Next
        If lbCategories.Items.Count > 0 Then
            ' Setting SelectedIndex raises SelectedIndexChanged, which calls FillButtons. If there
            ' are no buttons, nothing is selected and the list view stays empty.
            lbCategories.SelectedIndex = 0
        End If
    End Sub

    Private Sub FillButtons()
        Dim selectedCategory As String = lbCategories.SelectedItem.ToString
        ' Items are cleared first so that only the newly selected category's buttons remain.
        lvButtons.Items.Clear()
        For Each btn As MIToolBarButton In btnToDisplayList
            If btn.CategoryName = selectedCategory Then
                Dim item As ListViewItem = lvButtons.Items.Add(btn.DisplayText)
                item.ImageIndex = btn.ImageIndex
                ' Storing the button here lets lvButtons_ItemDrag hand over the object itself.
                item.Tag = btn
            End If
        Next
    End Sub
#End Region

#Region "Toolbar properties"
    ''' <summary>
    ''' Read by Load, so a value set after the form has loaded does not update the checkbox.
    ''' </summary>
    Public Property ToolBarVisible() As Boolean
        Get
            Return m_toolBarVisible
        End Get
        Set(ByVal Value As Boolean)
            m_toolBarVisible = Value
        End Set
    End Property

    Public Property UseSmallIcons() As Boolean
        Get
            Return m_smallIcons
        End Get
        Set(ByVal Value As Boolean)
            m_smallIcons = Value
        End Set
    End Property

    Public Property ShowToolTip() As Boolean
        Get
            Return m_showToolTip
        End Get
        Set(ByVal Value As Boolean)
            m_showToolTip = Value
        End Set
    End Property
#End Region
End Class
