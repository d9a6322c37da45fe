''' <summary>
''' The names of a currency's unit and sub-unit as the Arabic amount in words needs them.
''' Each name list holds the singular, the dual, the plural and the singular accusative used
''' after 11 to 99.
''' </summary>
Public Class CurrencyInfoArabic
    Public Enum Currencies
        Syria
        UAE
        SaudiArabia
        Kuwaiti
        Gold
        Bahraini
    End Enum

    Public ReadOnly Property UnitNames As String()
    Public ReadOnly Property UnitIsFeminine As Boolean
    Public ReadOnly Property SubUnitNames As String()
    Public ReadOnly Property SubUnitIsFeminine As Boolean
    Public ReadOnly Property SubUnitsPerUnit As Integer

    Public Sub New(ByVal currency As Currencies)
        SubUnitsPerUnit = 100
        Select Case currency
            Case Currencies.Syria
                UnitNames = {"ليرة سورية", "ليرتان سوريتان", "ليرات سورية", "ليرة سورية"}
                UnitIsFeminine = True
                SubUnitNames = {"قرش", "قرشان", "قروش", "قرشاً"}
            Case Currencies.UAE
                UnitNames = {"درهم إماراتي", "درهمان إماراتيان", "دراهم إماراتية", "درهماً إماراتياً"}
                SubUnitNames = {"فلس", "فلسان", "فلوس", "فلساً"}
            Case Currencies.SaudiArabia
                UnitNames = {"ريال سعودي", "ريالان سعوديان", "ريالات سعودية", "ريالاً سعودياً"}
                SubUnitNames = {"هللة", "هللتان", "هللات", "هللة"}
                SubUnitIsFeminine = True
            Case Currencies.Kuwaiti
                UnitNames = {"دينار كويتي", "ديناران كويتيان", "دنانير كويتية", "ديناراً كويتياً"}
                SubUnitNames = {"فلس", "فلسان", "فلوس", "فلساً"}
                SubUnitsPerUnit = 1000
            Case Currencies.Bahraini
                UnitNames = {"دينار بحريني", "ديناران بحرينيان", "دنانير بحرينية", "ديناراً بحرينياً"}
                SubUnitNames = {"فلس", "فلسان", "فلوس", "فلساً"}
                SubUnitsPerUnit = 1000
            Case Currencies.Gold
                UnitNames = {"غرام", "غرامان", "غرامات", "غراماً"}
                SubUnitNames = {"مليغرام", "مليغرامان", "مليغرامات", "مليغراماً"}
                SubUnitsPerUnit = 1000
        End Select
    End Sub
End Class

''' <summary>
''' Writes an amount in Arabic words with the currency's unit and sub-unit. The sub-units are
''' rounded half away from zero to the currency's fraction.
''' </summary>
Public Class NumberToWordArabic
    ' Units 1 to 10 as they stand before a masculine noun and before a feminine noun: from 3
    ' on, the number takes the other gender.
    Private Shared ReadOnly arUnitsMasculine() As String = {"", "واحد", "اثنان", "ثلاثة", "أربعة", "خمسة", "ستة", "سبعة", "ثمانية", "تسعة", "عشرة"}
    Private Shared ReadOnly arUnitsFeminine() As String = {"", "واحدة", "اثنتان", "ثلاث", "أربع", "خمس", "ست", "سبع", "ثماني", "تسع", "عشر"}
    Private Shared ReadOnly arTens() As String = {"", "", "عشرون", "ثلاثون", "أربعون", "خمسون", "ستون", "سبعون", "ثمانون", "تسعون"}
    Private Shared ReadOnly arHundreds() As String = {"", "مائة", "مائتان", "ثلاثمائة", "أربعمائة", "خمسمائة", "ستمائة", "سبعمائة", "ثمانمائة", "تسعمائة"}
    ' Thousand, million and billion, all masculine: the forms of a counted noun, then the dual
    ' that is joined to the noun after it.
    Private Shared ReadOnly arScales()() As String = { _
        New String() {"ألف", "ألفان", "آلاف", "ألفاً", "ألفا"}, _
        New String() {"مليون", "مليونان", "ملايين", "مليوناً", "مليونا"}, _
        New String() {"مليار", "ملياران", "مليارات", "ملياراً", "مليارا"}}
    Private Shared ReadOnly arScaleSizes() As Decimal = {1000D, 1000000D, 1000000000D}

    Private m_Amount As Decimal
    Private m_Currency As CurrencyInfoArabic

    Public Sub New(ByVal amount As Decimal, ByVal currency As CurrencyInfoArabic)
        m_Amount = amount
        m_Currency = currency
    End Sub

    ''' <summary>
    ''' Whole units and sub-units are joined by "و". An amount below one unit gives the
    ''' sub-units alone, and zero gives "صفر" with the unit.
    ''' </summary>
    Public Function ConvertToArabic() As String
        Dim value As Decimal = Math.Abs(m_Amount)
        Dim whole As Decimal = Decimal.Truncate(value)
        Dim part As Decimal = Decimal.Round((value - whole) * m_Currency.SubUnitsPerUnit, 0, MidpointRounding.AwayFromZero)
        If part >= m_Currency.SubUnitsPerUnit Then
            whole += 1
            part -= m_Currency.SubUnitsPerUnit
        End If
        If whole = 0 AndAlso part = 0 Then
            Return "صفر " & m_Currency.UnitNames(0)
        End If
        Dim parts As New List(Of String)
        If whole > 0 Then parts.Add(Counted(whole, m_Currency.UnitNames, m_Currency.UnitIsFeminine, False, True))
        If part > 0 Then parts.Add(Counted(part, m_Currency.SubUnitNames, m_Currency.SubUnitIsFeminine, False, True))
        Return If(m_Amount < 0, "سالب ", "") & String.Join(" و", parts)
    End Function

    ''' <summary>
    ''' A number with the noun it counts. One and two: a currency noun stands first and the
    ''' number follows it, a scale word stands alone. Otherwise the last two digits choose the
    ''' noun: 3 to 10 the plural, 11 to 99 the singular accusative, else the singular. A scale
    ''' word that is last (final) is joined to the noun after it, so it has no accusative
    ''' ending and its dual loses the nun.
    ''' </summary>
    Private Shared Function Counted(ByVal n As Decimal, ByVal names() As String, ByVal feminine As Boolean, ByVal isScale As Boolean, ByVal final As Boolean) As String
        If n = 1 Then
            Return If(isScale, names(0), names(0) & " " & If(feminine, "واحدة", "واحد"))
        ElseIf n = 2 Then
            If isScale Then Return If(final, names(4), names(1))
            Return names(1) & " " & If(feminine, "اثنتان", "اثنان")
        End If
        Dim noun As String
        Select Case n Mod 100
            Case 0, 1, 2
                noun = names(0)
            Case 3 To 10
                noun = names(2)
            Case Else
                noun = If(isScale AndAlso final, names(0), names(3))
        End Select
        Return NumberWords(n, feminine) & " " & noun
    End Function

    ''' <summary>
    ''' The number alone, in the gender the counted noun asks for. Its last word is always
    ''' followed by that noun, so two hundred is written "مائتا".
    ''' </summary>
    Private Shared Function NumberWords(ByVal n As Decimal, ByVal feminine As Boolean) As String
        Dim parts As New List(Of String)
        Dim rest As Decimal = n
        For i As Integer = arScales.Length - 1 To 0 Step -1
            Dim count As Decimal = (rest - rest Mod arScaleSizes(i)) / arScaleSizes(i)
            rest = rest Mod arScaleSizes(i)
            If count > 0 Then parts.Add(Counted(count, arScales(i), False, True, rest = 0))
        Next
        Dim h As Integer = CInt(rest \ 100)
        Dim r As Integer = CInt(rest Mod 100)
        If h > 0 Then parts.Add(If(h = 2 AndAlso r = 0, "مائتا", arHundreds(h)))
        If r > 0 Then parts.Add(Below100(r, feminine))
        Return String.Join(" و", parts)
    End Function

    Private Shared Function Below100(ByVal r As Integer, ByVal feminine As Boolean) As String
        Dim units() As String = If(feminine, arUnitsFeminine, arUnitsMasculine)
        Select Case r
            Case 1 To 10
                Return units(r)
            Case 11
                Return If(feminine, "إحدى عشرة", "أحد عشر")
            Case 12
                Return If(feminine, "اثنتا عشرة", "اثنا عشر")
            Case 13 To 19
                Return units(r - 10) & If(feminine, " عشرة", " عشر")
        End Select
        Dim u As Integer = r Mod 10
        If u = 0 Then Return arTens(r \ 10)
        Dim unit As String = units(u)
        If feminine AndAlso u = 1 Then unit = "إحدى"
        If feminine AndAlso u = 8 Then unit = "ثمان"
        Return unit & " و" & arTens(r \ 10)
    End Function
End Class
