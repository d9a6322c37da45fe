Partial Public Class MIDataGridViewer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Dim i As Integer
            'First clear databound item
            dgView.DataSource = Nothing
            'Release columns
            For i = dgView.Columns.Count - 1 To 0 Step -1
                dgView.Columns.RemoveAt(i)
            Next
            'Release rows
            For i = dgView.Rows.Count - 1 To 0 Step -1
                dgView.Rows.RemoveAt(i)
            Next
            Separator1.Dispose()

            mnuExport.Dispose()

            mnuItemExcel.Dispose()
            mnuItemExcel2010.Dispose()
            mnuItemWord.Dispose()
            mnuItemCSV.Dispose()
            mniItemText.Dispose()
            mnuItemXML.Dispose()
            mnuItemPDF.Dispose()
            mnuItemHTML.Dispose()
            mnuItemOpenOffice.Dispose()
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuExport = New System.Windows.Forms.ContextMenu
        Me.Separator1 = New System.Windows.Forms.ToolBarButton
        Me.tskReport = New Telbebex.Controls.TaskPane.MITaskPane
        Me.dgView = New Telbebex.Controls.MIDataGridView
        Me.mniItemText = New Telbebex.Controls.MIMenuItem
        Me.mnuItemExcel = New Telbebex.Controls.MIMenuItem
        Me.mnuItemExcel2010 = New Telbebex.Controls.MIMenuItem
        Me.mnuItemWord = New Telbebex.Controls.MIMenuItem
        Me.mnuItemCSV = New Telbebex.Controls.MIMenuItem
        Me.mnuItemXML = New Telbebex.Controls.MIMenuItem
        Me.mnuItemPDF = New Telbebex.Controls.MIMenuItem
        Me.mnuItemHTML = New Telbebex.Controls.MIMenuItem
        Me.mnuItemOpenOffice = New Telbebex.Controls.MIMenuItem
        CType(Me.dgView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mnuExport
        '
        Me.mnuExport.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mniItemText, Me.mnuItemExcel, Me.mnuItemExcel2010, Me.mnuItemWord, Me.mnuItemCSV, Me.mnuItemXML, Me.mnuItemPDF, Me.mnuItemHTML, Me.mnuItemOpenOffice})
        '
        'Separator1
        '
        Me.Separator1.Name = "Separator1"
        Me.Separator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tskReport
        '
        Me.tskReport.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tskReport.AutoScroll = True
        Me.tskReport.CornerStyle = Telbebex.Controls.TaskPane.TaskFrameCornerStyle.SystemDefault
        Me.tskReport.Location = New System.Drawing.Point(328, 34)
        Me.tskReport.Name = "tskReport"
        Me.tskReport.Size = New System.Drawing.Size(240, 323)
        Me.tskReport.TabIndex = 2
        '
        'dgView
        '
        Me.dgView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgView.Location = New System.Drawing.Point(0, 34)
        Me.dgView.Name = "dgView"
        Me.dgView.Size = New System.Drawing.Size(328, 326)
        Me.dgView.TabIndex = 1
        Me.dgView.ReaderModeEnabled = True
        Me.dgView.Type = Telbebex.Controls.MIDataGridView.DataGridViewType.Editable
        '
        'mnuItemExcel
        '
        Me.mnuItemExcel.Index = 0
        Me.mnuItemExcel.MenuIcon = Nothing
        Me.mnuItemExcel.Name = "mnuItemExcel"
        Me.mnuItemExcel.OwnerDraw = True
        Me.mnuItemExcel.SecurityType = Telbebex.Controls.MIMenuItem.SecurityTypes.None
        '
        'mnuItemExcel2010
        '
        Me.mnuItemExcel2010.Index = 1
        Me.mnuItemExcel2010.MenuIcon = Nothing
        Me.mnuItemExcel2010.Name = "mnuItemExcel2010"
        Me.mnuItemExcel2010.OwnerDraw = True
        Me.mnuItemExcel2010.SecurityType = Telbebex.Controls.MIMenuItem.SecurityTypes.None
        '
        'mnuItemWord
        '
        Me.mnuItemWord.Index = 2
        Me.mnuItemWord.MenuIcon = Nothing
        Me.mnuItemWord.Name = "mnuItemWord"
        Me.mnuItemWord.OwnerDraw = True
        Me.mnuItemWord.SecurityType = Telbebex.Controls.MIMenuItem.SecurityTypes.None
        '
        'mnuItemCSV
        '
        Me.mnuItemCSV.Index = 3
        Me.mnuItemCSV.MenuIcon = Nothing
        Me.mnuItemCSV.Name = "mnuItemCSV"
        Me.mnuItemCSV.OwnerDraw = True
        Me.mnuItemCSV.SecurityType = Telbebex.Controls.MIMenuItem.SecurityTypes.None
        '
        'mniItemText
        '
        Me.mniItemText.Index = 4
        Me.mniItemText.MenuIcon = Nothing
        Me.mniItemText.Name = "mniItemText"
        Me.mniItemText.OwnerDraw = True
        Me.mniItemText.SecurityType = Telbebex.Controls.MIMenuItem.SecurityTypes.None
        '
        'mnuItemXML
        '
        Me.mnuItemXML.Index = 5
        Me.mnuItemXML.MenuIcon = Nothing
        Me.mnuItemXML.Name = "mnuItemXML"
        Me.mnuItemXML.OwnerDraw = True
        Me.mnuItemXML.SecurityType = Telbebex.Controls.MIMenuItem.SecurityTypes.None
        '
        'mnuItemPDF
        '
        Me.mnuItemPDF.Index = 6
        Me.mnuItemPDF.MenuIcon = Nothing
        Me.mnuItemPDF.Name = "mnuItemPDF"
        Me.mnuItemPDF.OwnerDraw = True
        Me.mnuItemPDF.SecurityType = Telbebex.Controls.MIMenuItem.SecurityTypes.None
        '
        'mnuItemHTML
        '
        Me.mnuItemHTML.Index = 7
        Me.mnuItemHTML.MenuIcon = Nothing
        Me.mnuItemHTML.Name = "mnuItemHTML"
        Me.mnuItemHTML.OwnerDraw = True
        Me.mnuItemHTML.SecurityType = Telbebex.Controls.MIMenuItem.SecurityTypes.None
        '
        'mnuItemOpenOffice
        '
        Me.mnuItemOpenOffice.Index = 8
        Me.mnuItemOpenOffice.MenuIcon = Nothing
        Me.mnuItemOpenOffice.Name = "mnuItemOpenOffice"
        Me.mnuItemOpenOffice.OwnerDraw = True
        Me.mnuItemOpenOffice.SecurityType = Telbebex.Controls.MIMenuItem.SecurityTypes.None
        '
        'MIDataGridViewer
        '
        Me.Controls.Add(Me.tskReport)
        Me.Controls.Add(Me.dgView)
        Me.Name = "MIDataGridViewer"
        Me.Size = New System.Drawing.Size(568, 360)
        CType(Me.dgView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tskReport As Telbebex.Controls.TaskPane.MITaskPane
    Friend WithEvents dgView As Telbebex.Controls.MIDataGridView
    Friend WithEvents Separator1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuExport As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuItemExcel As Telbebex.Controls.MIMenuItem
    Friend WithEvents mnuItemExcel2010 As Telbebex.Controls.MIMenuItem
    Friend WithEvents mnuItemWord As Telbebex.Controls.MIMenuItem
    Friend WithEvents mnuItemCSV As Telbebex.Controls.MIMenuItem
    Friend WithEvents mniItemText As Telbebex.Controls.MIMenuItem
    Friend WithEvents mnuItemXML As Telbebex.Controls.MIMenuItem
    Friend WithEvents mnuItemPDF As Telbebex.Controls.MIMenuItem
    Friend WithEvents mnuItemHTML As Telbebex.Controls.MIMenuItem
    Friend WithEvents mnuItemOpenOffice As Telbebex.Controls.MIMenuItem

End Class
