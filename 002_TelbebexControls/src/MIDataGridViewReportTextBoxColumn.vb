''' <summary>
''' Represents a text box column in a DataGridView control for advanced reports.
''' </summary>
Public Class MIDataGridViewReportTextBoxColumn
    Inherits DataGridViewTextBoxColumn
    Private m_fakeValue As Double
    ''' <summary>
    ''' Shared with no setter, so every column starts from the same value.
    ''' </summary>
    Private Shared m_defaultFakeValue As Double = -99999999.9999999

    Public Sub New()
        ' FakeValue can then be changed per column. Nothing in this class compares cell values
        ' against it.
        m_fakeValue = DefaultFakeValue

    End Sub
    Public Shared ReadOnly Property DefaultFakeValue As Double
        Get
            Return m_defaultFakeValue
        End Get
    End Property

    Public Property FakeValue As Double
        Get
            Return m_fakeValue
        End Get
        Set(ByVal Value As Double)
            m_fakeValue = Value
        End Set
    End Property

End Class
