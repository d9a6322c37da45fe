''' <summary>
''' Holds an integer ID, a display name and an optional type string for a list entry. Value reads
''' and writes the same field as ID, ToString supplies the display text, and Equals compares entries
''' by ID and name.
''' </summary>
Public Class ComboItem
    Private m_ID As Integer
    Private m_Name As String
    Private m_Type As String

    Public Sub New()
        m_ID = 0
        m_Name = ""
        m_Type = ""
    End Sub

    Public Sub New(ByVal ID As Integer, ByVal Name As String, Optional ByVal Type As String = "")
        m_ID = ID
        m_Name = Name
        m_Type = Type
    End Sub

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal Value As Integer)
            m_ID = Value
        End Set
    End Property

    ''' <summary>
    ''' The item's value for bound lists (ValueMember "Value"): the same as ID.
    ''' </summary>
    Public Property Value() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal Value As Integer)
            m_ID = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    Public Property Type() As String
        Get
            Return m_Type
        End Get
        Set(ByVal Value As String)
            m_Type = Value
        End Set
    End Property

    ''' <summary>
    ''' Lists that display items through ToString show the name, so an item built with New(3, "Box")
    ''' appears as "Box".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return m_Name
    End Function

    ''' <summary>
    ''' Type plays no part in the match, so (3, "Box", "A") equals (3, "Box", "B"). A non-ComboItem
    ''' argument or any mismatch falls through to the end, which returns the Boolean default, False.
    ''' </summary>
    Public Overridable Overloads Function Equals(ByVal obj As Object) As Boolean
        If TypeOf obj Is ComboItem AndAlso DirectCast(obj, ComboItem).ID = ID AndAlso DirectCast(obj, ComboItem).Name = Name Then
            Return True
        End If
    End Function
End Class
