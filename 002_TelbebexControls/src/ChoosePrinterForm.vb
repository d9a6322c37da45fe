Imports System.Drawing.Printing

''' <summary>
''' Lets the user pick one of the installed printers before printing. The default printer is
''' chosen at the start; with no printer installed the list is empty and the choice is "".
''' </summary>
Public Class ChoosePrinterForm

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        Dim defaultPrinter As String = New PrinterSettings().PrinterName
        For Each printerName As String In PrinterSettings.InstalledPrinters
            cmbPrinters.Items.Add(printerName)
            If printerName = defaultPrinter Then cmbPrinters.SelectedIndex = cmbPrinters.Items.Count - 1
        Next
        If cmbPrinters.SelectedIndex < 0 AndAlso cmbPrinters.Items.Count > 0 Then cmbPrinters.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Name of the chosen printer, read after ShowDialog returns OK.
    ''' </summary>
    Public ReadOnly Property SelectedPrinter() As String
        Get
            If cmbPrinters.SelectedItem Is Nothing Then Return String.Empty
            Return cmbPrinters.SelectedItem.ToString
        End Get
    End Property
End Class
