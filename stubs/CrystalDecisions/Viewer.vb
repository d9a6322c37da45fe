' Stand-in for CrystalDecisions.Windows.Forms of the Crystal Reports run time, which no registry
' serves. Its viewer shows the title and the lines of a ReportDocument page by page, zooms,
' refreshes and exports them to a file; it holds only what the libraries call.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports WinForms = System.Windows.Forms

Namespace CrystalDecisions.Windows.Forms

    Public Class ExceptionEventArgs
        Inherits EventArgs
        Public Property Exception As Exception
        ''' <summary>Set by a handler that has dealt with the error itself.</summary>
        Public Property Handled As Boolean
    End Class

    Public Delegate Sub ExceptionEventHandler(ByVal source As Object, ByVal e As ExceptionEventArgs)

    Public Enum ToolPanelViewType
        None
    End Enum

    Public Class CrystalReportViewer
        Inherits WinForms.UserControl

        Private Const LinesPerPage As Integer = 40
        Private Const PageWidth As Integer = 620
        Private Const LineHeight As Integer = 18
        ' Room for the real viewer's own tool bar and tab strip, which MICrystalViewer covers.
        Private Const TopBand As Integer = 50

        ''' <summary>The export formats the viewer offers, in the order of its save dialog.</summary>
        Private Shared ReadOnly ExportFormats As Object()() = { _
            New Object() {"PDF (*.pdf)|*.pdf", ExportFormatType.PortableDocFormat}, _
            New Object() {"Excel (*.xls)|*.xls", ExportFormatType.Excel}, _
            New Object() {"Excel Data Only (*.xls)|*.xls", ExportFormatType.ExcelRecord}, _
            New Object() {"Word (*.doc)|*.doc", ExportFormatType.WordForWindows}, _
            New Object() {"XML (*.xml)|*.xml", ExportFormatType.Xml}, _
            New Object() {"Crystal Reports (*.rpt)|*.rpt", ExportFormatType.CrystalReport}, _
            New Object() {"Rich Text Format, editable (*.rtf)|*.rtf", ExportFormatType.EditableRTF}, _
            New Object() {"Rich Text Format (*.rtf)|*.rtf", ExportFormatType.RichText}}

        Private m_Source As Object
        ' The title and the lines as read at the last refresh; Nothing without a report.
        Private m_Title As String
        Private m_Lines As List(Of String)
        Private m_Message As String
        Private m_Page As Integer = 1
        Private m_Zoom As Integer = 100

        Public Event [Error] As ExceptionEventHandler

        Public Sub New()
            Me.DoubleBuffered = True
            Me.AutoScroll = True
            Me.BackColor = System.Drawing.SystemColors.AppWorkspace
        End Sub

        Public Property ParameterFieldInfo As New ParameterFields
        Public Property ActiveViewIndex As Integer
        Public Property EnableDrillDown As Boolean
        Public Property EnableToolTips As Boolean
        Public Property ShowCloseButton As Boolean
        Public Property ShowGroupTreeButton As Boolean
        Public Property SelectionFormula As String
        Public Property ViewTimeSelectionFormula As String
        Public Property ToolPanelView As ToolPanelViewType

        ''' <summary>
        ''' The report shown: a ReportDocument. Any other source raises Error, and the viewer then
        ''' shows the error's message unless a handler has handled it.
        ''' </summary>
        Public Property ReportSource As Object
            Get
                Return m_Source
            End Get
            Set(ByVal value As Object)
                m_Source = value
                m_Page = 1
                RefreshReport()
            End Set
        End Property

        Public Sub ShowFirstPage()
            ShowPage(1)
        End Sub

        Public Sub ShowPreviousPage()
            ShowPage(m_Page - 1)
        End Sub

        Public Sub ShowNextPage()
            ShowPage(m_Page + 1)
        End Sub

        Public Sub ShowLastPage()
            ShowPage(PageCount)
        End Sub

        ''' <summary>Zooms to the given percentage of the page's size.</summary>
        Public Sub Zoom(ByVal zoomLevel As Integer)
            m_Zoom = zoomLevel
            UpdatePage()
        End Sub

        ''' <summary>Reads the report again, so lines changed since it was last read show.</summary>
        Public Sub RefreshReport()
            m_Message = Nothing
            m_Lines = Nothing
            If TypeOf m_Source Is ReportDocument Then
                m_Title = Report.Title
                m_Lines = New List(Of String)(Report.Lines)
            ElseIf m_Source IsNot Nothing Then
                Dim e As New ExceptionEventArgs With {.Exception = New NotSupportedException("The report source is not a report document: " & m_Source.ToString())}
                RaiseEvent [Error](Me, e)
                If Not e.Handled Then m_Message = e.Exception.Message
            End If
            ShowPage(m_Page)
        End Sub

        ''' <summary>Asks for a file and a format, and writes the report there in that format.</summary>
        Public Sub ExportReport()
            Dim report As ReportDocument = TryCast(m_Source, ReportDocument)
            If report Is Nothing Then Return
            Using dialog As New WinForms.SaveFileDialog
                dialog.Filter = String.Join("|", Array.ConvertAll(ExportFormats, Function(f) CStr(f(0))))
                dialog.FileName = report.Title
                If dialog.ShowDialog() <> WinForms.DialogResult.OK Then Return
                Try
                    Using exported As Stream = report.ExportToStream(CType(ExportFormats(dialog.FilterIndex - 1)(1), ExportFormatType)), _
                          target As Stream = File.Create(dialog.FileName)
                        exported.CopyTo(target)
                    End Using
                Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                    Dim e As New ExceptionEventArgs With {.Exception = ex}
                    RaiseEvent [Error](Me, e)
                    If Not e.Handled Then WinForms.MessageBox.Show(ex.Message)
                End Try
            End Using
        End Sub

        Private ReadOnly Property Report As ReportDocument
            Get
                Return TryCast(m_Source, ReportDocument)
            End Get
        End Property

        Private ReadOnly Property PageCount As Integer
            Get
                If m_Lines Is Nothing Then Return 1
                Return Math.Max(1, (m_Lines.Count + LinesPerPage - 1) \ LinesPerPage)
            End Get
        End Property

        Private Sub ShowPage(ByVal page As Integer)
            m_Page = Math.Max(1, Math.Min(page, PageCount))
            UpdatePage()
        End Sub

        Private Sub UpdatePage()
            Me.AutoScrollMinSize = New System.Drawing.Size((PageWidth + 20) * m_Zoom \ 100, TopBand + ((LinesPerPage + 4) * LineHeight + 20) * m_Zoom \ 100)
            Me.Invalidate()
        End Sub

        ''' <summary>Draws the current page: the title, the page's lines and its number.</summary>
        Protected Overrides Sub OnPaint(ByVal e As WinForms.PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As System.Drawing.Graphics = e.Graphics
            g.TranslateTransform(Me.AutoScrollPosition.X, Me.AutoScrollPosition.Y + TopBand)
            g.ScaleTransform(m_Zoom / 100.0F, m_Zoom / 100.0F)
            g.FillRectangle(System.Drawing.Brushes.White, 10, 10, PageWidth, (LinesPerPage + 4) * LineHeight)
            If m_Message IsNot Nothing Then
                g.DrawString(m_Message, Me.Font, System.Drawing.Brushes.Red, 30, 30)
            ElseIf m_Lines IsNot Nothing Then
                Using titleFont As New System.Drawing.Font(Me.Font.FontFamily, 12, System.Drawing.FontStyle.Bold)
                    g.DrawString(m_Title, titleFont, System.Drawing.Brushes.Black, 30, 30)
                End Using
                Dim first As Integer = (m_Page - 1) * LinesPerPage
                For i As Integer = first To Math.Min(first + LinesPerPage, m_Lines.Count) - 1
                    g.DrawString(m_Lines(i), Me.Font, System.Drawing.Brushes.Black, 30, 30 + (i - first + 2) * LineHeight)
                Next
                g.DrawString(m_Page & " / " & PageCount, Me.Font, System.Drawing.Brushes.Black, PageWidth \ 2, (LinesPerPage + 3) * LineHeight)
            End If
        End Sub
    End Class

    ''' <summary>The report information that an export names its file after.</summary>
    Public Class ReportInfo
        Public Property ReportTitle As String
    End Class

    ''' <summary>A report document as the viewer's pages hold it.</summary>
    Public Class ReportDocumentBase
        Protected ReadOnly m_Document As ReportDocument

        Public Sub New(ByVal document As ReportDocument)
            m_Document = document
        End Sub

        Public Function GetMainDocument() As MainReportDocument
            Return New MainReportDocument(m_Document)
        End Function

        ''' <summary>True when the context names an export.</summary>
        Public Function GetRequestContext(ByVal context As ExportRequestContext) As Boolean
            Return context IsNot Nothing AndAlso context.ExportInfo IsNot Nothing
        End Function
    End Class

    Public Class MainReportDocument
        Inherits ReportDocumentBase

        Public Sub New(ByVal document As ReportDocument)
            MyBase.New(document)
        End Sub

        Public ReadOnly Property ReportInfo As ReportInfo
            Get
                Return New ReportInfo With {.ReportTitle = m_Document.Title}
            End Get
        End Property

        ''' <summary>Writes the report to the file in the context's format.</summary>
        Public Function Export(ByVal context As ExportRequestContext, ByVal fileName As String) As Boolean
            Using exported As Stream = m_Document.ExportToStream(context.ExportInfo.ExportFormatType), target As Stream = File.Create(fileName)
                exported.CopyTo(target)
            End Using
            Return True
        End Function
    End Class

    ''' <summary>The page area of a viewer, showing one document.</summary>
    Public Class PageView
        Private ReadOnly m_Document As ReportDocumentBase

        Public Sub New(ByVal document As ReportDocumentBase)
            m_Document = document
        End Sub

        Public Function GetActiveDocument() As ReportDocumentBase
            Return m_Document
        End Function
    End Class

    ''' <summary>The tab page of one document in a viewer's page area.</summary>
    Public Class DocumentControl
        Inherits WinForms.TabPage
    End Class

    ''' <summary>The locale of the viewer's texts.</summary>
    Public Class LocaleManager
        Public Property ProductLocale As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentUICulture
    End Class

End Namespace
