''' <summary>
''' A DataGridView text column whose cells are TextBoxCalcCell, so editing goes through that cell's
''' custom editor and parsing. Both constructors make the column unsortable and center the header
''' text. PerformCalculation and IsWholeNumber are plain flags that
''' TextBoxCalcCell.ParseFormattedValue reads from its owning column when an edit is committed, so
''' changing them later still affects the next edit. IsCustomizable is only stored here.
''' </summary>
Public Class MIDataGridViewTextBoxColumn
    Inherits DataGridViewTextBoxColumn

    Private m_performCalculation As Boolean
    Private m_isWholeNumber As Boolean
    Private m_IsCustomizable As Boolean

    Public Sub New()
        MyBase.New()
        SortMode = DataGridViewColumnSortMode.NotSortable
        Me.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        Me.CellTemplate = New TextBoxCalcCell
    End Sub


    Public Sub New(ByVal performCalc As Boolean)
        MyBase.New()
        m_performCalculation = performCalc
        SortMode = DataGridViewColumnSortMode.NotSortable
        Me.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        Me.CellTemplate = New TextBoxCalcCell(performCalc)
    End Sub

    Public Property PerformCalculation() As Boolean
        Get
            Return m_performCalculation
        End Get
        Set(ByVal value As Boolean)
            m_performCalculation = value
        End Set
    End Property

    Public Property IsWholeNumber() As Boolean
        Get
            Return m_isWholeNumber
        End Get
        Set(ByVal value As Boolean)
            m_isWholeNumber = value
        End Set
    End Property

    Public Property IsCustomizable() As Boolean
        Get
            Return m_IsCustomizable
        End Get
        Set(ByVal value As Boolean)
            m_IsCustomizable = value
        End Set
    End Property
End Class
