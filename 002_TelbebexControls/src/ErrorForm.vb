''' <summary>
''' Dialog that reports an exception and records in FormResult whether the user chose Send (OK) or
''' Cancel. The exception given to the second constructor is passed on to ErrorDetailsForm when the
''' report link is clicked. ErrorProductName must be set before the form loads, because Load copies
''' it into the title and into the description.
''' </summary>
Public Class ErrorForm

#Region " Fields "

    ''' <summary>
    ''' Left Nothing by the parameterless constructor, in which case ErrorDetailsForm receives
    ''' Nothing.
    ''' </summary>
    Dim m_Ex As Exception
    Dim m_FormResult As DialogResult
    Dim m_errorProductName As String

#End Region

#Region " Properties "

    ''' <summary>
    ''' Only the Send and Cancel handlers set this, so closing the form any other way leaves it at
    ''' DialogResult.None.
    ''' </summary>
    Public Property FormResult() As DialogResult

        Get
            FormResult = m_FormResult
        End Get
        Set(ByVal Value As DialogResult)
            m_FormResult = Value
        End Set
    End Property

    Public Property ErrorProductName() As String
        Get
            ErrorProductName = m_errorProductName
        End Get
        Set(ByVal Value As String)
            m_errorProductName = Value
        End Set
    End Property

#End Region

#Region " New "

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal Ex As Exception)
        InitializeComponent()
        m_Ex = Ex
    End Sub

#End Region

#Region " My Methods "

    Private Sub llbShowReport_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llbShowReport.LinkClicked
        Dim dlgShowReport As New ErrorDetailsForm(m_Ex)
        dlgShowReport.ShowDialog()
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
        dlgShowReport.Dispose()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
        FormResult = DialogResult.Cancel
    End Sub

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
        Me.Close()
        FormResult = DialogResult.OK
    End Sub

    Private Sub ErrorForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Runs on every activation, not only the first.
        Common.Busy(False)
    End Sub

    Private Sub ErrorForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Me.ErrorProductName
        ' The label's designed text acts as a format string, and its {0} placeholder receives the
        ' product name.
        Me.lbErrorDescription.Text = String.Format(Me.lbErrorDescription.Text, Me.ErrorProductName)
    End Sub

#End Region

End Class
