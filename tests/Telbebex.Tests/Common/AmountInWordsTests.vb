Imports Telbebex.Common
Imports Telbebex.Common.CommonModule

Public Class AmountInWordsTests

    <Theory>
    <InlineData(TCountry.Bulgaria, "Хиляда двеста тридесет и четири лева и 56 стотинки")>
    <InlineData(TCountry.Russia, "Одна тысяча двести тридцать четыре рубля 56 копеек")>
    <InlineData(TCountry.Georgia, "ერთი ათას ორას ოცდათოთხმეტი ლარი და  ორმოცდათექვსმეტი თეთრი")>
    <InlineData(TCountry.Romania, "Una mie două sute treizeci si patru lei 56 bani")>
    <InlineData(TCountry.SaudiArabia, "ألف ومائتان وأربعة وثلاثون ريالاً سعودياً وست وخمسون هللة")>
    <InlineData(TCountry.UnitedKingdom, "One thousand two hundred thirty four pounds 56 pennies")>
    Public Sub ConvertWritesTheAmountInTheCountrysWords(country As TCountry, expected As String)
        Assert.Equal(expected, NumberToText.Convert(1234.56, TLanguage.English, country))
    End Sub

    <Fact>
    Public Sub BulgarianWordsFollowTheirGenderAndConjunctionRules()
        Assert.Equal("Два лева", NumberToText.Convert(2, TLanguage.Bulgarian, TCountry.Bulgaria))
        Assert.Equal("Две хиляди и триста лева", NumberToText.Convert(2300, TLanguage.Bulgarian, TCountry.Bulgaria))
        Assert.Equal("Нула лева и 50 стотинки", NumberToText.Convert(0.5, TLanguage.Bulgarian, TCountry.Bulgaria))
    End Sub

    <Fact>
    Public Sub BulgarianRefusesNegativeAndTooLongAmounts()
        Assert.Throws(Of ArgumentException)(Function() NumberToText.Convert(-1, TLanguage.Bulgarian, TCountry.Bulgaria))
        Assert.Throws(Of ArgumentException)(Function() NumberToText.Convert(1234567890123456, TLanguage.Bulgarian, TCountry.Bulgaria))
    End Sub

    <Fact>
    Public Sub ArabicUsesDualAndPluralForms()
        Assert.Equal("ريالان سعوديان اثنان", NumberToText.Convert(2, TLanguage.Arabic, TCountry.SaudiArabia))
        Assert.Equal("مائة وخمسة عشر ريالاً سعودياً", NumberToText.Convert(115, TLanguage.Arabic, TCountry.SaudiArabia))
    End Sub

End Class
