' Lets the user name a database, either one to open or one to create, depending on the WindowType
' passed to the constructor. On load it restores the saved window state and then fills the list
' box from AvailableDatabases, so that list must be set before the form loads. Picking an item
' copies it into the text box, and double-clicking or pressing Enter runs the same OK validation.
' OK sets DialogResult only when the name passes the checks for the current mode, and closing
' saves the window state to the same file that load restores from.
#Region " Imports "

Imports Telbebex.Common
Imports System.ComponentModel

#End Region

Public Class MIServerDialog

#Region " Enumerations "

    Public Enum WindowType As Byte
        [New] = 1
        [Open] = 2
    End Enum

#End Region

#Region " Variables "

    ''' <summary>
    ''' Only the parameterized constructor sets this. After the parameterless one it stays 0, which
    ''' is neither New nor Open: the title is kept, OK sets no DialogResult, and no autocomplete is
    ''' set up.
    ''' </summary>
    Private m_Action As WindowType
    Private m_serverToDisplay As String
    Private m_originalDatabaseName As String

#End Region

#Region " Constructors "

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

    End Sub

    Public Sub New(ByVal Action As WindowType)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_Action = Action
    End Sub

#End Region

#Region " Form class members "

    ''' <summary>
    ''' Returns the current database name.
    ''' </summary>
    Public ReadOnly Property DatabaseName() As String
        Get
            ' Computed on each read from the text box through QualifySQL rather than stored, so it
            ' reflects whatever the text box holds at that moment.
            Return CommonModule.QualifySQL(tbDatabaseName.Text)
        End Get
    End Property

    ''' <summary>
    ''' Sets the name that the MIServerDialog will display.
    ''' </summary>        
    Public WriteOnly Property ServerNameToDisplay() As String
        Set(ByVal value As String)
            ' The server name follows the label's own prefix.
            lblDatabases.Text = lblDatabases.Text.TrimEnd() & " " & value
        End Set
    End Property

    ''' <summary>
    ''' FillDatabaseList copies these items into its own list before filtering, so the caller's list
    ''' is never modified.
    ''' </summary>
    Private _AvailableDatabases As List(Of String)

    Public Property AvailableDatabases() As List(Of String)
        Get
            Return _AvailableDatabases
        End Get
        Set(ByVal value As List(Of String))
            _AvailableDatabases = value
        End Set
    End Property

#End Region

#Region " Form class methods "

    Private Sub MIServerDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If m_Action = WindowType.New Then
            ' Only New mode replaces the title; Open mode keeps the designer's text.
            Me.Text = Telbebex.Resources.Dictionary.GetResource("strNewDatabase")
        End If

        'Възстановяваме състоянието на прозореца при предишото му затваряне.
        Serialization.Restore("ServerDialog.dat", Me)
        'Попълваме списъка с бази кацо в MILogon
        FillDatabaseList(chbShowAll.Checked)
    End Sub

    Private Sub MIServerDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        tbDatabaseName.Focus()
        Me.Icon = Nothing
        CommonModule.Busy(False)
    End Sub

    Private Sub MIServerDialog_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        'Пазим текущто състояние на прозореца, за да го възстановим при следващо отваряне.
        Serialization.Save("ServerDialog.dat", Me)
    End Sub

    ''' <summary>
    ''' Together with the Click handler below, keeps the text box in step with the list selection.
    ''' </summary>
    Private Sub lbDatabases_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbDatabases.SelectedIndexChanged
        tbDatabaseName.Text = lbDatabases.Text
    End Sub

    ''' <summary>
    ''' Click also covers clicking the item that is already selected, which does not raise
    ''' SelectedIndexChanged.
    ''' </summary>
    Private Sub lbDatabases_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lbDatabases.Click
        tbDatabaseName.Text = lbDatabases.Text
    End Sub

    Private Sub lbDatabases_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbDatabases.DoubleClick
        ' Goes through the button so a double-click gets the same validation as pressing OK.
        btnOK.PerformClick()
    End Sub

    Private Sub MIServerDialog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If (e.KeyCode = Keys.Enter) Then
            ' Enter bypasses the button and calls its handler directly, so the same checks apply.
            btnOK_Click(sender, New System.EventArgs())
        End If
    End Sub

    Private Sub chbShowAll_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chbShowAll.CheckedChanged
        FillDatabaseList(chbShowAll.Checked)
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' Writes the qualified, trimmed name back into the text box, so the checks below and the
        ' user see the same value; DatabaseName applies QualifySQL once more when it is read.
        tbDatabaseName.Text = Trim(CommonModule.QualifySQL(tbDatabaseName.Text))
        If tbDatabaseName.Text = "" Then
            MIMessageBox.Show(Telbebex.Resources.Dictionary.GetResource("strEnterDatabaseName"), Telbebex.Resources.Dictionary.GetResource("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Warning)
            Return
        End If
        Select Case m_Action
            Case WindowType.Open
                ' Existence is judged only against the items currently listed, so a name hidden by
                ' the filter counts as absent.
                If Not ContainsDatabase(tbDatabaseName.Text) Then
                    MIMessageBox.Show(Telbebex.Resources.Dictionary.GetResource("strDatabaseNotExists"), Telbebex.Resources.Dictionary.GetResource("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Warning)
                    tbDatabaseName.Focus()
                Else
                    'all is ok
                    Me.DialogResult = DialogResult.OK
                    CommonModule.DoEvents()
                End If
            Case WindowType.New
                If ContainsDatabase(tbDatabaseName.Text) Then
                    MIMessageBox.Show(Telbebex.Resources.Dictionary.GetResource("strDatabaseExists"), Telbebex.Resources.Dictionary.GetResource("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Warning)
                    tbDatabaseName.Focus()
                Else
                    ' Rejects names that begin with a digit, e.g. "1sales".
                    Dim forbiddenExpression As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("^([0-9].*)$")
                    If forbiddenExpression.IsMatch(tbDatabaseName.Text) Then
                        MIMessageBox.Show(Telbebex.Resources.Dictionary.GetResource("strInvalidDatabaseName"), Telbebex.Resources.Dictionary.GetResource("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Warning)
                        tbDatabaseName.Focus()
                        Return
                    End If
                    ' Allows only ASCII letters and digits, so "my_db" fails on the underscore. An
                    ' empty name has already been rejected above.
                    Dim allowedExpression As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("^([abcdefghijklmnopqrstuvwxyzzABCDEFGHIJKLMNOPQRSTUVWXYZZ0123456789]*)$")
                    If Not allowedExpression.IsMatch(tbDatabaseName.Text) Then
                        MIMessageBox.Show(Telbebex.Resources.Dictionary.GetResource("strInvalidDatabaseName"), Telbebex.Resources.Dictionary.GetResource("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Warning)
                        tbDatabaseName.Focus()
                        Return
                    End If
                    'Добавяне е възможно
                    Me.DialogResult = DialogResult.OK
                    CommonModule.DoEvents()
                End If
        End Select
    End Sub

    Private Function ContainsDatabase(ByVal DatabaseName As String) As Boolean
        Dim result As Boolean = False
        For Each dbname As Object In lbDatabases.Items
            ' The comparison ignores case, so "Sales" matches a listed "sales".
            If String.Compare(CStr(dbname), DatabaseName, True) = 0 Then
                result = True
                Exit For
            End If
        Next
        Return result
    End Function

    Private Sub FillDatabaseList(ByVal showAll As Boolean)
        Dim autoCompleteList As New AutoCompleteStringCollection()
        Dim databasesAsArray As List(Of String) = New List(Of String)
        Dim systemDatabases As List(Of String)
        ' RemoveAll below matches these names exactly and case-sensitively, so "Master" would stay
        ' in the list while "master" is removed.
        systemDatabases = New List(Of String) From {"master", "tempdb", "model", "msdb", "telbebexdatabasescatalog", "information_schema", "performance_schema", "sys", "mysql"}

        ' Throws if AvailableDatabases was never set, because AddRange does not accept Nothing.
        databasesAsArray.AddRange(AvailableDatabases)

        If Not showAll Then
            ' Drops any name whose lowercase form starts with one of these prefixes, e.g.
            ' "AcdPro2020" is removed.
            databasesAsArray = _
            (From databasesOnly In databasesAsArray _
             Where (Not databasesOnly.ToLowerInvariant().StartsWith("entrypro") AndAlso _
                    Not databasesOnly.ToLowerInvariant().StartsWith("acdpro") AndAlso _
                    Not databasesOnly.ToLowerInvariant().StartsWith("deltapro") AndAlso _
                    Not databasesOnly.ToLowerInvariant().StartsWith("trzpro") AndAlso _
                    Not databasesOnly.ToLowerInvariant().StartsWith("invoicepro") AndAlso _
                        Not databasesOnly.ToLowerInvariant().StartsWith("hotel"))).ToList()

            databasesAsArray.RemoveAll(AddressOf systemDatabases.Contains)
        End If

        ' Cleared first so that toggling the check box replaces the items instead of appending to
        ' them.
        lbDatabases.Items.Clear()

        autoCompleteList.AddRange(databasesAsArray.ToArray)

        lbDatabases.Items.AddRange(databasesAsArray.ToArray)

        ' Only Open mode attaches the filtered names as autocomplete suggestions; New mode leaves
        ' the text box's autocomplete settings untouched.
        If m_Action = WindowType.Open Then

            tbDatabaseName.AutoCompleteSource = AutoCompleteSource.CustomSource
            tbDatabaseName.AutoCompleteMode = AutoCompleteMode.SuggestAppend
            tbDatabaseName.AutoCompleteCustomSource = autoCompleteList

        End If
    End Sub

#End Region

End Class
