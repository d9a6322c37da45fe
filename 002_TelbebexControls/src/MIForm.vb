#Region " Imports """

Imports Telbebex.Resources

#End Region

Public Class MIForm
    Inherits Telbebex.Resources.MILocalizableForm

#Region " Миам "

#Region " Класови променливи """

    Private Style As SkinManager.Style
    Private mySkinManager As SkinManager
    Private brush As TextureBrush

#End Region

#Region " Конструктори """

    ''' <summary>
    ''' InitSkin repeats the brush setup on Load, after designer properties such as
    ''' RightToLeftLayout have been applied.
    ''' </summary>
    Public Sub New()
        Me.DoubleBuffered = True

        'defines positions of buttons at RtL
        If Me.RightToLeftLayout AndAlso Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes Then
            InitializeBrush()
        End If

        If Not DesignModeDetected() Then
            If SkinManager.ApplySkin Then
                ' Set only when skinning is on at construction, so turning ApplySkin on later does
                ' not give this form user painting.
                Me.SetStyle(ControlStyles.UserPaint Or _
                            ControlStyles.AllPaintingInWmPaint Or _
                            ControlStyles.Selectable Or _
                            ControlStyles.ResizeRedraw Or _
                            ControlStyles.DoubleBuffer, True)
                Me.SetStyle(ControlStyles.Opaque, False)
            End If

            ' The shared SkinChanged event now holds this form until Dispose removes the handler.
            mySkinManager = New SkinManager(Me)
            'Добавяме събитието, което да се грижи за 
            'възстановяването на контролата в случай на смяна на фона.
            AddHandler SkinManager.SkinChanged, AddressOf RepaintControl
        End If
    End Sub

#End Region

#Region " Методи """

    ''' <summary>
    ''' Checks if the current form is being opened
    ''' at Design Time or at Run time.
    ''' </summary>
    ''' <returns>True if the form is being designed
    ''' or false if the form is being opened at Run time.</returns>
    ''' <remarks>Used to prevent the applying of custom properties
    ''' from the Windows form in the Design Time.</remarks>
    Protected Function DesignModeDetected() As Boolean
        ' Component.GetService returns Nothing when the form has no site, so this is True only
        ' once a designer host has sited the form.
        Return CType(GetService(GetType(System.ComponentModel.Design.IDesignerHost)), System.ComponentModel.Design.IDesignerHost) IsNot Nothing
    End Function

    ''' <summary>
    ''' Overrides the Dispose method to unhandle the event attached within the
    ''' constructor to the Skin Changed event.
    ''' </summary>
    ''' <param name="disposing">Identifies if the control should be completely disposed.</param>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If mySkinManager IsNot Nothing Then
                ' SkinChanged is shared, so without this removal the static event keeps the form
                ' alive and still calls RepaintControl after disposal.
                RemoveHandler SkinManager.SkinChanged, AddressOf RepaintControl
                mySkinManager.Dispose()
                mySkinManager = Nothing
            End If
            If brush IsNot Nothing Then
                brush.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' The method which will repaint the form and its controls.
    ''' </summary>
    ''' <param name="sender">The manager's instance.</param>
    ''' <param name="e">Event arguments.</param>
    ''' <remarks>Attached as a handler to a shared SkinChanged event.</remarks>
    Private Sub RepaintControl(ByVal sender As Object, ByVal e As EventArgs)
        ' InitSkin comes first so the new background and colors are in place before the repaint.
        InitSkin()
        Invalidate()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        InitSkin()

        MyBase.OnLoad(e)

    End Sub

    ''' <summary>
    ''' Initializes the information needed to draw the form and/or its individual controls.
    ''' </summary>
    Public Sub InitSkin()
        If SkinManager.ApplySkin Then
            'defines positions of buttons at RtL
            If Me.RightToLeftLayout AndAlso Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes Then
                InitializeBrush()
            End If

            mySkinManager.SetControlBackground(DockStyle.None)

            'here we will specify transparency of buttons and check boxes and radio buttons
            For Each control As Control In Me.Controls
                If TypeOf (control) Is MIButton Then
                    If mySkinManager.IsButtonTransparent Then
                        CType(control, MIButton).BackColor = Color.FromArgb(0, control.BackColor)
                    End If
                ElseIf TypeOf (control) Is MICheckBox Then
                    If SkinManager.IsCheckBoxTransparent Then
                        CType(control, MICheckBox).BackColor = Color.FromArgb(0, control.BackColor)
                    End If
                ElseIf TypeOf (control) Is MIRadioButton Then
                    If SkinManager.IsRadioButtonTransparent Then
                        CType(control, MIRadioButton).BackColor = Color.FromArgb(0, control.BackColor)
                    End If
                ElseIf TypeOf (control) Is Label Then
                    If SkinManager.IsLabelTransparent Then
                        CType(control, Label).FlatStyle = Windows.Forms.FlatStyle.Standard
                        CType(control, Label).BackColor = Color.FromArgb(0, control.BackColor)
                    End If
                End If
            Next
        Else
            ' Alpha 255 makes the colors opaque again with the same RGB, undoing the skinned
            ' branch.
            Me.BackgroundImage = Nothing
            For Each control As Control In Me.Controls
                If TypeOf (control) Is MIButton Then
                    CType(control, MIButton).BackColor = Color.FromArgb(255, control.BackColor)
                ElseIf TypeOf (control) Is MICheckBox Then
                    CType(control, MICheckBox).BackColor = Color.FromArgb(255, control.BackColor)
                ElseIf TypeOf (control) Is MIRadioButton Then
                    CType(control, MIRadioButton).BackColor = Color.FromArgb(255, control.BackColor)
                ElseIf TypeOf (control) Is MILabel Then
                    CType(control, MILabel).FlatStyle = Windows.Forms.FlatStyle.Standard
                    CType(control, MILabel).BackColor = Color.FromArgb(255, control.BackColor)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Calls the MyBase.Activate function.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub ActivateMe(ByVal sender As Object, ByVal e As EventArgs)
        ' The EventHandler signature lets this be attached directly to an event to activate the
        ' form.
        MyBase.Activate()
    End Sub

#End Region

#Region " // "

#Region "Support RtL property "

    Private Sub InitializeBrush()
        ' The previous brush is disposed before it is replaced so repeated skin changes do not
        ' pile up GDI handles; a skin without a background image leaves no brush.
        If Not (brush Is Nothing) Then
            brush.Dispose()
            brush = Nothing
        End If
        If Not SkinManager.ControlBackgroundImage Is Nothing Then
            brush = New TextureBrush(SkinManager.ControlBackgroundImage)
        End If
    End Sub

    ''' <summary>
    ''' Overrides the painting procedure, so it will support mirrored background
    ''' when the form has RTL property set to True.
    ''' </summary>
    ''' <param name="e">The arguments.</param>
    ''' <remarks>It's purpose is to enable another background image if the form is
    ''' working in RTL mode.</remarks>
    <System.Diagnostics.DebuggerStepThrough()> _
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If SkinManager.ApplySkin Then
            If Me.RightToLeftLayout AndAlso Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes AndAlso brush IsNot Nothing Then
                ' Fills the whole client area with the tiled image before base painting, so
                ' controls draw over it.
                e.Graphics.FillRectangle(brush, ClientRectangle)
            End If
        End If
        MyBase.OnPaint(e)
    End Sub

    Protected Overrides Sub OnMove(ByVal e As System.EventArgs)
        MyBase.OnMove(e)
        If SkinManager.ApplySkin Then
            If Me.RightToLeftLayout AndAlso Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes Then
                If (Not Me.MdiParent Is Nothing) Then
                    ' For an MDI child every sibling is invalidated with this form's
                    ' ClientRectangle, so their backgrounds are redrawn after this form moves.
                    For i As Integer = 0 To Me.MdiParent.MdiChildren.Length - 1
                        Me.MdiParent.MdiChildren(i).Invalidate(ClientRectangle, False)
                    Next
                Else
                    Me.Invalidate(ClientRectangle, False)
                End If
            End If
        End If
    End Sub

#End Region

#End Region

#End Region

End Class
