Imports Telbebex.Common

''' <summary>
''' Asks for the address to send a report to, the file format of the report and whether the
''' special offer goes with it.
''' </summary>
Public Class EmailBox

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        cbFileFormat.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The address as typed, once it is a valid e-mail address; OK stays disabled until then.
    ''' </summary>
    Public ReadOnly Property ValidatedEmail() As String
        Get
            Return tbEmail.Text.Trim()
        End Get
    End Property

    ''' <summary>
    ''' The chosen format as shown in the list: "PDF (*.pdf)" or "Excel Workbook (*.xls)".
    ''' </summary>
    Public ReadOnly Property ExportFileFormat() As String
        Get
            Return cbFileFormat.Text
        End Get
    End Property

    Public ReadOnly Property AddSpecialOffer() As Boolean
        Get
            Return chbSpecialOffer.Checked
        End Get
    End Property

    Private Sub tbEmail_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbEmail.TextChanged
        btnOK.Enabled = CommonModule.IsValidEmail(tbEmail.Text.Trim())
    End Sub

End Class
