<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class CalendarForm
    Inherits MIForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
            Private components As System.ComponentModel.IContainer
    'Required by the Windows Form Designer
    Friend WithEvents btnOK As MIButton
    Friend WithEvents btnCancel As MIButton
    Friend WithEvents btnToday As MIButton
    Friend WithEvents CalendarToolTip As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CalendarForm))
            Me.btnOK = New Telbebex.Controls.MIButton()
            Me.btnCancel = New Telbebex.Controls.MIButton()
            Me.btnToday = New Telbebex.Controls.MIButton()
            Me.CalendarToolTip = New System.Windows.Forms.ToolTip(Me.components)
            Me.MyCalendar = New Telbebex.Controls.MICalendar()
            Me.SuspendLayout()
            '
            'btnOK
            '
            Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.btnOK.IsComboButton = False
            Me.btnOK.Location = New System.Drawing.Point(291, 6)
            Me.btnOK.Name = "btnOK"
            Me.btnOK.Size = New System.Drawing.Size(75, 23)
            Me.btnOK.TabIndex = 17
            Me.btnOK.Text = "ОК"
            '
            'btnCancel
            '
            Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.btnCancel.IsComboButton = False
            Me.btnCancel.Location = New System.Drawing.Point(291, 33)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(75, 23)
            Me.btnCancel.TabIndex = 18
            Me.btnCancel.Text = "Отказ"
            '
            'btnToday
            '
            Me.btnToday.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnToday.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnToday.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnToday.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.btnToday.IsComboButton = False
            Me.btnToday.Location = New System.Drawing.Point(291, 60)
            Me.btnToday.Name = "btnToday"
            Me.btnToday.Size = New System.Drawing.Size(75, 23)
            Me.btnToday.TabIndex = 19
            Me.btnToday.Text = "Днес"
            '
            'MyCalendar
            '
            Me.MyCalendar.ArrowsColor = System.Drawing.Color.White
            Me.MyCalendar.BackgroundColor = System.Drawing.Color.Beige
            Me.MyCalendar.Date = New Date(2004, 10, 8, 0, 0, 0, 0)
            Me.MyCalendar.DateColor = System.Drawing.Color.Black
            Me.MyCalendar.DayNameFontSize = 10
            Me.MyCalendar.DisabledColor = System.Drawing.Color.Gray
            Me.MyCalendar.FirstDayOfWeek = Telbebex.Controls.MICalendar.CalendarDayOfWeek.Monday
            Me.MyCalendar.FrameColor = System.Drawing.Color.DarkGreen
            Me.MyCalendar.GradientFromColor = System.Drawing.Color.LightGreen
            Me.MyCalendar.GradientToColor = System.Drawing.Color.DarkGreen
            Me.MyCalendar.LeftBorder = 0
            Me.MyCalendar.Location = New System.Drawing.Point(3, 6)
            Me.MyCalendar.MonthColor = System.Drawing.Color.Black
            Me.MyCalendar.Name = "MyCalendar"
            Me.MyCalendar.ShowOtherMonthsDays = True
            Me.MyCalendar.Size = New System.Drawing.Size(280, 227)
            Me.MyCalendar.TabIndex = 20
            Me.MyCalendar.TodayColor = System.Drawing.Color.Gold
            Me.MyCalendar.TopBorder = 0
            Me.MyCalendar.WeekBarColor = System.Drawing.Color.Beige
            Me.MyCalendar.WeekdayNameColor = System.Drawing.Color.Black
            Me.MyCalendar.WeekendColor = System.Drawing.Color.Red
            '
            'CalendarForm
            '
            Me.AcceptButton = Me.btnOK
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(372, 238)
            Me.Controls.Add(Me.MyCalendar)
            Me.Controls.Add(Me.btnToday)
            Me.Controls.Add(Me.btnCancel)
            Me.Controls.Add(Me.btnOK)
            Me.Culture = Telbebex.Resources.MILocalizableForm.SupportedCultures.Bulgarian
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.KeyPreview = True
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "CalendarForm"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Календар"
            Telbebex.Resources.Dictionary.ApplyResources(Me)
            Me.ResumeLayout(False)

        End Sub
    Public WithEvents MyCalendar As Telbebex.Controls.MICalendar
End Class
