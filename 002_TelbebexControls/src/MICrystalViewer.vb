' Shows a report through a Crystal Reports viewer hosted in a user control with its own toolbar,
' export, email and zoom commands. Callers set ReportSource and ParameterFieldInfo on the hidden
' holder m_CRV, and Load copies them once into the visible BaseCrystalReportViewer. Toolbar clicks
' are routed by button position to paging, refresh, export, email, zoom, or to events the host
' must handle for printing and closing. Export reaches private viewer members by reflection and
' falls back to the viewer's own export dialog when that fails. Email fills the shared
' CommonModule.EmailProperties, queues a clone and runs the send task.
Imports System.ComponentModel
Imports Telbebex.Resources.Dictionary
Imports Telbebex.Common
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Net.Mime
Imports System.IO
Imports CrystalDecisions.Windows.Forms
Imports System.Security.Permissions
Imports System.Text.RegularExpressions

<Description("Telbebex Crystal Reports Viewer"), ToolboxBitmap(GetType(CrystalReportViewer))> _
Partial Public Class MICrystalViewer

    ''' <summary>
    ''' Raised by toolbar button 4; the control does no printing itself, so a host that ignores this
    ''' event gets no print.
    ''' </summary>
    Public Event Print_Document()
    ''' <summary>
    ''' Raised after a viewer error has been reported; Sender is the viewer's error source and e is
    ''' the Crystal ExceptionEventArgs.
    ''' </summary>
    Public Event SourceError(ByVal Sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Raised by toolbar button 9; closing is left to the host.
    ''' </summary>
    Public Event m_Close()

    ''' <summary>
    ''' Holder for the report source and parameters; it is never shown, and SendEmail exports from
    ''' its ReportSource.
    ''' </summary>
    Private m_CRV As CrystalReportViewer
    ''' <summary>
    ''' Last accepted manual zoom percentage, kept within 25 to 400 by btnOKClick; it starts at 100
    ''' and persists between openings of the zoom dialog.
    ''' </summary>
    Private m_ZoomFactor As Integer = 100

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        m_CRV = New CrystalReportViewer

    End Sub

#Region "Properties"

    ''' <summary>
    ''' Reads and writes m_CRV only; a value set after Load never reaches BaseCrystalReportViewer,
    ''' because the copy happens only in the Load handler.
    ''' </summary>
    Public Property ReportSource() As Object
        Get
            Return m_CRV.ReportSource
        End Get
        Set(ByVal Value As Object)
            m_CRV.ReportSource = Value
        End Set
    End Property

    ''' <summary>
    ''' Like ReportSource, this is copied to the visible viewer only during Load.
    ''' </summary>
    Public Property ParameterFieldInfo() As ParameterFields
        Get
            Return m_CRV.ParameterFieldInfo
        End Get
        Set(ByVal Value As ParameterFields)
            m_CRV.ParameterFieldInfo = Value
        End Set
    End Property

#End Region
#Region "Events"


    Private Sub MICrystalViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.ViewerToolbar.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

        ' The only place the held source and parameters reach the visible viewer.
        BaseCrystalReportViewer.ReportSource = m_CRV.ReportSource
        BaseCrystalReportViewer.ParameterFieldInfo = m_CRV.ParameterFieldInfo

        Me.BaseCrystalReportViewer.BorderStyle = BorderStyle.None
        Me.BaseCrystalReportViewer.EnableDrillDown = False
        ' Places the toolbar at the top and the panel below it, using the viewer's current
        ' position and width.
        ResizeUserControls()

        ' GetResourceString returns a placeholder in design mode, so the designer can render the
        ' control without loading resources.
        Me.btnPrint.ToolTipText = GetResourceString("strPrint")
        Me.btnRefresh.ToolTipText = GetResourceString("strRefresh")
        Me.btnExport.ToolTipText = GetResourceString("strExport")
        Me.btnEmail.ToolTipText = GetResourceString("strEmail")
        Me.btnZoom.ToolTipText = GetResourceString("strZoom")
        Me.btnExit.ToolTipText = GetResourceString("strExitStatus")

        Me.mnuManualZoom.Text = GetResourceString("strByChoice")
    End Sub

    Private Sub ViewerToolbar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ViewerToolbar.ButtonClick

        ' The cases depend on the designer's button order (first, previous, next, last, print,
        ' refresh, export, email, zoom, exit); reordering the buttons changes which action runs.
        Dim ind As Integer = Me.ViewerToolbar.Buttons.IndexOf(e.Button)
        Select Case ind
            Case 0 : Me.BaseCrystalReportViewer.ShowFirstPage()
            Case 1 : Me.BaseCrystalReportViewer.ShowPreviousPage()
            Case 2 : Me.BaseCrystalReportViewer.ShowNextPage()
            Case 3 : Me.BaseCrystalReportViewer.ShowLastPage()
            Case 4 : RaiseEvent Print_Document()
            Case 5 : Me.RefreshReport()
            Case 6 : Me.ExportReport(Me.BaseCrystalReportViewer)
            Case 7 : Me.SendEmail()
            ' Clicking the zoom button itself resets the zoom to 100 percent; the fixed levels
            ' come from the menu handlers below.
            Case 8 : Me.BaseCrystalReportViewer.Zoom(100)
            Case 9 : RaiseEvent m_Close()
        End Select

    End Sub

    Private Sub ExportReport(ByVal report As CrystalReportViewer)
        Try
            ' Reads the viewer's private pageView field by reflection; if the field is missing or
            ' any step here or in Export throws, the Catch opens the viewer's built-in export
            ' instead.
            Dim pv As PageView = CType(report.GetType().GetField("pageView", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance).GetValue(report), PageView)

            Dim activeDocument As ReportDocumentBase = pv.GetActiveDocument()
            Dim tabCtl As TabControl = CType(pv.GetType().GetField("tabControl", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance).GetValue(pv), TabControl)
            Dim crViewer As CrystalReportViewer = CType(pv.GetType().GetField("crViewer", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance).GetValue(pv), CrystalReportViewer)

            ' With no active document nothing happens and the built-in export is not used.
            If (Not activeDocument Is Nothing) Then
                Me.Cursor = Cursors.WaitCursor
                crViewer.Cursor = Cursors.WaitCursor

                ' The current document tab is disabled while exporting. Finally re-enables it and
                ' restores both cursors even when Export throws; that exception then reaches the
                ' outer Catch.
                Dim baseTab As TabPage = CType(tabCtl.GetControl(tabCtl.SelectedIndex),  _
                    DocumentControl)
                baseTab.Enabled = False

                Try
                    Export(activeDocument)
                Finally
                    baseTab.Enabled = True

                    Me.Cursor = Cursors.Default
                    crViewer.Cursor = Cursors.Default
                End Try
            End If
        Catch ex As Exception
            report.ExportReport()
        End Try
    End Sub

    Private Sub Export(ByVal baseDocument As CrystalDecisions.Windows.Forms.ReportDocumentBase)
        ' Derives the Crystal forms assembly path from the location of the System.Windows.Forms
        ' assembly. The file URI prefix is stripped, slashes become backslashes, the text is
        ' lowercased, "microsoft.net\" is removed, and everything from "system.windows.forms"
        ' onward is cut off before the fixed subpath is appended. If that name is not found,
        ' IndexOf gives -1 and Substring throws.
        Dim fw As String = Regex.Replace(GetType(Form).Assembly.CodeBase, "file:///", "")
        fw = Regex.Replace(fw, "/", "\")
        fw = fw.ToLowerInvariant
        fw = fw.Replace("microsoft.net\", "")
        fw = fw.Substring(0, fw.ToLowerInvariant.IndexOf("system.windows.forms"))
        fw += "CrystalDecisions.Windows.Forms\13.0.2000.0__692fbea5521e1304\CrystalDecisions.Windows.Forms.dll"
        ' Collects the public static methods of CRViewerSys from the loaded assembly to find its
        ' localized string lookup.
        Dim methods As System.Reflection.MethodInfo() = System.Reflection.Assembly.LoadFrom(fw).GetType("CrystalDecisions.Windows.Forms.CRViewerSys").GetMethods(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Static)
        Dim method As System.Reflection.MethodInfo = Nothing

        ' Picks the first GetString overload whose two parameters are each String or CultureInfo,
        ' to match the calls below that pass (ProductLocale, key). If none matches, method stays
        ' Nothing and the first Invoke throws, which leads to the fallback export.
        For Each element As System.Reflection.MethodInfo In methods
            If element.Name = "GetString" Then
                Dim params As System.Reflection.ParameterInfo() = element.GetParameters
                If params.Length = 2 Then
                    If (params(0).ParameterType.Name = "String" OrElse params(0).ParameterType.Name = "CultureInfo") AndAlso (params(1).ParameterType.Name = "String" OrElse params(1).ParameterType.Name = "CultureInfo") Then
                        method = element
                        Exit For
                    End If
                End If
            End If
        Next

        'get the locale manager
        Dim locManager As LocaleManager = CType(baseDocument.GetType().GetProperty("LocaleManager", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance).GetValue(baseDocument, New Object() {}), LocaleManager)

        ' display file dialog
        Dim filePermission As FileIOPermission = New FileIOPermission(PermissionState.Unrestricted)
        Dim fSaveDialog As SaveFileDialog
        ' The unrestricted file permission is asserted before the dialog is created and stays in
        ' effect until this method returns.
        filePermission.Assert()
        fSaveDialog = New SaveFileDialog
        ' fEntries maps a zero-based filter position to a format token. Eight of its twelve slots
        ' are used, and the fEntryCount guards keep writes inside the array.
        Dim fEntries As String() = New String(11) {}
        Dim i As Integer
        For i = 0 To 11
            fEntries(i) = String.Empty
        Next i
        Dim fEntryCount As Integer = 0
        Dim mainDocument As MainReportDocument = baseDocument.GetMainDocument

        ' Without a main document no dialog is shown and nothing is exported.
        If Not mainDocument Is Nothing Then
            fSaveDialog.FileName = mainDocument.ReportInfo.ReportTitle
            fSaveDialog.Title = CStr(method.Invoke(Nothing, New Object() {locManager.ProductLocale, "ID_EXPORT"}))
            Dim filterSeparator As String = "|"

            Dim filter As String = String.Empty

            ' Each localized filter string is appended in the same order its token goes into
            ' fEntries; that order must stay in step, because the chosen FilterIndex is resolved
            ' through fEntries.
            filter = CStr(method.Invoke(Nothing, New Object() {locManager.ProductLocale, "IDS_FILEFILTER_PDF"}))
            filter += filterSeparator
            If fEntryCount < 12 Then
                fEntries(fEntryCount) = "PDF"
                fEntryCount = fEntryCount + 1
            End If

            filter += CStr(method.Invoke(Nothing, New Object() {locManager.ProductLocale, "IDS_FILEFILTER_XLS"}))
            filter += filterSeparator
            If fEntryCount < 12 Then
                fEntries(fEntryCount) = "Excel"
                fEntryCount = fEntryCount + 1
            End If

            filter += CStr(method.Invoke(Nothing, New Object() {locManager.ProductLocale, "IDS_FILEFILTER_RECORD_XLS"}))
            filter += filterSeparator
            If fEntryCount < 12 Then
                fEntries(fEntryCount) = "ExcelRecord"
                fEntryCount = fEntryCount + 1
            End If

            filter += CStr(method.Invoke(Nothing, New Object() {locManager.ProductLocale, "IDS_FILEFILTER_DOC"}))
            filter += filterSeparator
            If fEntryCount < 12 Then
                fEntries(fEntryCount) = "Word"
                fEntryCount = fEntryCount + 1
            End If

            filter += CStr(method.Invoke(Nothing, New Object() {locManager.ProductLocale, "IDS_FILEFILTER_XML"}))
            filter += filterSeparator
            If fEntryCount < 12 Then
                fEntries(fEntryCount) = "XML"
                fEntryCount = fEntryCount + 1
            End If

            filter += CStr(method.Invoke(Nothing, New Object() {locManager.ProductLocale, "IDS_FILEFILTER_RPT"}))
            filter += filterSeparator
            If fEntryCount < 12 Then
                fEntries(fEntryCount) = "RPT"
                fEntryCount = fEntryCount + 1
            End If

            filter += CStr(method.Invoke(Nothing, New Object() {locManager.ProductLocale, "IDS_FILEFILTER_EDITABLERTF"}))
            filter += filterSeparator
            If fEntryCount < 12 Then
                fEntries(fEntryCount) = "ERTF"
                fEntryCount = fEntryCount + 1
            End If

            ' The last filter gets no trailing separator, so the Filter string does not end with
            ' an empty segment.
            filter += CStr(method.Invoke(Nothing, New Object() {locManager.ProductLocale, "IDS_FILEFILTER_RTF"}))
            If fEntryCount < 12 Then
                fEntries(fEntryCount) = "RTF"
                fEntryCount = fEntryCount + 1
            End If

            fSaveDialog.Filter = filter

            Dim saveResult As System.Windows.Forms.DialogResult
            Try
                ' If showing the dialog throws InvalidOperationException, it is shown once more
                ' with the report-title default cleared; a second failure propagates.
                saveResult = fSaveDialog.ShowDialog
            Catch x As System.InvalidOperationException
                fSaveDialog.FileName = ""
                saveResult = fSaveDialog.ShowDialog
            End Try

            If saveResult = Windows.Forms.DialogResult.OK Then
                Dim exportOpts As ExportOptions = New ExportOptions
                ' This default is replaced by every matching case below, and an unmatched entry
                ' exits instead.
                exportOpts.ExportFormatType = ExportFormatType.CrystalReport


                ' FilterIndex is one-based: choosing the third filter gives 3, so index 2 reads
                ' "ExcelRecord". An index at or beyond fEntryCount leaves fEntry empty, and Case
                ' Else exits without exporting.
                Dim index As Integer = fSaveDialog.FilterIndex - 1
                Dim fEntry As String = String.Empty
                If index < fEntryCount Then
                    fEntry = fEntries(index)
                End If

                Dim fileExt As String = ""


                Select Case fEntry
                    Case "PDF"
                        exportOpts.ExportFormatType = ExportFormatType.PortableDocFormat
                        fileExt = ".pdf"

                    Case "Excel"
                        exportOpts.ExportFormatType = ExportFormatType.Excel
                        ' Spreadsheet export uses the options from
                        ' CreateDefaultExcelExportOptions.
                        exportOpts.FormatOptions = CreateDefaultExcelExportOptions()
                        fileExt = ".xls"

                    Case "ExcelRecord"
                        exportOpts.ExportFormatType = ExportFormatType.ExcelRecord
                        fileExt = ".xls"

                    Case "Word"
                        exportOpts.ExportFormatType = ExportFormatType.WordForWindows
                        fileExt = ".doc"

                    Case "RTF"
                        exportOpts.ExportFormatType = ExportFormatType.RichText
                        fileExt = ".rtf"

                    Case "RPT"
                        exportOpts.ExportFormatType = ExportFormatType.CrystalReport
                        fileExt = ".rpt"

                    Case "ERTF"
                        exportOpts.ExportFormatType = ExportFormatType.EditableRTF
                        fileExt = ".rtf"

                    Case "XML"
                        exportOpts.ExportFormatType = ExportFormatType.Xml
                        fileExt = ".xml"

                    Case Else
                        Exit Sub
                End Select


                ' GetRequestContext must return True for the export to run; on False nothing is
                ' exported and no message is shown.
                Dim reqContext As ExportRequestContext = New ExportRequestContext
                reqContext.ExportInfo = exportOpts

                If baseDocument.GetRequestContext(reqContext) Then
                    ' Do not use FileDialog.FileName() here because you might need to
                    ' append the extension
                    Dim fileName As String = fSaveDialog.FileName
                    ' The comparison is case-sensitive, so "Report.PDF" with ".pdf" becomes
                    ' "Report.PDF.pdf", and "Report" becomes "Report.pdf".
                    If Path.GetExtension(fileName) <> fileExt Then
                        fileName = fileName + fileExt
                    End If

                    ' Do the export to the file
                    If mainDocument.Export(reqContext, fileName) Then
                        MIMessageBox.Show(GetResourceString("strCrystalExportSuccess"), GetResourceString("strExport"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Information)
                    Else
                        MIMessageBox.Show(GetResourceString("strCrystalExportFail"), GetResourceString("strExport"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Error)
                    End If

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds ExcelFormatOptions with constant column width off and the whole report as the area,
    ''' setting both properties by name through reflection. If a property is not found, GetProperty
    ''' returns Nothing and SetValue throws; the exception propagates to ExportReport's Catch.
    ''' </summary>
    Private Shadows Function CreateDefaultExcelExportOptions() As ExportFormatOptions
        CreateDefaultExcelExportOptions = New ExcelFormatOptions

        CType(CreateDefaultExcelExportOptions, Object).GetType().GetProperty("ExcelUseConstantColumnWidth", System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance).SetValue(CType(CreateDefaultExcelExportOptions, Object), False, Nothing)
        CType(CreateDefaultExcelExportOptions, Object).GetType().GetProperty("ExcelAreaType", System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance).SetValue(CType(CreateDefaultExcelExportOptions, Object), CrystalDecisions.[Shared].AreaSectionKind.WholeReport, Nothing)
    End Function

    Private Sub MICrystalViewer_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Keeps the toolbar and panel aligned with the viewer whenever the control changes size.
        ResizeUserControls()
    End Sub


    ''' <summary>
    ''' Reports the viewer error, forwards it to the host, then sets Handled so the viewer treats it
    ''' as dealt with.
    ''' </summary>
    Private Sub BaseCrystalReportViewer_Error(ByVal source As Object, ByVal e As CrystalDecisions.Windows.Forms.ExceptionEventArgs) Handles BaseCrystalReportViewer.Error
        ErrorReport.ShowError(e.Exception, "MICritalViewer.BaseCrystalReportViewer_Error", "")

        RaiseEvent SourceError(source, e)
        e.Handled = True
    End Sub
#End Region

    Private Sub RefreshReport()
        ' Refreshes only when the visible viewer has no parameter fields; otherwise the refresh
        ' button does nothing.
        If BaseCrystalReportViewer.ParameterFieldInfo.Count <= 0 Then
            BaseCrystalReportViewer.RefreshReport()
        End If
    End Sub

    Private Sub SendEmail()
        Dim emailDialog As New EmailBox
        emailDialog.ShowDialog()

        If emailDialog.DialogResult = DialogResult.OK Then

            ' Writes into the shared CommonModule.EmailProperties, so earlier sends leave state
            ' behind. An existing first attachment is reused, and a new one is added only when the
            ' list is empty.
            CommonModule.EmailProperties.To = emailDialog.ValidatedEmail
            If CommonModule.EmailProperties.Attachments.Count = 0 Then
                CommonModule.EmailProperties.Attachments.Add(New Common.EmailFields.Attachment)
            End If

            Dim ExportFileFormat As CrystalDecisions.Shared.ExportFormatType

            ' The format is chosen by an exact match on the dialog's display text, and any other
            ' text means PDF. The spreadsheet branch swaps the file extension ("Report.pdf"
            ' becomes "Report.xls"), while the PDF branch leaves the name and type unchanged. A
            ' name with no "." gives LastIndexOf -1, and Substring throws.
            If emailDialog.ExportFileFormat = "Excel Workbook (*.xls)" Then
                CommonModule.EmailProperties.Attachments.Item(0).FileName = CommonModule.EmailProperties.Attachments.Item(0).FileName.Substring(0, CommonModule.EmailProperties.Attachments.Item(0).FileName.LastIndexOf(".")) & ".xls"
                CommonModule.EmailProperties.Attachments.Item(0).Type = New ContentType("application/vnd.ms-excel")
                ExportFileFormat = ExportFormatType.Excel
            Else
                ExportFileFormat = ExportFormatType.PortableDocFormat
            End If

            ' The extra attachment is added only when the file exists in the application data
            ' folder. Item(1) is the newly added entry when the list held exactly one before.
            If emailDialog.AddSpecialOffer Then
                If File.Exists(System.IO.Path.Combine(GetApplicationDataPath(), "SpecialOffer.pdf")) Then
                    CommonModule.EmailProperties.Attachments.Add(New Common.EmailFields.Attachment)
                    CommonModule.EmailProperties.Attachments.Item(1).FileName = "SpecialOffer.pdf"
                    CommonModule.EmailProperties.Attachments.Item(1).Type = New ContentType("application/pdf")

                    ' The whole file is read into a buffer sized from its length and wrapped in a
                    ' MemoryStream. The second Read moves the position to the end, so Position is
                    ' reset to 0 for whoever reads the attachment.
                    Dim fs As New System.IO.FileStream(System.IO.Path.Combine(GetApplicationDataPath(), "SpecialOffer.pdf"), System.IO.FileMode.Open)
                    Dim bytes(CInt(fs.Length) - 1) As Byte
                    fs.Read(bytes, 0, bytes.Length)
                    fs.Close()
                    Dim ms As New System.IO.MemoryStream(bytes)
                    ms.Read(bytes, 0, bytes.Length)
                    ms.Position = 0
                    CommonModule.EmailProperties.Attachments.Item(1).Stream = ms
                End If
            End If

            ' The main attachment is exported from m_CRV's source, which must be a ReportDocument
            ' or the cast throws.
            CommonModule.EmailProperties.Attachments.Item(0).Stream = Telbebex.Common.CommonModule.ExportCrystalReport(CType(Me.m_CRV.ReportSource, ReportDocument), ExportFileFormat)

            ' A clone of the shared properties is queued, not the shared instance itself.
            EmailQueue.Enqueue(EmailProperties.Clone)
        End If


        ' The send task runs whether or not the dialog returned OK, with the control disabled
        ' during the call; a Timeout result shows no message.
        Me.Enabled = False
        Select Case Common.EmailHelper.SendMailTask()
            Case EmailHelper.EmailSendState.Success
                MIMessageBox.IsTopMost = True
                MIMessageBox.Show(GetResource("strEmailSuccess"), GetResource("strSendEmail"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Information)
                MIMessageBox.IsTopMost = False
            Case EmailHelper.EmailSendState.ErrorWhileSendingReport
                MIMessageBox.Show(GetResource("strErrorSendingErrorReport"), GetResource("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Warning)
            Case EmailHelper.EmailSendState.SendingErrorRetry
                MIMessageBox.IsTopMost = True
                MIMessageBox.Show(GetResource("strEmailSendingError"), GetResource("strAttention"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Warning)
                MIMessageBox.IsTopMost = False
            Case EmailHelper.EmailSendState.Timeout
        End Select

        Me.Enabled = True
        emailDialog.Dispose()
    End Sub
    Private Sub DrawLabelPict()
        Dim bmp As New Bitmap(200, 40)
        Dim grf As Graphics = Graphics.FromImage(bmp)

        Dim picTmp As Bitmap = bmp.Clone(New Rectangle(100, 20, 100, 20), bmp.PixelFormat)
        grf.DrawImage(picTmp, New Point(0, 20))
        grf.Dispose()
        picTmp.Dispose()
        bmp.Dispose()
    End Sub
    Private Sub MICrystalViewer_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Me.DrawLabelPict()
    End Sub
    ''' <summary>
    ''' The placeholder keeps the designer from calling GetResource.
    ''' </summary>
    Private Function GetResourceString(ByVal s As String) As String
        If Me.DesignMode Then
            Return "***"
        Else
            Return GetResource(s)
        End If
    End Function

    ''' <summary>
    ''' Only position and width are set; the heights of the toolbar and Panel1 stay as designed.
    ''' </summary>
    Private Sub ResizeUserControls()
        ViewerToolbar.Top = 0
        ViewerToolbar.Left = BaseCrystalReportViewer.Left
        ViewerToolbar.Width = BaseCrystalReportViewer.Width

        Panel1.Top = ViewerToolbar.Top + ViewerToolbar.Height
        Panel1.Left = ViewerToolbar.Left
        Panel1.Width = ViewerToolbar.Width

    End Sub

    ''' <summary>
    ''' Each zoom menu item applies a fixed percentage; the manual entry below accepts values in the
    ''' same 25 to 400 span.
    ''' </summary>
    Private Sub MnuZoom25_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom25.Click
        Me.BaseCrystalReportViewer.Zoom(25)
    End Sub

    Private Sub MnuZoom50_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom50.Click
        Me.BaseCrystalReportViewer.Zoom(50)
    End Sub

    Private Sub MnuZoom75_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom75.Click
        Me.BaseCrystalReportViewer.Zoom(75)
    End Sub

    Private Sub MnuZoom100_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom100.Click
        Me.BaseCrystalReportViewer.Zoom(100)
    End Sub

    Private Sub MnuZoom150_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom150.Click
        Me.BaseCrystalReportViewer.Zoom(150)
    End Sub

    Private Sub MnuZoom200_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom200.Click
        Me.BaseCrystalReportViewer.Zoom(200)
    End Sub

    Private Sub MnuZoom300_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom300.Click
        Me.BaseCrystalReportViewer.Zoom(300)
    End Sub

    Private Sub MnuZoom400_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom400.Click
        Me.BaseCrystalReportViewer.Zoom(400)
    End Sub

    ''' <summary>
    ''' Builds the zoom dialog in code. Worked layout: the label is 240 wide at x 10, so the buttons
    ''' sit at x 260 and the form is 260 + 100 + 20 = 380 wide; Cancel is placed 3 pixels under OK.
    ''' </summary>
    Private Sub MnuManualZoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuManualZoom.Click
        Dim zoomForm As New MIForm
        Dim btnOK As New MIButton
        Dim btnCancel As New MIButton
        Dim lblHint As New MILabel
        Dim txtZoom As New MITextBox

        lblHint.Text = GetResourceString("strChooseZoom")
        lblHint.Width = 240
        lblHint.Location = New Point(10, 12)

        txtZoom.Location = New Point(10, 38)
        txtZoom.Width = lblHint.Width
        txtZoom.Text = ""
        ' MaxLength 3 with NumbersOnly limits input to at most three digits; the 25 to 400 range
        ' is checked in btnOKClick.
        txtZoom.MaxLength = 3
        txtZoom.NumbersOnly = True

        btnOK.Text = GetResourceString("strConfirm")
        btnOK.FlatStyle = FlatStyle.System
        btnOK.Location = New Point(lblHint.Width + 20, 10)
        btnOK.Width = 100
        ' OK's DialogResult closes the form with OK after its Click handler runs, whatever that
        ' handler decided.
        btnOK.DialogResult = DialogResult.OK

        btnCancel.Text = GetResourceString("strCancel")
        btnCancel.FlatStyle = FlatStyle.System
        btnCancel.Location = New Point((lblHint.Width + 20), btnOK.Top + btnOK.Height + 3)
        btnCancel.Width = 100


        zoomForm.StartPosition = FormStartPosition.CenterScreen
        zoomForm.FormBorderStyle = FormBorderStyle.FixedDialog
        zoomForm.MinimizeBox = False
        zoomForm.MaximizeBox = False
        zoomForm.Text = GetResourceString("strZoom")
        zoomForm.Width = btnOK.Left + btnOK.Width + 20
        zoomForm.Height = btnCancel.Top + btnCancel.Height + 40
        zoomForm.Controls.Add(lblHint)
        zoomForm.Controls.Add(txtZoom)
        zoomForm.Controls.Add(btnOK)
        zoomForm.Controls.Add(btnCancel)
        zoomForm.AcceptButton = btnOK
        zoomForm.CancelButton = btnCancel

        ' The validator is attached for this opening and detached before the controls are
        ' disposed.
        AddHandler btnOK.Click, AddressOf btnOKClick

        If zoomForm.ShowDialog = DialogResult.OK Then
            ' Applies m_ZoomFactor. After an out-of-range or unparsable entry, this is the value
            ' from an earlier opening, or 100.
            Me.BaseCrystalReportViewer.Zoom(m_ZoomFactor)
        End If

        RemoveHandler btnOK.Click, AddressOf btnOKClick
        zoomForm.Dispose()
        lblHint.Dispose()
        txtZoom.Dispose()
        btnOK.Dispose()
        btnCancel.Dispose()
    End Sub

    ''' <summary>
    ''' Finds the first MITextBox among the clicked button's siblings and stores its value when it
    ''' lies within 25 to 400 inclusive. For example, "150" stores 150, "500" shows the
    ''' invalid-value message, and an empty box makes CInt throw, which is reported through
    ''' ErrorReport. Only the first text box is examined.
    ''' </summary>
    Private Sub btnOKClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        For Each ctl As Control In CType(sender, MIButton).Parent.Controls
            If TypeOf ctl Is MITextBox Then
                Try
                    If CInt(ctl.Text.Trim) <= 400 And CInt(ctl.Text.Trim) >= 25 Then
                        m_ZoomFactor = CInt(ctl.Text.Trim)
                    Else
                        MIMessageBox.Show("'" & ctl.Text & "'" & GetResourceString("strInvalidZoomValue"), GetResourceString("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Error)
                    End If
                    Exit Sub
                Catch ex As Exception
                    ErrorReport.ShowError(ex, "MICrystalViewer.btnOK_Click ", "")
                    Exit Sub
                End Try
            End If
        Next
    End Sub

End Class
