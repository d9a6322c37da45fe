Option Explicit On

Imports Telbebex.Resources

<System.ComponentModel.Description("Telbebex Print Preview Dialog"), System.Drawing.ToolboxBitmap(GetType(PrintPreviewDialog))> _
Partial Public Class MIPrintPreviewDialog
    Inherits PrintPreviewDialog

#Region " Property "
    Private WithEvents tlstrpPrint As ToolStripItem
    ' Under Mono the base dialog has a ToolBar, whose first button prints, in place of the tool
    ' strip.
    Private WithEvents tlbPrint As ToolBar
#End Region

#Region " Public "

    ''' <summary>
    ''' Builds the standard preview dialog, picks up its print button, then applies the translated
    ''' resources.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
        InitializeMe()
        Resources.Dictionary.ApplyResources(Me)
    End Sub

#End Region

#Region " Private "

    Private Sub InitializeMe()
        ' Looks up the base dialog's toolbar and its print button by their internal names, so the
        ' MouseDown handler below is attached to that button.
        If TypeOf Controls("toolStrip1") Is ToolStrip Then
            tlstrpPrint = CType(Controls("toolStrip1"), ToolStrip).Items("printToolStripButton")
        Else
            For Each ctl As Control In Controls
                If TypeOf ctl Is ToolBar Then tlbPrint = CType(ctl, ToolBar)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Добавя собствени текстове за бутоните, расшифроващи иконките им,
    ''' поставя custom икона на форма
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MIPrintPreviewDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Skipped in the designer, where the base dialog's internal toolbar is not set up for
        ' translation.
        If Not DesignMode Then
            ' Reads the base class's non-public toolbar field through reflection. The public
            ' Controls collection does not expose the toolbar's items here.
            Dim fldStrip As Reflection.FieldInfo = GetType(PrintPreviewDialog).GetField("toolStrip1", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
            Dim strip As New ToolStrip
            ' Under Mono there is no such field; its ToolBar's buttons stand in the same order up to
            ' the second separator and get the same texts.
            If fldStrip IsNot Nothing Then
                strip = CType(fldStrip.GetValue(Me), ToolStrip)
            ElseIf tlbPrint IsNot Nothing Then
                For b As Integer = 0 To tlbPrint.Buttons.Count - 1
                    If tlbPrint.Buttons(b).Style <> ToolBarButtonStyle.Separator Then
                        tlbPrint.Buttons(b).ToolTipText = Resources.Dictionary.GetResource("strBtnToolBar" & b.ToString)
                    End If
                Next
            End If
            Dim i As Integer
            'Добавяне на ToolTips към бутоните от toolbar-а
            For i = 0 To strip.Items.Count - 1
                If strip.Items(i).Name <> "" Then
                    If strip.Items(i).Name.Substring(0, 9) <> "separator" Then
                        ' The resource key uses the item's position in the toolbar. Separators are
                        ' skipped but still count, so item 3 reads "strBtnToolBar3". Reordering
                        ' the toolbar shifts every tooltip.
                        strip.Items(i).ToolTipText = Resources.Dictionary.GetResource("strBtnToolBar" & i.ToString)
                        If strip.Items(i).Name = "closeToolStripButton" Or strip.Items(i).Name = "pageToolStripLabel" Then
                            ' The leading "&" makes the translated text a keyboard mnemonic for
                            ' the close button and the page label.
                            strip.Items(i).Text = "&" & Resources.Dictionary.GetResource("strBtnToolBar" & i.ToString)
                        End If
                        If strip.Items(i).Name = "zoomToolStripSplitButton" Then
                            ' The first drop-down entry of the zoom button is its automatic-zoom
                            ' choice.
                            CType(strip.Items(i), ToolStripSplitButton).DropDownItems(0).Text = Resources.Dictionary.GetResource("strZoomAuto")
                        End If

                    End If

                End If
            Next i
        End If
        Common.CommonModule.SetHelpKeyword(Me, Resources.Dictionary.GetResource("strHelpPrintPreviewDialog"))
        Me.Icon = New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Printer.ico"))
    End Sub

    Private Sub OntlbPrintButtonClick(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs) Handles tlbPrint.ButtonClick
        If tlbPrint.Buttons.IndexOf(e.Button) = 0 Then OntlstrpPrintMouseDown(sender, Nothing)
    End Sub

    ''' <summary>
    ''' Позволява избиране на принтер преди да се изпълни печатане
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OntlstrpPrintMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tlstrpPrint.MouseDown
        ' Lets the user choose a printer. The document is printed only after OK; on cancel the
        ' printer settings stay unchanged.
        Dim frmPrinter As New ChoosePrinterForm
        If frmPrinter.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.PrintPreviewControl.Document.PrinterSettings.PrinterName = frmPrinter.SelectedPrinter
            ' Mono's preview leaves its preview controller on the document, which would only draw
            ' the preview again: the document then prints through a standard controller and gets
            ' its own back afterwards.
            Dim controller As Printing.PrintController = Me.PrintPreviewControl.Document.PrintController
            If NativeMethods.OnMono Then Me.PrintPreviewControl.Document.PrintController = New Printing.StandardPrintController
            Me.PrintPreviewControl.Document.Print()
            Me.PrintPreviewControl.Document.PrintController = controller
        End If
    End Sub
#End Region

End Class
