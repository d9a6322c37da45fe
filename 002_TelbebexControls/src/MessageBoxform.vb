Imports System.Drawing.Drawing2D

''' <summary>
''' Modal message box. The caller reads FormResult after the form closes. Tag holds the icon choice
''' as a number, where 0 means no icon.
''' </summary>
Public Class MessageBoxform

    ''' ***********************************************************************************************
    ''' Variables
    ''' ***********************************************************************************************
    ''' <summary>
    ''' The dialog result
    ''' </summary>
    ''' <remarks>The result that will be returned when the form is closed</remarks>
    Private m_FormResult As MIMessageBox.DialogResult
    ''' <summary>
    ''' Loaded in Load from an embedded .ico resource and released in Dispose.
    ''' </summary>
    Private myIcon As System.Drawing.Icon

    ''' ***********************************************************************************************
    ''' Properties
    ''' ***********************************************************************************************
    ''' <summary>
    ''' Gets the MIMessageBox.Buttons
    ''' </summary>
    ''' <returns>The FormResult value</returns>
    Public ReadOnly Property FormResult() As MIMessageBox.DialogResult
        Get
            Return m_FormResult
        End Get
    End Property

#Region " Constructor "

    Public Sub New()
        MyBase.New()
        ' 
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' If setting Owner throws, the rest of Load is skipped. No icon is loaded and FormResult keeps
    ''' its initial value.
    ''' </summary>
    Private Sub MessageBoxform_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim IconName As String
        ' --Set the form Owner so the form will be on top over form Owner
        Try
            If MIMessageBox.bHaveOwner = True AndAlso Not IsNothing(MIMessageBox.pLogoForm) Then
                Me.Owner = MIMessageBox.pLogoForm
            End If
        Catch ex As Exception
            Return
        End Try
        ' --Set the Icon
        If CByte(Me.Tag) <> 0 Then
            ' The resource name is the enum member name plus ".ico". Renaming a member of
            ' MIMessageBoxIcon breaks this lookup.
            IconName = CType(Me.Tag, MIMessageBox.MIMessageBoxIcon).ToString & ".ico"
            myIcon = New Icon(Me.GetType().Assembly.GetManifestResourceStream(IconName))
        End If
        ' --Set the default return value (the one that is return when the form is closed not by clicking one of the form buttons
        If btnCancel.Tag IsNot "" Then
            ' -- If the [X] button is pressed will return Cancel
            m_FormResult = MIMessageBox.DialogResult.Cancel
        ElseIf btnNo.Tag IsNot "" Then
            ' Reached only when btnCancel has no tag. For closing without a button, Cancel wins
            ' over No and No wins over OK.
            m_FormResult = MIMessageBox.DialogResult.No
        ElseIf btnOK.Tag IsNot "" Then
            m_FormResult = MIMessageBox.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Runs on every activation, so focus returns to the default button each time the dialog
    ''' regains focus.
    ''' </summary>
    Private Sub MessageBoxform_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        'Activate the Form
        Me.Activate()
        GetDefaultButton.Focus()
    End Sub

    ''' <summary>
    ''' Works only because the designer sets KeyPreview = True, which lets the form see keys before
    ''' the focused button does.
    ''' </summary>
    Private Sub MessageBoxform_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' --------------------------------------------------------------------------------------------
        ' Key processed when form has the focus
        ' --------------------------------------------------------------------------------------------
        Select Case e.KeyCode
            Case Keys.Enter
                'Press Enter => press the DefaultButton (LOAD method)
                GetDefaultButton.Focus()
                ' SendWait blocks until the Enter key is processed, so the focused default button
                ' clicks itself before this handler returns.
                System.Windows.Forms.SendKeys.SendWait("{ENTER}")
            ' Closes without setting a result, so FormResult stays as chosen in Load.
            Case Keys.Escape
                ' Press Esc => close the form
                Me.Close()
            Case Else
                ' Keys.ToString gives the member name: Keys.O gives "O", and Keys.D1 gives "D1",
                ' which does not match "D".
                Dim sKey As String = e.KeyCode.ToString.ToUpperInvariant
                Select Case sKey
                    Case "O", "Y", "D"
                        ' Press O (OK), Y (Yes), D(Da.bg) => press [Yes] or [OK] if [Yes] does not exists
                        If btnYes.Visible Then
                            ' --Yes
                            btnYes_Click(sender, e)
                        ElseIf btnOK.Visible Then
                            ' --OK
                            btnOK_Click(sender, e)
                        Else
                            ' --Do nothing, form disable button
                        End If
                    ' Unlike O/Y/D, these keys do not check whether the button is visible. They
                    ' set the result and close the form either way.
                    Case "N", "K"
                        ' Press N (No), K (Ne.bg) => press [No]
                        btnNo_Click(sender, e)
                    Case "C", "F"
                        ' Press C (Cancel), F (Otkaz.bg) => press [Cancel]
                        btnCancel_Click(sender, e)
                    Case "A"
                        ' Press A (Abort) => press [Abort]
                        btnAbort_Click(sender, e)
                    Case "R"
                        ' Press R (Retry) => press [Retry]
                        btnRetry_Click(sender, e)
                    Case "I"
                        ' Press I (Ingore) => press [Ignore]
                        btnIgnore_Click(sender, e)
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Tag must be numeric here and in Load. A positive Tag means an icon is expected.
    ''' </summary>
    Private Sub MessageBoxform_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim MyTag As Integer
        MyTag = CInt(Me.Tag)
        If MyTag > 0 Then
            ' Reruns Load when the icon is still missing. That also resets FormResult to its close
            ' default.
            If myIcon Is Nothing Then Call MessageBoxform_Load(Me, New EventArgs())
        End If
        If MyTag > 0 Then
            e.Graphics.DrawIcon(Me.myIcon, 12, 12)
        End If
    End Sub

#End Region

#Region " Events "

    ''' <summary>
    ''' Every handler sets m_FormResult before Close, so the value is in place when the caller reads
    ''' FormResult.
    ''' </summary>
    Private Sub btnAbort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAbort.Click
        m_FormResult = MIMessageBox.DialogResult.Abort
        Me.Close()
    End Sub

    Private Sub btnRetry_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRetry.Click
        m_FormResult = MIMessageBox.DialogResult.Retry
        Me.Close()
    End Sub

    Private Sub btnIgnore_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnIgnore.Click
        m_FormResult = MIMessageBox.DialogResult.Ignore
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        m_FormResult = MIMessageBox.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        m_FormResult = MIMessageBox.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnYes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYes.Click
        m_FormResult = MIMessageBox.DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub btnNo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNo.Click
        m_FormResult = MIMessageBox.DialogResult.No
        Me.Close()
    End Sub

    Private Sub btnYestoAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYestoAll.Click
        m_FormResult = MIMessageBox.DialogResult.YestoAll
        Me.Close()
    End Sub

    Private Sub btnNotoAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNotoAll.Click
        m_FormResult = MIMessageBox.DialogResult.NotoAll
        Me.Close()
    End Sub

    Private Sub btnRegistration_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRegistration.Click
        m_FormResult = MIMessageBox.DialogResult.Registration
        Me.Close()
    End Sub

#End Region


    ''' <summary>
    ''' Each Button on the form needs a non-null Tag, and any non-empty Tag must convert with CInt.
    ''' The first match in Controls order wins.
    ''' </summary>
    Private Function GetDefaultButton() As Button
        Dim c As Control
        Dim i As Integer
        Dim btn As Button = Nothing
        For Each c In Controls
            If TypeOf (c) Is Button Then
                If DirectCast(c, Button).Tag.ToString <> "" Then
                    i = CInt(DirectCast(c, Button).Tag)
                    If i = MIMessageBox.pDefaultButton Then
                        btn = DirectCast(c, Button)
                        Exit For
                    End If
                End If
            End If
        Next
        ' Nothing when no tagged button matches pDefaultButton.
        Return btn

    End Function


End Class
