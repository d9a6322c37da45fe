Imports Telbebex.Common
''' <summary>
''' The form which provides UI for the Error Report Submission procedure.
''' </summary>
Public Class ErrorDetailsForm
    Inherits Telbebex.Resources.MILocalizableForm

#Region "Fields"
    Dim m_Ex As Exception
#End Region

#Region "Constructor"
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Use this constructor to show the form; Load reads m_Ex.
    ''' </summary>
    Public Sub New(ByVal Ex As Exception)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_Ex = Ex
    End Sub
#End Region

#Region "Button methods"
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
#End Region

    ''' <summary>
    ''' Appends each value to the label's designer caption, keeping its prefix. Requires an
    ''' exception from the New(Ex) constructor, since m_Ex is read unchecked.
    ''' </summary>
    Private Sub ErrorDetailsForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lbModName.Text &= m_Ex.TargetSite.ReflectedType.Module.Name
        lbOSVer.Text &= GetOSVersion.ToString
        lbDescription.Text &= ": " & m_Ex.Message
    End Sub

End Class
