Imports Telbebex.Common
Imports Telbebex.Common.CommonModule

''' <summary>
''' Checks NumberToText.Convert, which writes an amount in words with a country's currency names.
''' Each expected string is the exact output, spacing included.
''' </summary>
Public Class AmountInWordsTests

    <Theory>
    <InlineData(TCountry.Bulgaria, "Хиляда двеста тридесет и четири лева и 56 стотинки")>
    <InlineData(TCountry.Russia, "Одна тысяча двести тридцать четыре рубля 56 копеек")>
    <InlineData(TCountry.Georgia, "ერთი ათას ორას ოცდათოთხმეტი ლარი და  ორმოცდათექვსმეტი თეთრი")>
    <InlineData(TCountry.Romania, "Una mie două sute treizeci si patru lei 56 bani")>
    <InlineData(TCountry.SaudiArabia, "ألف ومائتان وأربعة وثلاثون ريالاً سعودياً وست وخمسون هللة")>
    <InlineData(TCountry.UnitedKingdom, "One thousand two hundred thirty four pounds 56 pennies")>
    Public Sub ConvertWritesTheAmountInTheCountrysWords(country As TCountry, expected As String)
        ' Every row passes English as the language, yet each row expects the country's own words,
        ' so here the country decides the wording. 1234.56 is written as 1234 whole units and 56
        ' hundredths.
        Assert.Equal(expected, NumberToText.Convert(1234.56, TLanguage.English, country))
    End Sub

    <Fact>
    Public Sub BulgarianWordsFollowTheirGenderAndConjunctionRules()
        Assert.Equal("Два лева", NumberToText.Convert(2, TLanguage.Bulgarian, TCountry.Bulgaria))
        ' 2 takes the form Два before лева, and 2300 joins its last group with и. 0.5 writes the
        ' whole part as Нула and the 50 hundredths as digits.
        Assert.Equal("Две хиляди и триста лева", NumberToText.Convert(2300, TLanguage.Bulgarian, TCountry.Bulgaria))
        Assert.Equal("Нула лева и 50 стотинки", NumberToText.Convert(0.5, TLanguage.Bulgarian, TCountry.Bulgaria))
    End Sub

    <Fact>
    Public Sub BulgarianRefusesNegativeAndTooLongAmounts()
        Assert.Throws(Of ArgumentException)(Function() NumberToText.Convert(-1, TLanguage.Bulgarian, TCountry.Bulgaria))
        ' A negative amount is refused, and so is a sixteen-digit one.
        Assert.Throws(Of ArgumentException)(Function() NumberToText.Convert(1234567890123456, TLanguage.Bulgarian, TCountry.Bulgaria))
    End Sub

    <Fact>
    Public Sub OtherLanguagesWriteScalesGenderAndSign()
        ' StartsWith checks only the whole part. The scale word follows its count, so 2 gives
        ' мільйони and 5 gives мільйонів, while тисяча and гривня take the forms одна and дві.
        Assert.StartsWith("Два мільйони двадцять одна тисяча дві гривні ", NumberToText.Convert(2021002, TLanguage.Ukrainian, TCountry.Ukraine))
        Assert.StartsWith("П'ять мільйонів одинадцять тисяч одна гривня ", NumberToText.Convert(5011001, TLanguage.Ukrainian, TCountry.Ukraine))
        Assert.Equal("Divi miljoni divdesmit viens tūkstotis viens eiro 00 centi", NumberToText.Convert(2021001, TLanguage.Latvian, TCountry.Latvia))
        Assert.Equal("Nulle eiro 00 centi", NumberToText.Convert(0, TLanguage.Latvian, TCountry.Latvia))
        Assert.Equal("ორი მილიონ ხუთასი ათასი ლარი და  00 თეთრი", NumberToText.Convert(2500000, TLanguage.Georgian, TCountry.Georgia))
        Assert.Equal("Minus doisprezece lei 34 bani", NumberToText.Convert(-12.34, TLanguage.Romanian, TCountry.Romania))
    End Sub

    <Fact>
    Public Sub ArabicUsesDualAndPluralForms()
        Assert.Equal("ريالان سعوديان اثنان", NumberToText.Convert(2, TLanguage.Arabic, TCountry.SaudiArabia))
        Assert.Equal("مائة وخمسة عشر ريالاً سعودياً", NumberToText.Convert(115, TLanguage.Arabic, TCountry.SaudiArabia))
        ' The Bahrain wording depends on the language that the CommonModule.GetLanguage delegate
        ' reports. The test swaps in a delegate returning the numeric code of Arabic as text, and
        ' Finally restores the old delegate so the other tests keep it.
        Dim language As DelegateGetLanguage = CommonModule.GetLanguage
        CommonModule.GetLanguage = Function() CStr(CInt(TLanguage.Arabic))
        Try
            Assert.Equal("مائة وخمسة عشر ديناراً بحرينياً", NumberToText.Convert(115, TLanguage.Arabic, TCountry.Bahrain))
        Finally
            CommonModule.GetLanguage = language
        End Try
    End Sub

End Class
