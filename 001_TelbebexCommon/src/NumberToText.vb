''' <summary>
''' Spells a money amount in words, choosing the language, currency names and spelling routine from
''' the country given to Convert. Convert sets the shared m_Language, then passes the value to one
''' routine: Dig2Word (Russian, Ukrainian, Latvian or English words built by Russian_num2str and
''' int2str3), GeorgianDig2Word, NumberToTextBG with words from a resource dictionary,
''' RO_NumberToText for Romanian, or an Arabic converter whose currency is taken by position from
''' the shared currencies list. All state is Shared, including both formatting flags and the unit
''' tables that int2str3 rewrites for gender, so m_Language must be set before the word helpers run.
''' </summary>
Public Class NumberToText
    ''' <summary>
    ''' Width that whole numbers are padded to before they are cut into five groups of three digits.
    ''' Russian_num2str returns an empty string for magnitudes of 10^15 or more, and NumberToTextBG
    ''' throws for longer digit strings.
    ''' </summary>
    Private Const MAX_DIGITS As Integer = 15

    ''' <summary>
    ''' Index n-1 holds the word for n, from 1 to 19. Entries 0 and 1 of the Russian and Ukrainian
    ''' tables are overwritten by int2str3 with the forms for the requested gender, so they do not
    ''' keep their initial values.
    ''' </summary>
    Private Shared ruUnitsInWords() As String = {"один", "два", "три", "четыре", "пять", "шесть", "семь", "восемь", "девять", _
    "десять", "одиннадцать", "двенадцать", "тринадцать", "четырнадцать", "пятнадцать", "шестнадцать", "семнадцать", "восемнадцать", "девятнадцать"}
    Private Shared lvUnitsInWords() As String = {"viens", "divi", "trīs", "četri", "pieci", "seši", "septiņi", "astoņi", "deviņi", _
    "desmit", "vienpadsmit", "divpadsmit", "trīspadsmit", "četrpadsmit", "piecpadsmit", "sešpadsmit", "septiņpadsmit", "astoņpadsmit", "deviņpadsmit"}
    Private Shared enUnitsInWords() As String = {"one", "two", "three", "four", "five", "six", "seven", "eight", "nine", _
    "ten", "eleven", "twelve", "thirteen", "fourteen", "fifteen", "sixteen", "seventeen", "eighteen", "nineteen"}
    Private Shared ukUnitsInWords() As String = {"один", "два", "три", "чотири", "п'ять", "шість", "сім", "вісім", "дев'ять", _
    "десять", "одинадцять", "дванадцять", "Тринадцять ", " чотирнадцять ", " п'ятнадцять ", " шістнадцять ", " сімнадцять ", " вісімнадцять ", " дев'ятнадцять "}

    ''' <summary>
    ''' Index n-2 holds the word for a tens digit n from 2 to 9. int2str3 reads these only when the
    ''' last two digits are 20 or more.
    ''' </summary>
    Private Shared ruTensInWords() As String = {"двадцать", "тридцать", _
        "сорок", "пятьдесят", "шестьдесят", "семьдесят", "восемьдесят", "девяносто"}
    Private Shared lvTensInWords() As String = {"divdesmit", "trīsdesmit", _
        "četrdesmit", "piecdesmit", "sešdesmit", "septiņdesmit", "astoņdesmit", "deviņdesmit"}
    Private Shared enTensInWords() As String = {"twenty", "thirty", "forty", _
        "fifty", "sixty", "seventy", "eighty", "ninety"}
    Private Shared ukTensInWords() As String = {"двадцять", "тридцять", _
        "сорок", "п'ятдесят", "шістдесят", "сімдесят", "вісімдесят", "дев'яносто"}

    ''' <summary>
    ''' Index n-1 holds the word for a hundreds digit n from 1 to 9.
    ''' </summary>
    Private Shared ruHundrInWords() As String = {"сто", "двести", "триста", _
        "четыреста", "пятьсот", "шестьсот", "семьсот", "восемьсот", "девятьсот"}
    Private Shared lvHundrInWords() As String = {"simt", "divsimt", "trīssimt", _
        "četrsimt", "piecsimt", "sešsimt", "septiņsimt", "astoņsimt", "deviņsimt"}
    Private Shared enHundrInWords() As String = {"one hundred", "two hundred", _
        "three hundred", "four hundred", "five hundred", "six hundred", "seven hundred", _
        "eight hundred", "nine hundred"}
    Private Shared ukHundrInWords() As String = {"сто", "двісті", _
        "триста", "чотириста", "п'ятсот", "шістсот", "сімсот", "вісімсот", "дев'ятсот"}

    ''' <summary>
    ''' Positions are fixed: 0 is the sign word, 1 the word for zero, 2 thousand, 3 million, 4
    ''' billion and 5 trillion. Russian_num2str appends the case endings, which is why the Russian,
    ''' Ukrainian and Latvian scale entries are stems.
    ''' </summary>
    Private Shared ruGreateUnitsInWords() As String = {"минус", "нуль", "тысяч", "миллион", "миллиард", "триллион"}
    Private Shared enGreateUnitsInWords() As String = {"minus", "zero", "thousand", "million", "billion", "trillion"}
    Private Shared ukGreateUnitsInWords() As String = {"мінус", "нуль", "тисяч", "мільйон", "мільярд", "трильйон"}
    Private Shared lvGreateUnitsInWords() As String = {"mīnus", "nulle", "tūksto", "miljon", "miljard", "triljon"}

    ''' <summary>
    ''' Default True. When a sum has no cents, Dig2Word appends the fourth entry of the cents list
    ''' (for example "only") instead of "00" followed by the plural cents word.
    ''' </summary>
    Private Shared m_CutOffZero As Boolean = True
    ''' <summary>
    ''' Default False. When True, Dig2Word spells the cents in words through Russian_num2str;
    ''' otherwise the cents are written as digits.
    ''' </summary>
    Private Shared m_OddMoneyInWords As Boolean = False
    ''' <summary>
    ''' An instance property backed by a Shared field. Setting it on any instance changes the output
    ''' of the Shared Convert for every caller.
    ''' </summary>
    Public Property CutOffZero() As Boolean
        Get
            Return m_CutOffZero
        End Get
        Set(aCutOffZero As Boolean)
            m_CutOffZero = aCutOffZero
        End Set
    End Property

    ''' <summary>
    ''' Backed by a Shared field like CutOffZero, so the setting applies to all later conversions.
    ''' </summary>
    Public Property OddMoneyInWords() As Boolean
        Get
            Return m_OddMoneyInWords
        End Get
        Set(aOddMoneyInWords As Boolean)
            m_OddMoneyInWords = aOddMoneyInWords
        End Set
    End Property

    ''' <summary>
    ''' Bulgarian, Arabic and None have no word tables here, and the lookup helpers return an empty
    ''' string for them.
    ''' </summary>
    Private Enum Conv_Language
        Russian = 0
        English = 1
        None = 2
        Bulgarian = 3
        Ukrainian = 4
        Latvain = 5
        Arabic = 6
    End Enum

    ''' <summary>
    ''' Selects the comma-separated name lists in GetCurrencyInWord.
    ''' </summary>
    Private Enum Conv_Currency
        RUB = 1
        USD = 2
        EUR = 3
        BGN = 4
        KSH = 5
        KZT = 6
        BYN = 7
        TZS = 8
        UAH = 9
        GEL = 10
        ZAR = 11
        RFW = 12
        TRL = 13
        MXN = 14
        ZMW = 15
        GBP = 16
        AED = 17
        OMR = 18
        CUC = 19
        KGS = 20
        SAR = 21
        TMT = 22
        KWD = 23
        BHD = 24
        NGN = 25
        UZS = 26
        UGX = 27
        MWK = 28
    End Enum

    ''' <summary>
    ''' Chooses which forms of one and two int2str3 writes into the shared unit tables before it
    ''' spells a group.
    ''' </summary>
    Private Enum TGender
        Male = 1
        Female = 2
        Nomale = 3
    End Enum

    ''' <summary>
    ''' Read by every word-table helper instead of being passed in, so Convert assigns it before
    ''' calling Dig2Word. Branches that call other routines leave the previous value in place.
    ''' </summary>
    Private Shared m_Language As Conv_Language = Conv_Language.English
    Private Shared m_Currency As Conv_Currency = Conv_Currency.EUR
    ''' <summary>
    ''' Filled once by ArabicLanguage. Convert reads entries 2, 3 and 5 by position.
    ''' </summary>
    Private Shared currencies As New List(Of CurrencyInfoArabic)
    ''' <summary>
    ''' Converts value to words for the given country. Each branch that uses Dig2Word sets
    ''' m_Language first, because that routine and its helpers read it. For Kuwait and Bahrain, the
    ''' language comes from CommonModule.GetLanguage. Countries not listed fall through to English
    ''' words with euro names.
    ''' </summary>
    Public Shared Function Convert(value As Double, lang As CommonModule.TLanguage, country As CommonModule.TCountry) As String
        Dim retVal As String = String.Empty
        ' Runs before the Select so the currencies list is filled even when no instance was ever
        ' constructed, since Convert is Shared.
        ArabicLanguage()
        Select Case country

            Case CommonModule.TCountry.Bulgaria
                m_Language = Conv_Language.Bulgarian
                retVal = NumberToTextBG(value)
            Case CommonModule.TCountry.Russia
                m_Language = Conv_Language.Russian
                retVal = Dig2Word(value, Conv_Currency.RUB)

            Case CommonModule.TCountry.Kenya
                m_Language = Conv_Language.English
                retVal = Dig2Word(value, Conv_Currency.KSH)

            Case CommonModule.TCountry.Uganda
                m_Language = Conv_Language.English
                retVal = Dig2Word(value, Conv_Currency.UGX)

            Case CommonModule.TCountry.Malawi
                m_Language = Conv_Language.English
                retVal = Dig2Word(value, Conv_Currency.MWK)

            Case CommonModule.TCountry.Rwanda
                m_Language = Conv_Language.English
                retVal = Dig2Word(value, Conv_Currency.RFW)

            Case CommonModule.TCountry.Tanzania
                m_Language = Conv_Language.English
                retVal = Dig2Word(value, Conv_Currency.TZS)

            ' These countries share dollar names. Passing Universal keeps the cents from being
            ' scaled by ten.
            Case CommonModule.TCountry.USA, CommonModule.TCountry.Canada, CommonModule.TCountry.Universal
                m_Language = Conv_Language.English
                retVal = Dig2Word(value, Conv_Currency.USD, CommonModule.TCountry.Universal)

            ' Romanian text comes entirely from RO_NumberToText and its own ronum array, so
            ' m_Language is left as it was.
            Case CommonModule.TCountry.Romania, CommonModule.TCountry.Moldova
                retVal = RO_NumberToText(value, "LEI", "M", "")

            Case CommonModule.TCountry.Kazakhstan
                m_Language = Conv_Language.Russian
                retVal = Dig2Word(value, Conv_Currency.KZT, CommonModule.TCountry.Universal)

            Case CommonModule.TCountry.Belarus
                m_Language = Conv_Language.Russian
                retVal = Dig2Word(value, Conv_Currency.BYN)

            ' GeorgianDig2Word reads no shared language state, so m_Language is not changed here.
            Case CommonModule.TCountry.Georgia
                retVal = GeorgianDig2Word(value)

            Case CommonModule.TCountry.Ukraine
                m_Language = Conv_Language.Ukrainian
                retVal = Dig2Word(value, Conv_Currency.UAH)

            Case CommonModule.TCountry.SouthAfrica
                m_Language = Conv_Language.English
                retVal = Dig2Word(value, Conv_Currency.ZAR)

            Case CommonModule.TCountry.Turkey
                m_Language = Conv_Language.English
                retVal = Dig2Word(value, Conv_Currency.TRL)

            Case CommonModule.TCountry.Mexico
                m_Language = Conv_Language.English
                retVal = Dig2Word(value, Conv_Currency.MXN)

            Case CommonModule.TCountry.Zambia
                m_Language = Conv_Language.English
                retVal = Dig2Word(value, Conv_Currency.ZMW)

            Case CommonModule.TCountry.UAE
                m_Language = Conv_Language.English
                retVal = Dig2Word(value, Conv_Currency.AED)

            Case CommonModule.TCountry.UnitedKingdom
                m_Language = Conv_Language.English
                retVal = Dig2Word(value, Conv_Currency.GBP)

            Case CommonModule.TCountry.Latvia
                m_Language = Conv_Language.Latvain
                retVal = Dig2Word(value, Conv_Currency.EUR)

            Case CommonModule.TCountry.Oman
                m_Language = Conv_Language.English
                retVal = Dig2Word(value, Conv_Currency.OMR)

            Case CommonModule.TCountry.Cuba
                m_Language = Conv_Language.English
                retVal = Dig2Word(value, Conv_Currency.CUC)

            Case CommonModule.TCountry.Finland
                m_Language = Conv_Language.English
                retVal = Dig2Word(value, Conv_Currency.EUR)

            Case CommonModule.TCountry.Kyrgyzstan
                m_Language = Conv_Language.Russian
                retVal = Dig2Word(value, Conv_Currency.KGS)

            Case CommonModule.TCountry.Uzbekistan
                m_Language = Conv_Language.Russian
                retVal = Dig2Word(value, Conv_Currency.UZS)

            Case CommonModule.TCountry.SaudiArabia
                m_Language = Conv_Language.Arabic
                ' Position 2 is the SaudiArabia entry added by ArabicLanguage.
                Dim c As New NumberToWordArabic(CType(value, Decimal), currencies(2))
                retVal = c.ConvertToArabic()

            Case CommonModule.TCountry.Turkmenistan
                m_Language = Conv_Language.Russian
                retVal = Dig2Word(value, Conv_Currency.TMT)
            Case CommonModule.TCountry.Kuwait
                ' The current language is fetched as a string and converted with CByte. CByte
                ' throws if the text is not a number from 0 to 255.
                Dim mLang As String = CommonModule.GetLanguage.Invoke()
                Dim culture As String = CommonModule.GetCultureName(CType(CByte(mLang), CommonModule.TLanguage), False)
                ' Only the en-US and zu-ZA cultures get English words with dinar names. Any other
                ' culture gets the Arabic converter.
                If culture = "en-US" Or culture = "zu-ZA" Then
                    m_Language = Conv_Language.English
                    ' Passing Kuwait makes Dig2Word multiply the two-digit cents by ten, so 0.25
                    ' is written as 250.
                    retVal = Dig2Word(value, Conv_Currency.KWD, CommonModule.TCountry.Kuwait)
                Else
                    ' Position 3 is the Kuwaiti entry.
                    Dim c As New NumberToWordArabic(CType(value, Decimal), currencies(3))
                    retVal = c.ConvertToArabic()
                End If
            Case CommonModule.TCountry.Bahrain
                Dim mLang As String = CommonModule.GetLanguage.Invoke()
                Dim culture As String = CommonModule.GetCultureName(CType(CByte(mLang), CommonModule.TLanguage), False)
                If culture = "en-US" Or culture = "zu-ZA" Then
                    m_Language = Conv_Language.English
                    ' Bahrain's cents are scaled by ten in Dig2Word, the same as Kuwait's.
                    retVal = Dig2Word(value, Conv_Currency.BHD, CommonModule.TCountry.Bahrain)
                Else
                    ' Position 5 is the Bahraini entry. Convert never reads position 4 (Gold).
                    Dim c As New NumberToWordArabic(CType(value, Decimal), currencies(5))
                    retVal = c.ConvertToArabic()
                End If
            Case CommonModule.TCountry.Nigeria
                m_Language = Conv_Language.English
                retVal = Dig2Word(value, Conv_Currency.NGN, CommonModule.TCountry.Universal)
            Case Else
                m_Language = Conv_Language.English
                retVal = Dig2Word(value, Conv_Currency.EUR)
        End Select
        Return retVal
    End Function
    ''' <summary>
    ''' Define Arabic Currencies for Syria,UAE,Saudi Arabia,Kuwait and Bahrain
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub ArabicLanguage()
        ' This guard stops repeated calls from adding duplicates. Convert reads currencies(2)
        ' currencies(3) and currencies(5) by position, so the order of the Add calls below must
        ' not change.
        If currencies.Count >= 6 Then Exit Sub
        currencies.Add(New CurrencyInfoArabic(CurrencyInfoArabic.Currencies.Syria))
        currencies.Add(New CurrencyInfoArabic(CurrencyInfoArabic.Currencies.UAE))
        currencies.Add(New CurrencyInfoArabic(CurrencyInfoArabic.Currencies.SaudiArabia))
        currencies.Add(New CurrencyInfoArabic(CurrencyInfoArabic.Currencies.Kuwaiti))
        currencies.Add(New CurrencyInfoArabic(CurrencyInfoArabic.Currencies.Gold))
        currencies.Add(New CurrencyInfoArabic(CurrencyInfoArabic.Currencies.Bahraini))
    End Sub
    ''' <summary>
    ''' Stems indexed by a hundreds digit from 2 to 9; under1000 adds the hundreds suffix. Entries 0
    ''' and 1 are empty, so a single hundred is the suffix alone.
    ''' </summary>
    Private Shared aseuli As String() = New String(10) {"", "", "ორ", "სამ", _
        "ოთხ", "ხუთ", "ექვს", "შვიდ", "რვა", "ცხრა", "ათ"}
    ''' <summary>
    ''' Indexed by the remainder below twenty. Entry 0 is only an ending: under1000 appends it after
    ''' a bare stem, so round values close with it.
    ''' </summary>
    Private Shared ateuli As String() = New String(19) {"ი", "ერთი", "ორი", "სამი", "ოთხი", "ხუთი", "ექვსი", "შვიდი", "რვა", "ცხრა", _
        "ათი", "თერთმეტი", "თორმეტი", "ცამეტი", "თოთხმეტი", "თხუთმეტი", "თექვსმეტი", "ჩვიდმეტი", "თვრამეტი", "ცხრამეტი"}
    ''' <summary>
    ''' Indexed by the number of whole twenties in the last two digits, from 1 to 4. Entry 0 is
    ''' never read, because under1000 checks oc &gt; 0 first.
    ''' </summary>
    Private Shared oceuli As String() = New String(4) {"", "ოც", "ორმოც", "სამოც", _
        "ოთხმოც"}
    ''' <summary>
    ''' Spells an amount in Georgian followed by the lari and tetri words. The whole part is handled
    ''' in up to three tiers (millions, thousands and the rest), each spelled by under1000. The
    ''' fraction becomes a tetri count truncated to two digits. Negative amounts get the minus word
    ''' and are spelled as their absolute value.
    ''' </summary>
    Public Shared Function GeorgianDig2Word(amount As Double) As String

        Dim str As String = ""
        ' Working in Decimal makes the fraction-to-tetri step exact once the Double has been
        ' converted.
        Dim fValue As [Decimal] = New [Decimal](amount)
        If fValue < 0 Then
            str += "მინუს "
            fValue = [Decimal].Negate(fValue)
        End If
        Dim curValue As Int64 = [Decimal].ToInt64(Decimal.Truncate(fValue))
        ' Tetri are truncated, not rounded: 1234.567 gives curValue 1234 and thanValue 56.
        Dim thanValue As [Decimal] = [Decimal].Truncate(([Decimal].Subtract(fValue, New [Decimal](curValue))) * New [Decimal](100))
        ' For a zero amount only this stem is written. Its ending comes from under1000(0), which
        ' returns entry 0 of ateuli.
        str += If(curValue = 0, "ნულ", "")
        If curValue >= 1000000 Then
            ' Millions are counted like thousands. With no remainder, under1000(0) below adds
            ' the ending "ი".
            str = str & under1000(curValue \ 1000000) & " მილიონ"
            curValue = curValue Mod 1000000
            ' The space is added only when lower digits follow. Otherwise under1000(0) attaches
            ' the ending straight to the millions word.
            If curValue > 0 Then str += " "
        End If
        ' Example 2500: intpart 2 is spelled, then the thousands stem, then a space and
        ' under1000(500).
        If curValue >= 1000 Then
            Dim intpart As Long = curValue \ 1000
            If intpart > 0 Then
                str = str & (under1000(intpart)) & " "
            End If
            str += "ათას"
            Dim fpart As Long = curValue Mod 1000
            If fpart > 0 Then
                str = str & (" ") & (under1000(fpart))
            Else
                ' With no remainder after the thousands, the stem takes the closing ending
                ' directly, as for exactly 3000.
                str += "ი"
            End If
        Else
            str += (under1000(curValue))
        End If
        ' Removes the leading space that under1000 produces when a value has no hundreds but
        ' nonzero last two digits.
        str = str.Trim()
        Dim thanString As String = [String].Empty
        ' Zero tetri are written as the digits 00 rather than in words.
        If thanValue = 0 Then
            thanString = "00"
        Else
            ' Tetri from 1 to 99 are spelled by under1000 like any small number.
            thanString = under1000(System.Convert.ToInt64(thanValue)).Trim()
        End If
        str = str & " ლარი და  " & thanString & " თეთრი"
        Return str
    End Function

    ''' <summary>
    ''' Spells the last three digits of dm. Hundreds come from aseuli plus a suffix. The last two
    ''' digits are split into whole twenties (oceuli) and a remainder below twenty (ateuli), joined
    ''' by a connector when both are present. Example 345: the stem for 3 with the hundreds suffix,
    ''' a space, oc = 2, the connector, then ateuli(5).
    ''' </summary>
    Private Shared Function under1000(dm As Long) As String
        Dim j As Long = (dm Mod 1000) \ 100
        Dim str As String = If(j > 0, aseuli(CInt(j)) & "ას", "")
        ' Separates the hundreds from what follows. When there are no hundreds this becomes a
        ' leading space, which the caller trims.
        If (dm Mod 100) > 0 Then
            str += (" ")
        End If

        Dim oc As Long = (dm Mod 100) \ 20
        If oc > 0 Then
            str += (oceuli(CInt((oc))))
        End If
        ' dm Mod 20 equals the remainder of the last two digits below twenty, because 100 is a
        ' multiple of 20. When that remainder is zero, ateuli(0) appends only the closing ending,
        ' so 300 ends with it right after the hundreds suffix.
        str = str & (If(dm Mod 20 > 0 AndAlso oc > 0, "და", "")) & (ateuli(CInt((dm Mod 20))))
        Return str
    End Function

    ''' <summary>
    ''' Each of the four lookups returns the table entry for the given language, or an empty string
    ''' for a language without tables. An index of -1 throws IndexOutOfRangeException, which
    ''' int2str3 catches for exact hundreds.
    ''' </summary>
    Private Shared Function UnitsInWords(ByVal language As Conv_Language, ByVal index As Integer) As String
        Select Case language
            Case Conv_Language.Russian
                Return ruUnitsInWords(index)
            Case Conv_Language.English
                Return enUnitsInWords(index)
            Case Conv_Language.Ukrainian
                Return ukUnitsInWords(index)
            Case Conv_Language.Latvain
                Return lvUnitsInWords(index)
            Case Else
                Return ""
        End Select
    End Function

    Private Shared Function TensInWords(ByVal language As Conv_Language, ByVal index As Integer) As String
        Select Case language
            Case Conv_Language.Russian
                Return ruTensInWords(index)
            Case Conv_Language.English
                Return enTensInWords(index)
            Case Conv_Language.Ukrainian
                Return ukTensInWords(index)
            Case Conv_Language.Latvain
                Return lvTensInWords(index)
            Case Else
                Return ""
        End Select
    End Function

    Private Shared Function HundrInWords(ByVal language As Conv_Language, ByVal index As Integer) As String
        Select Case language
            Case Conv_Language.Russian
                Return ruHundrInWords(index)
            Case Conv_Language.English
                Return enHundrInWords(index)
            Case Conv_Language.Ukrainian
                Return ukHundrInWords(index)
            Case Conv_Language.Latvain
                Return lvHundrInWords(index)
            Case Else
                Return ""
        End Select
    End Function

    Private Shared Function GreateUnitsInWords(ByVal language As Conv_Language, ByVal index As Integer) As String
        Select Case language
            Case Conv_Language.Russian
                Return ruGreateUnitsInWords(index)
            Case Conv_Language.English
                Return enGreateUnitsInWords(index)
            Case Conv_Language.Ukrainian
                Return ukGreateUnitsInWords(index)
            Case Conv_Language.Latvain
                Return lvGreateUnitsInWords(index)
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Returns a comma-separated list of names for the whole unit (cents False) or the subunit
    ''' (cents True). Entries 1 to 3 are the forms used after a final one, after a final two to
    ''' four, and after anything else; Dig2Word picks one with formIndex. Subunit lists carry a
    ''' fourth entry, written when there are no cents and CutOffZero is True. Unknown currencies
    ''' give an empty string.
    ''' </summary>
    Private Shared Function GetCurrencyInWord(ByVal currency As Conv_Currency, ByVal language As Conv_Language, ByVal cents As Boolean) As String
        Select Case currency
            Case Conv_Currency.RUB
                If Not cents Then
                    Select Case language
                        Case Conv_Language.Russian
                            Return "рубль,рубля,рублей"
                        Case Conv_Language.Latvain
                            Return "rublis,rubļa,rubļu"
                        Case Else
                            Return "rouble,roubles,roubles"
                    End Select
                Else
                    Select Case language
                        Case Conv_Language.Russian
                            ' This fourth entry already contains 00, so with CutOffZero the
                            ' zero-cents text reads the same as the digits form.
                            Return "копейка,копейки,копеек,00 копеек"
                        Case Conv_Language.Latvain
                            Return "kapeika,kapeikas,kapeiku,00 kapeikas"
                        Case Else
                            Return "kopeck,kopecks,kopecks,only"
                    End Select
                End If
            Case Conv_Currency.USD
                If Not cents Then
                    Select Case language
                        Case Conv_Language.Russian
                            Return "доллар,доллара,долларов"
                        Case Conv_Language.Latvain
                            Return "dolārs,dolāra,dolāru"
                        Case Else
                            Return "dollar,dollars,dollars"
                    End Select
                Else
                    Select Case language
                        Case Conv_Language.Russian
                            Return "цент,цента,центов,00 центов"
                        Case Conv_Language.Latvain
                            Return "cents,centa,centi,00 centi"
                        Case Else
                            Return "cent,cents,cents,only"
                    End Select
                End If
            Case Conv_Currency.EUR
                If Not cents Then
                    Select Case language
                        Case Conv_Language.Russian
                            Return "евро,евро,евро"
                        Case Conv_Language.Latvain
                            Return "eiro,eiro,eiro"
                        Case Else
                            Return "euro,euros,euros"
                    End Select
                Else
                    Select Case language
                        Case Conv_Language.Russian
                            Return "цент,цента,центов,00 центов"
                        Case Conv_Language.Latvain
                            Return "cents,centa,centi,00 centi"
                        Case Else
                            Return "cent,cents,cents,only"
                    End Select
                End If
            Case Conv_Currency.TZS
                If Not cents Then
                    Select Case language
                        Case Conv_Language.Russian
                            Return "танзанийский шиллинг,танзанийский шиллингов,танзанийский шиллингов"
                        Case Else
                            Return "tanzanian shilling,tanzanian shillings,tanzanian shillings"
                    End Select
                Else
                    Select Case language
                        Case Conv_Language.Russian
                            Return "цент,цента,центов,ровно"
                        Case Else
                            Return "cent,cents,cents,only"
                    End Select
                End If

            Case Conv_Currency.KSH
                If Not cents Then
                    Select Case language
                        Case Conv_Language.Russian
                            Return "кенийский шиллинг,кенийских шиллингов,кенийских шиллингов"
                        Case Else
                            Return "kenyan shilling,kenyan shillings,kenyan shillings"
                    End Select
                Else
                    Select Case language
                        Case Conv_Language.Russian
                            Return "цент,цента,центов,ровно"
                        Case Else
                            Return "cent,cents,cents,only"
                    End Select
                End If

            Case Conv_Currency.RFW
                If Not cents Then
                    Select Case language
                        Case Conv_Language.Russian
                            Return "руандский франк,руандский франков,руандский франков"
                        Case Else
                            Return "rwanda franc,rwanda francs,rwanda francs"
                    End Select
                Else
                    Select Case language
                        Case Conv_Language.Russian
                            Return "цент,цента,центов,ровно"
                        Case Else
                            Return "centim,centimes,centimes,only"
                    End Select
                End If

            Case Conv_Currency.UGX
                If Not cents Then
                    Select Case language
                        Case Conv_Language.Russian
                            Return "угандийский шиллинг,угандийских шиллингов,угандийских шиллингов"
                        Case Else
                            Return "ugandan shilling,ugandan shillings,ugandan shillings"
                    End Select
                Else
                    Select Case language
                        Case Conv_Language.Russian
                            Return "цент,цента,центов,ровно"
                        Case Else
                            Return "cent,cents,cents,only"
                    End Select
                End If

            Case Conv_Currency.MWK
                If Not cents Then
                    Select Case language
                        Case Conv_Language.Russian
                            Return "malawian kwacha,malawian kwachas,malawian kwachas"
                        Case Else
                            Return "malawian kwacha,malawian kwachas,malawian kwachas"
                    End Select
                Else
                    Select Case language
                        Case Conv_Language.Russian
                            Return "tambala,tambalas,tambalas,only"
                        Case Else
                            Return "tambala,tambalas,tambalas,only"
                    End Select
                End If

            Case Conv_Currency.KZT
                If Not cents Then
                    Select Case language
                        Case Conv_Language.Russian
                            Return "тенге,тенге,тенге"
                        Case Else
                            Return "kazakhstani tenge,kazakhstani tenge,kazakhstani tenge"
                    End Select
                Else
                    Select Case language
                        Case Conv_Language.Russian
                            Return "тиын,тиын,тиын,ровно"
                        Case Else
                            Return "tiin,tiin,tiin,only"
                    End Select
                End If

            Case Conv_Currency.BYN
                If Not cents Then
                    Select Case language
                        Case Conv_Language.Russian
                            Return "белорусский рубль,белорусских рубля,белорусских рублей"
                        Case Else
                            Return "belarusian rouble,belarusian roubles,belarusian roubles"
                    End Select
                Else
                    Select Case language
                        Case Conv_Language.Russian
                            Return "копейка,копейки,копеек,00 копеек"
                        Case Else
                            Return "kopeck,kopecks,kopecks,only"
                    End Select
                End If
            Case Conv_Currency.UAH
                If Not cents Then
                    Select Case language
                        Case Conv_Language.Ukrainian
                            Return "гривня,гривні,гривень"

                        Case Else
                            Return "Ukrainian Hryvnia,Ukrainian Hryvnia,Ukrainian Hryvnia"
                    End Select
                Else
                    Select Case language
                        Case Conv_Language.Ukrainian
                            Return "копійка, копійки, копійок, 00 копійок"
                        Case Else
                            Return "kopeck,kopecks,kopecks,only"
                    End Select
                End If

            Case Conv_Currency.GEL
                If Not cents Then
                    Select Case language
                        Case Conv_Language.Russian
                            Return "ла́ри,ла́ри,ла́ри"
                        Case Else
                            Return "lari,lari,lari"
                    End Select
                Else
                    Select Case language
                        Case Conv_Language.Russian
                            Return "тетри,тетри,тетри,ровно"
                        Case Else
                            Return "tetri,tetri,tetri,tetri,only"
                    End Select
                End If
            Case Conv_Currency.ZAR
                If Not cents Then
                    ' Entries after the third are never read for the whole unit, because formIndex
                    ' there is 1, 2 or 3.
                    Return "rand,rands,rands,rands,only"
                Else
                    Return "cent,cents,cents,only"
                End If

            Case Conv_Currency.GBP
                If Not cents Then
                    Return "pound,pounds,pounds,pounds,only"
                Else
                    Return "penny,pennies,pennies,only"
                End If
            Case Conv_Currency.AED
                If Not cents Then
                    Return "dirham,dirhams,dirhams,dirhams,only"
                Else
                    Return "fils,fils,fils,only"
                End If
            Case Conv_Currency.OMR
                If Not cents Then
                    Return "rial,rials,rials,rials,only"
                Else
                    Return "baisa,baisa,baisa,only"
                End If
            Case Conv_Currency.CUC
                If Not cents Then
                    Return "peso,pesos,pesos,pesos,only"
                Else
                    Return "centavo,centavos,centavos,only"
                End If

            Case Conv_Currency.TRL
                If Not cents Then
                    Return "TRY,TRY,TRY"
                Else
                    Return "KR,KR,KR,only"
                End If
            Case Conv_Currency.MXN
                If Not cents Then
                    Return "peso,pesos,pesos"
                Else
                    Return "centavro,centavros,centavros,only"
                End If
            Case Conv_Currency.ZMW
                If Not cents Then
                    Return "ZK,ZK,ZK"
                Else
                    Return "K,K,K,only"
                End If
            Case Conv_Currency.KGS
                If Not cents Then
                    Select Case language
                        Case Conv_Language.Russian
                            Return "сом,сом,сом"
                        Case Else
                            Return "KGS,KGS,KGS"
                    End Select
                Else
                    Select Case language
                        Case Conv_Language.Russian
                            Return "тыйын,тыйын,тыйын,00 тыйын"
                        Case Else
                            Return "KGS,KGS,KGS,only"
                    End Select
                End If
            Case Conv_Currency.UZS
                If Not cents Then
                    Select Case language
                        Case Conv_Language.Russian
                            Return "сум,сум,сум"
                        Case Else
                            Return "UZS,UZS,UZS"
                    End Select
                Else
                    Select Case language
                        Case Conv_Language.Russian
                            Return "тийин,тийин,тийин,00 тийин"
                        Case Else
                            Return "UZS,UZS,UZS,only"
                    End Select
                End If
            Case Conv_Currency.TMT
                If Not cents Then
                    Select Case language
                        Case Conv_Language.Russian
                            Return "манат,манат,манат"
                        Case Else
                            Return "manat,manat,manat"
                    End Select
                Else
                    Select Case language
                        Case Conv_Language.Russian
                            Return "тенге,тенге,тенге,ровно"
                        Case Else
                            Return "tenge,tenges,tenges,only"
                    End Select
                End If
            Case Conv_Currency.KWD
                If Not cents Then
                    Return "Kuwaiti Dinar,Kuwaiti Dinars,Kuwaiti Dinars,Kuwaiti Dinars,only"
                Else
                    Return "fil,fils,fils,only"
                End If
            Case Conv_Currency.BHD
                If Not cents Then
                    Return "Bahraini Dinar,Bahraini Dinars,Bahraini Dinars,Bahraini Dinars,only"
                Else
                    Return "fil,fils,fils,only"
                End If
            Case Conv_Currency.NGN
                If Not cents Then
                    Return "Nigerian Naira,Nigerian Nairas,Nigerian Nairas,Nigerian Nairas,only"
                Else
                    Return "kobo,kobos,kobos,only"
                End If
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Builds the Russian, Ukrainian, Latvian or English text for Convert. It spells the whole part
    ''' with Russian_num2str and appends the currency name in the form that fits the last digits. It
    ''' then adds the cents as digits or words, or the zero-cents text. The country argument only
    ''' matters for Kuwait and Bahrain, whose cents are scaled by ten.
    ''' </summary>
    Private Shared Function Dig2Word(ParamSumma As Double, currency As Conv_Currency, Optional country As CommonModule.TCountry = CommonModule.TCountry.Universal) As String
        Dim ipart As Double = 0
        Dim intsumma As Integer = 0
        Dim intcents As Integer = 0
        Dim gend As TGender = TGender.Male
        Dim CurrentSumma As Double = ParamSumma
        Dim Result As String
        Dim formIndex As Integer = 0
        Dim TmpCents As Double = 0
        ' The hryvnia is feminine; the other currencies are counted in the masculine.
        gend = IIf(currency = Conv_Currency.UAH, TGender.Female, TGender.Male)

        ' Both lists are read in m_Language, which Convert sets beforehand.
        Dim CurrencySuffix() As String = Split(GetCurrencyInWord(currency, m_Language, False), ",")
        Dim CentsSuffix() As String = Split(GetCurrencyInWord(currency, m_Language, True), ",")

        CurrentSumma = ParamSumma

        ' Fix truncates toward zero. CInt throws OverflowException outside the Integer range, so
        ' whole parts here are limited to about plus or minus 2.1 billion.
        intsumma = CInt(Fix(CurrentSumma))
        ' The fraction is taken from the absolute value, so cents stay positive for negative sums.
        ipart = Math.Abs(CurrentSumma) - Int(Math.Abs(CurrentSumma))

        ' CInt rounds half to even, so this difference lies between -0.5 and 0.5. It equals 0.5
        ' only when the product ends in exactly .5 and CInt rounded down. The next step then adds
        ' one, so halves round up: a product of exactly 24.5 gives 24 plus 1, which is 25.
        TmpCents = (ipart * 100) - CInt(ipart * 100)
        TmpCents = CInt(IIf(TmpCents < 0.5, 0, 1))

        intcents = CInt(ipart * 100) + TmpCents

        ' Rounding can reach 100. For 1.999 the product is about 99.9, CInt makes it 100, and the
        ' carry turns the result into 2 units and 0 cents.
        If intcents >= 100 Then
            intsumma += 1
            intcents -= 100
        End If
        ' Two-digit cents become thousandths here: 0.25 is written as 250.
        If country = CommonModule.TCountry.Kuwait OrElse country = CommonModule.TCountry.Bahrain Then
            intcents = intcents * 10
        End If
        ' Spelled in gend, so a hryvnia amount ending in one or two gets the feminine forms from
        ' int2str3.
        Result = Russian_num2str(intsumma, gend)
        If m_Language = Conv_Language.English And intsumma > 1 Then
            formIndex = 3
        Else
            ' formIndex chooses the form from the comma list. It is 1 for a final 1, 2 for a
            ' final 2 to 4, and 3 for everything else. English uses the third form for any
            ' whole part above one.
            formIndex = ExtractLastDigit(intsumma)
            formIndex = IIf(formIndex = 1, formIndex, IIf(formIndex > 1 And formIndex < 5, 2, 3))
        End If
        ' English example: 10.05 USD gives "Ten" and formIndex 3, hence "dollars". A whole part of
        ' 1 gives formIndex 1 and "dollar". A whole part of 0 gets ExtractLastDigit 0, which falls
        ' to form 3.
        Result = Result & " " & CurrencySuffix(formIndex - 1).Replace("  ", " ")

        ' The same three-way form choice is applied to the cents count. ExtractLastDigit makes 11
        ' to 20 take the third form and 21 the first.
        If intcents > 0 Then
            formIndex = ExtractLastDigit(intcents)
            formIndex = IIf(formIndex = 1, formIndex, IIf(formIndex > 1 And formIndex < 5, 2, 3))
            If m_OddMoneyInWords Then
                ' Rouble and hryvnia cents are spelled with the feminine forms. They are
                ' lowercased because Russian_num2str capitalises its first letter.
                Result = Result & " " & LCase(Russian_num2str(intcents, CInt(IIf(currency = Conv_Currency.RUB Or currency = Conv_Currency.UAH, TGender.Female, TGender.Male)))) & " " & CentsSuffix(formIndex - 1)
            Else
                ' Cents as digits with no leading zero: 10.05 USD ends as "Ten dollars 5 cents".
                Result = Result & " " & Trim(intcents) & " " & CentsSuffix(formIndex - 1)
            End If
        Else
            ' With no cents, CutOffZero chooses between the fourth entry, giving "Ten dollars
            ' only", and " 00 " with the third form, giving "Ten dollars 00 cents".
            If (m_CutOffZero) Then
                formIndex = 4
                Result = Result & " " & CentsSuffix(formIndex - 1)
            Else
                formIndex = 3
                Result = Result & " 00 " & CentsSuffix(formIndex - 1)
            End If
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Spells a whole number in the current m_Language. The truncated value is padded to 15 digits
    ''' and cut into five three-digit groups from the highest: dg, h, d, i and s. Each nonzero group
    ''' is spelled by int2str3, followed by its scale word with case endings. The parts are joined
    ''' highest first. Magnitudes of 10^15 or more return an empty string.
    ''' </summary>
    Private Shared Function Russian_num2str(inNumber As Double, gender As TGender) As String
        If inNumber <= -1.0E+15 Or inNumber >= 1.0E+15 Then
            Return ""
        End If

        Dim r As String = ""
        Dim i As Integer, h As Integer, d As Integer, dg As Integer, s As Integer, INNumStr As String
        Dim s_s As String = ""
        Dim t_f As String = ""
        Dim t_m As String = ""
        Dim s_t As String = ""
        Dim s_g As String = ""
        Dim res As String ' Returning result
        ' Example 21005000 is padded to 000000021005000, so dg = 0, h = 0, d = 21, i = 5 and s =
        ' 0.
        INNumStr = CStr(Fix(inNumber))
        INNumStr = New String("0"c, MAX_DIGITS - Len(INNumStr)) & INNumStr
        dg = CInt(Mid(INNumStr, 1, 3))
        h = CInt(Mid(INNumStr, 4, 3))
        d = CInt(Mid(INNumStr, 7, 3))
        i = CInt(Mid(INNumStr, 10, 3))
        s = CInt(Mid(INNumStr, 13, 3))

        ' For negative input, the sign word (entry 0 of the scale table) is kept in r and placed
        ' before the result.
        r = IIf(inNumber < 0, GreateUnitsInWords(m_Language, 0), "").ToString()

        ' The zero word is only the default for the units group. It is replaced whenever the
        ' number is nonzero, and int2str3 returns an empty string when that group is 0.
        s_s = GreateUnitsInWords(m_Language, 1)

        If inNumber <> 0 Then
            s_s = int2str3(s, gender)
        End If

        If i <> 0 Then
            ' Женский род для тысяч
            t_f = int2str3(i, TGender.Female) & " " & GreateUnitsInWords(m_Language, 2)
            ' Russian example: 21000 has i = 21, spelled in the feminine, and ExtractLastDigit(21)
            ' = 1 adds the ending for one thousand. 3000 gets the ending for two to four, while
            ' 5000 or 11000 keep the bare stem.
            Select Case m_Language
                Case Conv_Language.Russian, Conv_Language.Ukrainian
                    Select Case ExtractLastDigit(i)
                        Case 1
                            t_f = t_f & "а"
                        Case 2, 3, 4
                            t_f = t_f & IIf(m_Language = Conv_Language.Ukrainian, "і", "и")
                    End Select
                ' Latvian adds one ending after a final 1 and another for every other value,
                ' including 11 to 20.
                Case Conv_Language.Latvain
                    Select Case ExtractLastDigit(i)
                        Case 1
                            t_f = t_f & "tis"
                        Case Else
                            t_f = t_f & "ši"
                    End Select
            End Select
            t_f = t_f & " "
        End If

        If d <> 0 Then
            ' Мужской род для миллионов
            t_m = int2str3(d, TGender.Male) & " " & GreateUnitsInWords(m_Language, 3)
            ' Millions take no ending after a final 1, -а after 2 to 4 and -ов otherwise (in
            ' Ukrainian -и and -ів). English has no case here and keeps the bare word.
            Select Case m_Language
                Case Conv_Language.Russian, Conv_Language.Ukrainian
                    Select Case ExtractLastDigit(d)
                        Case 1
                        Case 2, 3, 4 ' 2 To 4
                            t_m = t_m & IIf(m_Language = Conv_Language.Ukrainian, "и", "а")
                        Case Else
                            t_m = t_m & IIf(m_Language = Conv_Language.Ukrainian, "ів", "ов")
                    End Select
                Case Conv_Language.Latvain
                    Select Case ExtractLastDigit(d)
                        Case 1
                            t_m = t_m & "s"
                        Case 2 To 4 ' 2, 3, 4
                            t_m = t_m & "i"
                        Case Else
                            t_m = t_m & "u"
                    End Select
            End Select
            t_m = t_m & " "
        End If

        If h <> 0 Then
            ' Мужской род для миллиардов
            s_t = int2str3(h, TGender.Male) & " " & GreateUnitsInWords(m_Language, 4)
            Select Case m_Language
                Case Conv_Language.Russian, Conv_Language.Ukrainian
                    Select Case ExtractLastDigit(h)
                        Case 1
                        Case 2, 3, 4 ' 2 To 4
                            s_t = s_t & IIf(m_Language = Conv_Language.Ukrainian, "и", "а")
                        Case Else
                            s_t = s_t & IIf(m_Language = Conv_Language.Ukrainian, "ів", "ов")
                    End Select
                Case Conv_Language.Latvain
                    Select Case ExtractLastDigit(h)
                        Case 1
                            s_t = s_t & "s"
                        Case 2 To 4 ' 2, 3, 4
                            s_t = s_t & "i"
                        Case Else
                            s_t = s_t & "u"
                    End Select
            End Select
            s_t = s_t & " "
        End If

        ' Trillion endings are added for Russian only. Ukrainian, Latvian and English keep the
        ' bare table word here.
        If dg <> 0 Then
            s_g = int2str3(dg, TGender.Male) & " " & GreateUnitsInWords(m_Language, 5)
            If m_Language = Conv_Language.Russian Then
                Select Case ExtractLastDigit(dg)
                    Case 1
                    Case 2 To 4 ' 2, 3, 4
                        s_g = s_g & "а"
                    Case Else
                        s_g = s_g & "ов"
                End Select
            End If
            s_g = s_g & " "
        End If

        ' Parts are joined highest first. Then the first letter of the number text is capitalised,
        ' and the sign word is put in front unchanged.
        res = s_g & s_t & t_m & t_f & s_s
        res = ((r & UCase(Left(res, 1))) & Mid(res, 2))
        Return (res)
    End Function


    ''' <summary>
    ''' Spells a value from 1 to 999 in m_Language and returns an empty string for 0. Before reading
    ''' the tables it writes the requested gender's forms of one and two into the shared unit table.
    ''' The result therefore depends on the gender passed on this call, and the table keeps those
    ''' forms afterwards.
    ''' </summary>
    Private Shared Function int2str3(inNumber As Long, gender As TGender) As String
        If inNumber = 0 Then
            Return ""
        End If

        Select Case m_Language
            Case Conv_Language.Russian
                Select Case gender
                    Case TGender.Male
                        ruUnitsInWords(0) = "один"
                        ruUnitsInWords(1) = "два"
                    Case TGender.Female
                        ruUnitsInWords(0) = "одна"
                        ruUnitsInWords(1) = "две"
                    Case TGender.Nomale
                        ruUnitsInWords(0) = "одно"
                        ruUnitsInWords(1) = "два"
                End Select
            Case Conv_Language.Ukrainian
                Select Case gender
                    Case TGender.Male
                        ukUnitsInWords(0) = "один"
                        ukUnitsInWords(1) = "два"
                    Case TGender.Female
                        ukUnitsInWords(0) = "одна"
                        ukUnitsInWords(1) = "дві"
                    Case TGender.Nomale
                        ukUnitsInWords(0) = "одне"
                        ukUnitsInWords(1) = "два"
                End Select
            Case Conv_Language.Latvain
                Select Case gender
                    Case TGender.Male
                        ruUnitsInWords(0) = "viens"
                        ruUnitsInWords(1) = "divi"
                    Case TGender.Female
                        ruUnitsInWords(0) = "viena"
                        ruUnitsInWords(1) = "divas"
                    Case TGender.Nomale
                        ruUnitsInWords(0) = "viens"
                        ruUnitsInWords(1) = "divi"
                End Select
        End Select

        ' Implicit Long-to-String conversion. The digit positions below are read from this text.
        Dim s As String = inNumber
        Dim Result As String
        ' Left(s, 1) is the hundreds digit only when the value has three digits, which the > 99
        ' test ensures. The hundreds word keeps a trailing space.
        Result = IIf(inNumber > 99, HundrInWords(m_Language, CInt(Left(s, 1)) - 1) & " ", "").ToString()

        Dim t_s As String
        ' Values whose last two digits are below 20 take a single table word.
        If CLng(Right(s, 2)) < 20 Then
            ' For exact hundreds the last two digits are 00, so the index is -1 and the lookup
            ' throws. On Error Resume Next skips the assignment, and t_s keeps the empty string
            ' set just before it, so 300 yields only the hundreds word.
            On Error Resume Next
            t_s = ""
            t_s = UnitsInWords(m_Language, CInt(Right(s, 2)) - 1)
            On Error GoTo 0
        Else
            ' Otherwise the tens word comes from the first of the last two digits, followed by the
            ' units word when the last digit is nonzero. 345 gives the hundreds word, the word for
            ' forty and the word for five.
            t_s = TensInWords(m_Language, CInt(Left(Right(s, 2), 1)) - 2)
            If CLng(Right(s, 1)) > 0 Then
                t_s = t_s & " " & UnitsInWords(m_Language, CInt(Right(s, 1)) - 1)
            End If
        End If

        Return (Result & t_s)
    End Function

    ''' <summary>
    ''' Returns the last two digits when they are 20 or less, and only the last digit above that, so
    ''' the form checks treat 11 to 20 apart from 1 to 9. Examples: 21 gives 1, 112 gives 12, 100
    ''' gives 0 and 7 gives 7.
    ''' </summary>
    Private Shared Function ExtractLastDigit(number As Integer) As Integer
        Dim i As Integer
        i = CInt(Right(Trim(CStr(number)), 2))
        Return IIf(i > 20, i Mod 10, i)
    End Function
    ''' <summary>
    ''' Spells a non-negative amount using word lists loaded from the resource dictionary on every
    ''' call. The integer part is padded to 15 digits and walked in five groups of three from the
    ''' highest. Each group contributes hundreds, tens, teens or ones words, an optional connector
    ''' and a scale word. Spacing between pieces comes from the resource strings, since only the
    ''' connector gets spaces added here.
    ''' </summary>
    Private Shared Function NumberToTextBG(Number As Double) As String
        Dim g_sFirstThousant As Boolean
        Dim iByte As Byte
        Dim lNumber As Integer
        Dim onesCount As Double
        Dim g_sCurrency As String
        Dim g_sCents As String
        Dim and_string As String
        Dim onesText() As String = New String(9) {}
        Dim onesCountText() As String = New String(2) {}
        Dim onesCntFemText() As String = New String(2) {}
        Dim teensText() As String = New String(9) {}
        Dim tensText() As String = New String(7) {}
        Dim hundretsText() As String = New String(9) {}
        Dim thousandsText() As String = New String(6) {}
        Dim thouCntText() As String = New String(6) {}
        Dim lIndex As Integer
        Dim wordList As String
        Dim aten As Byte
        Dim aone As Byte
        Dim hundret As Byte
        Dim tysiac As Byte
        Dim gl As Integer
        Dim two_three As Boolean
        Dim lastTwo As Byte
        Dim result, wholeText As String
        Dim and_list() As Byte = New Byte(6) {30, 40, 50, 60, 70, 80, 90}
        wholeText = ""
        and_string = ""
        g_sCurrency = ""
        g_sCents = ""
        lNumber = 0

        ' Each loop value loads one list, and value 3 matches no Case. The count passed to Split
        ' caps each array's length.
        While lNumber <= 9
            Select Case lNumber
                Case 0
                    wordList = Telbebex.Resources.Dictionary.GetResource("IDS_Ones")
                    onesText = wordList.Split(New Char() {","c}, 10)
                    Exit Select

                Case 1
                    wordList = Telbebex.Resources.Dictionary.GetResource("IDS_OnesCount")
                    onesCountText = wordList.Split(New Char() {","c}, 3)
                    Exit Select

                Case 2
                    wordList = Telbebex.Resources.Dictionary.GetResource("IDS_OnesCountFem")
                    onesCntFemText = wordList.Split(New Char() {","c}, 3)
                    Exit Select

                Case 4
                    wordList = Telbebex.Resources.Dictionary.GetResource("IDS_Teens")
                    teensText = wordList.Split(New Char() {","c}, 10)
                    Exit Select

                Case 5
                    wordList = Telbebex.Resources.Dictionary.GetResource("IDS_Tens")
                    tensText = wordList.Split(New Char() {","c}, 9)
                    Exit Select

                Case 6
                    wordList = Telbebex.Resources.Dictionary.GetResource("IDS_Hundrets")
                    hundretsText = wordList.Split(New Char() {","c}, 10)
                    Exit Select

                Case 7
                    wordList = Telbebex.Resources.Dictionary.GetResource("IDS_Thousands")
                    thousandsText = wordList.Split(New Char() {","c}, 7)
                    Exit Select

                Case 8
                    wordList = Telbebex.Resources.Dictionary.GetResource("IDS_ThousandsCount")
                    thouCntText = wordList.Split(New Char() {","c}, 7)
                    Exit Select

                Case 9
                    g_sCurrency = Telbebex.Resources.Dictionary.GetResource("IDS_Currency")
                    g_sCents = Telbebex.Resources.Dictionary.GetResource("IDS_CurrencyCents")
                    and_string = Telbebex.Resources.Dictionary.GetResource("IDS_AndString")
                    Exit Select
            End Select

            lNumber += 1
        End While

        ' Negative amounts are rejected with ArgumentException after the lists are loaded.
        If Number < 0 Then
            Throw New ArgumentException
        End If
        ' Cents are the Decimal fraction times 100, formatted as a whole number; 12.34 gives 34.
        iByte = System.Convert.ToByte(Format((CDbl(System.Convert.ToDecimal(Number) - Decimal.Floor(System.Convert.ToDecimal(Number))) * 100), "00"))
        onesCount = CDbl(Decimal.Truncate(System.Convert.ToDecimal(Number)))
        Dim n As String = onesCount.ToString
        ' Integer parts with more than MAX_DIGITS characters throw ArgumentException.
        If (n.Length > MAX_DIGITS) Then Throw New ArgumentException

        n = n.PadLeft(MAX_DIGITS, "0"c)
        ' After PadLeft the length is 15, so tysiac is 5 and the loop below visits five groups.
        If Len(n) Mod 3 = 0 Then
            tysiac = CByte(Len(n) \ 3)
        Else
            tysiac = CByte(Len(n) \ 3 + 1)
        End If

        For lNumber = 1 To tysiac
            lIndex = System.Convert.ToInt32(n.Substring((lNumber * 3) - 3, 3))
            hundret = CByte(lIndex \ 100)
            aten = CByte(System.Convert.ToInt32((lIndex Mod 100) \ 10))
            aone = CByte(System.Convert.ToInt32(lIndex Mod 10))
            lastTwo = CByte(System.Convert.ToInt32(lIndex Mod 100))
            two_three = True
            ' gl runs from 5 for the highest group down to 1 for the units group. gl - 1 indexes
            ' the scale words, and gl = 2 marks the thousands group.
            gl = 6 - lNumber
            ' In the units group, when a higher group was nonzero and the last two digits are 00,
            ' the connector goes before the hundreds word. For 1200 it comes before the word for
            ' two hundred.
            If (gl = 1) And g_sFirstThousant And (hundret > 0) And (lastTwo = 0) Then wholeText = wholeText & " " & and_string
            wholeText = wholeText & hundretsText(hundret)
            ' The connector also follows the hundreds word when the last two digits are 1 to 20 or
            ' a round ten from 30 to 90. This applies only when the group has hundreds or a higher
            ' group was nonzero. Example 120 puts it between hundred and twenty, and 1005 puts it
            ' before five.
            If (((lastTwo >= 1) And (lastTwo <= 20)) Or (Array.IndexOf(and_list, lastTwo) <> -1)) And ((hundret <> 0) Or g_sFirstThousant) Then wholeText = wholeText & " " & and_string
            If aten > 1 Then
                wholeText = wholeText & tensText(aten - 1)
                ' Tens followed by units, such as 25, get the connector between them.
                If aone > 0 Then wholeText = wholeText & " " & and_string
            ElseIf aten = 1 Then
                two_three = False
                ' A teens word replaces both the tens and the units words. Setting two_three False
                ' stops the ones checks below from adding a second word.
                wholeText = wholeText & teensText(lastTwo - 10)
            End If

            ' Units from 3 to 9 come from the plain list; 1 and 2 have their own forms below.
            If ((aone >= 3) And (aone <= 9)) And two_three Then wholeText = wholeText & onesText(aone)
            ' One is written with the count form, except when the thousands group is exactly 1.
            ' There the singular thousands word stands alone.
            If ((aone = 1) And two_three) AndAlso ((gl <> 2) Or (lIndex > 1)) Then wholeText = wholeText & onesCountText(aone)
            ' Two uses the count form in the thousands group and the other list elsewhere.
            If aone = 2 And two_three Then
                If gl = 2 Then
                    wholeText = wholeText & onesCountText(aone)
                Else
                    wholeText = wholeText & onesCntFemText(aone)
                End If
            End If
            ' Every nonzero group above the units gets a scale word: plural for a group value
            ' above 1, singular for exactly 1. It also sets g_sFirstThousant so that later groups
            ' can add the connector.
            If gl > 1 And lIndex > 0 Then
                g_sFirstThousant = True
                If lIndex > 1 Then
                    wholeText = wholeText & thouCntText(gl - 1)
                Else
                    wholeText = wholeText & thousandsText(gl - 1)
                End If
            End If
        Next lNumber

        wholeText = wholeText.Trim()
        ' A zero integer part produces no words, so entry 0 of the ones list is used instead.
        If wholeText = "" Then wholeText = onesText(0).Trim()

        ' Wherever the count form of two is followed by a space and the plural thousands word,
        ' that form is swapped for the other form of two.
        wholeText = wholeText.Replace((onesCountText(2).Trim() & " " & thouCntText(1).Trim()), (onesCntFemText(2).Trim() & " " & thouCntText(1).Trim()))
        ' With cents the text reads: words, currency name, connector, cents as digits, cents name.
        ' With no cents that last part is left out.
        If iByte > 0 Then
            result = wholeText.Substring(0, 1).ToUpperInvariant & wholeText.Substring(1) & " " & g_sCurrency & " " & and_string & " " & iByte.ToString() & " " & g_sCents
        Else
            result = wholeText.Substring(0, 1).ToUpperInvariant() & wholeText.Substring(1) & " " & g_sCurrency
        End If
        ' If the word just before the currency name is entry 2 of the plain ones list, capitalised
        ' or as stored, it is replaced by the capitalised count form of two.
        result = result.Replace((onesText(2).Trim.Substring(0, 1).ToUpperInvariant & onesText(2).Trim.Substring(1)) & " " & g_sCurrency, (onesCountText(2).Trim.Substring(0, 1).ToUpperInvariant & onesCountText(2).Trim.Substring(1)) & " " & g_sCurrency)
        result = result.Replace((onesText(2).Trim.Substring(0, 1) & onesText(2).Trim.Substring(1)) & " " & g_sCurrency, (onesCountText(2).Trim.Substring(0, 1).ToUpperInvariant & onesCountText(2).Trim.Substring(1)) & " " & g_sCurrency)
        ' Everything after the first character is lowercased, including the currency and cents
        ' names from the resources.
        result = result.Substring(0, 1) + result.Substring(1).ToLower()
        NumberToTextBG = result

    End Function

    ' ################ PROCEDURES FOR EUROPE ########################

    Private Shared ronum() As String ' text array containing all values in 1-...-9
    ''' <summary>
    ''' Refills ronum on every call to RO_NumberToText. The array is sparse: 0 to 20, the round tens
    ''' and the round hundreds sit at their own value, so a number is also its index. Slots 901 to
    ''' 909 hold the feminine one, two and twelve and the plural and singular scale words, reached
    ''' through RO_GetNum.
    ''' </summary>
    Private Shared Sub RO_InitTextArrays()

        ReDim ronum(909)

        ronum(0) = ""
        ronum(1) = "unu"
        ronum(2) = "doi"
        ronum(3) = "trei"
        ronum(4) = "patru"
        ronum(5) = "cinci"
        ronum(6) = "şase"
        ronum(7) = "şapte"
        ronum(8) = "opt"
        ronum(9) = "nouă"
        ronum(10) = "zece"
        ronum(11) = "unsprezece"
        ronum(12) = "doisprezece"
        ronum(13) = "treisprezece"
        ronum(14) = "patrusprezece"
        ronum(15) = "cincisprezece"
        ronum(16) = "şaisprezece"
        ronum(17) = "şaptesprezece"
        ronum(18) = "optsprezece"
        ronum(19) = "nouăsprezece"
        ronum(20) = "douăzeci"
        ronum(30) = "treizeci"
        ronum(40) = "patruzeci"
        ronum(50) = "cincizeci"
        ronum(60) = "şaizeci"
        ronum(70) = "şaptezeci"
        ronum(80) = "optzeci"
        ronum(90) = "nouăzeci"
        ronum(100) = "una suta"
        ronum(200) = "două sute"
        ronum(300) = "trei sute"
        ronum(400) = "patru sute"
        ronum(500) = "cinci sute"
        ronum(600) = "şase sute"
        ronum(700) = "şapte sute"
        ronum(800) = "opt sute"
        ronum(900) = "nouă sute"
        ronum(901) = "una"
        ronum(902) = "două"
        ronum(903) = "douăsprezece"
        ronum(904) = "mii"
        ronum(905) = "mie"
        ronum(906) = "milioane"
        ronum(907) = "milion"
        ronum(908) = "miliarde"
        ronum(909) = "miliard"

    End Sub

    ''' <summary>
    ''' Spells an amount in Romanian for the currency named by Val, with the whole part in words and
    ''' the cents as two digits. Zero returns an empty string, and amounts of two billion or more
    ''' return a single space. Example: 12.34 with LEI gives "Doisprezece lei 34 bani".
    ''' </summary>
    Public Shared Function RO_NumberToText(num As Double, Optional Val As String = "LEI", Optional sex As String = "M", Optional Cnt As String = "") As String
        ' This function converts an amount that is passed as a number in numeric format
        ' and converts this number to words in specific language. Returns currency name
        ' and cents before cents there is a value.
        ' Syntax:  NumberToText(num,val,sex,cnt)
        '
        ' num	:	Number as per description above
        ' val   :   Currency name
        ' sex	:	Gender of currency
        ' cnt	:   Cents spell
        '
        ' Note! Function Spell(), GetNum() is used inside this function.
        Dim r As String = ""
        Dim digits As Double

        Dim prescurr As Long
        Dim prescntr As Integer

        Dim ToTextBG As String ' Returning result
        Dim obtresult As String = ""
        Dim curr As String = ""
        Dim precurr As String = ""
        Dim sufcurr As String = ""
        Dim cntr As String = ""
        Dim precntr As String = ""
        Dim sufcntr As String = ""
        Dim prescntr_str As String = ""
        RO_InitTextArrays()
        ToTextBG = ""
        ' Checking for minimal value
        If num = 0.0R Then
        Else
            ' Define currency used
            If (Trim(Val) = "") Or (Val = "LEI") Then
                ' Each currency has plural names (suf) and singular names (pre) for the unit and
                ' the cents. A Val other than the four known codes leaves all four empty.
                sufcurr = " lei "
                sufcntr = " bani "
                precurr = " leu "
                precntr = " bani"
            ElseIf Val = "RUR" Then
                sufcurr = " ruble "
                sufcntr = " copeici "
                precurr = " rubla "
                precntr = " copeica"
            ElseIf Val = "USD" Then
                sufcurr = " USD "
                sufcntr = " centi "
                precurr = " USD "
                precntr = " cent"
            ElseIf Val = "EUR" Then
                sufcurr = " EUR "
                sufcntr = " euro centi "
                precurr = " EUR "
                precntr = " euro cent"
            End If

            ' Rounds the amount to two decimals through text before it is split into units and
            ' cents.
            digits = CDbl(Format(num, "0.00"))
            ' For a negative amount the sign word goes into r, and the rest works on the absolute
            ' value.
            If num < 0 Then
                digits = -digits
                r = "minus "
            End If

            If digits >= 2000000000 Then
                ToTextBG = " "
            Else
                prescurr = CLng(Fix(digits))
                obtresult = RO_Spell(prescurr, sex)
                If Trim(obtresult) <> "" Then
                    curr = obtresult
                Else
                    ' RO_Spell returns an empty string for 0, so amounts below one unit are
                    ' written with the word Zero.
                    curr = "Zero"
                End If

                ' Exactly one unit uses the singular currency name and a gender-specific word
                ' instead of RO_Spell's text.
                If Fix(digits) = 1 Then
                    sufcurr = precurr
                    If sex = "M" Then
                        curr = "Un"
                    Else
                        curr = "O"
                    End If
                End If
                ' The cents text is the rounded fraction times 100, formatted to two digits, with
                ' Left keeping at most two characters. For 12.34 this is 34.
                prescntr_str = Left(CStr(Fix(Format((digits - prescurr) * 100, "00"))), 2)
                prescntr = CInt(CDbl(prescntr_str))

                cntr = prescntr_str

                ' Exactly one cent switches to the singular cents name.
                If prescntr = 1 Then
                    sufcntr = precntr
                Else
                    sufcntr = sufcntr
                End If

                ' The name pieces carry their own spaces. Trim removes the outer ones before the
                ' first letter is capitalised.
                r = r + Trim(curr & sufcurr & cntr & sufcntr)
                r = UCase(Mid(r, 1, 1)) & Mid(r, 2)
                ToTextBG = r
            End If
        End If

        RO_NumberToText = ToTextBG
    End Function

    ''' <summary>
    ''' Maps a value to its ronum slot. Values stored directly in ronum pass through unchanged. -1,
    ''' -2 and -12 select the feminine one, two and twelve. 1000, 1000000 and 1000000000 select the
    ''' plural scale word, and the same values plus 1 select the singular.
    ''' </summary>
    Private Shared Function RO_GetNum(Index As Long) As String
        Dim res As String = ""

        Select Case Index
            Case -12 ' 903
                Index = 903
            Case -1
                Index = 901
            Case -2
                Index = 902
            Case 1000
                Index = 904
            Case 1001
                Index = 905
            Case 1000000
                Index = 906
            Case 1000001
                Index = 907
            Case 1000000000
                Index = 908
            Case 1000000001
                Index = 909
        End Select
        res = ronum(CInt(Index))
        Return (res)

    End Function

    Private Shared Function RO_Spell(p_num As Long, p_sex As String, Optional p_coef As Long = 0, Optional p_num_before As Long = 0) As String
        '-----------------------------------------------------------------------------------------------
        ' Function RO_Spell obtains a value between 0 and 999 and returns an equivalent
        ' word spelling. p_sex is used to designate the sex or gender of object
        ' to be counted. "M" - Masculine, "F" - Feminine
        '-----------------------------------------------------------------------------------------------
        Dim result1 As String = ""
        Dim source_number As Long
        Dim num_before As Long
        Dim remainder As Long

        source_number = p_num
        num_before = p_num_before

        ' Verifying for units
        If (source_number >= 1) And (source_number <= 999) Then
            ' Verifying if there are hundrets
            If source_number >= 100 Then
                ' Extracting remainder that is number lower than 100
                remainder = source_number Mod 100
                ' Define the number of hundrets and append to result string
                result1 = RO_GetNum(source_number - remainder) & " "
                ' Change the number that will continue to work
                source_number = remainder
                ' Set the flag to know there is at least one hundret
                num_before = 1
            End If

            ' At this moment we have unitates, sutimi or zeci or sute
            ' Check if it is "zeça"
            If (source_number >= 10) And (source_number <= 20) Then
                ' If number is 12 (douasprezece) and it is feminine, replace by a negative number to avoid
                ' replacement by douazeci transformation
                If (source_number = 12) And (p_sex = "F") Then
                    ' The negative index selects the feminine twelve in slot 903 instead of slot
                    ' 12.
                    result1 = result1 & RO_GetNum(-source_number)
                Else
                    ' Count only tens and append to previous text
                    result1 = result1 & RO_GetNum(source_number)
                End If
                ' Append currency name if any
                If Not (p_coef = 0) Then result1 = result1 & " " & RO_GetNum(p_coef)
            Else
                ' If number is bigger than 20, verifying for unitates
                If (source_number > 20) Then
                    ' calculate unitates
                    remainder = source_number Mod 10
                    ' Now count tens and append to text
                    result1 = result1 + RO_GetNum(source_number - remainder) + " "
                    ' Mark tens counted
                    num_before = source_number - remainder
                    ' Set source number to number of unitates remaining
                    source_number = remainder
                End If

                ' Compute unitates in all cases except if 1 or 2 for a masculine object
                ' or 1 or 0 for a feminine object
                If (source_number > 2) Or (p_sex = "M") Then
                    ' After a tens word (num_before from 20 to 99), a nonzero unit is joined with
                    ' si, so 25 masculine gives douăzeci si cinci. After hundreds num_before is 1,
                    ' so no connector is added.
                    If (num_before >= 20) And (num_before <= 99) And (remainder <> 0) Then
                        ' Compute unitates
                        result1 = result1 & "si " & RO_GetNum(source_number)
                    Else
                        result1 = result1 & RO_GetNum(source_number)
                    End If
                Else
                    ' Feminine one and two, and a zero unit, are looked up with a negative index.
                    ' So 2 feminine gives două and 21 feminine gives douăzeci si una.
                    If (num_before >= 20) And (num_before <= 99) And (remainder <> 0) Then
                        result1 = result1 & "si " & RO_GetNum(-source_number)
                    Else
                        result1 = result1 & RO_GetNum(-source_number)
                    End If
                End If

                ' Append currency name if any
                If Not (p_coef = 0) Then result1 = result1 & " " & RO_GetNum(p_coef + Math.Abs(If((source_number = 1) And (num_before = 0), 1, 0)))
            End If
        ElseIf (source_number >= 1000) And (source_number <= 999999) Then
            ' The count of thousands is spelled in the feminine with coefficient 1000, which
            ' appends the scale word. RO_GetNum(1000) gives the plural and 1001 the singular,
            ' chosen when the count is exactly one. So 5000 gives cinci mii and 1000 gives una
            ' mie.
            remainder = source_number Mod 1000
            source_number = source_number - remainder

            ' Switching to Thousands
            ' Calling function recursively for 1 to 999 thousands
            result1 = RO_Spell(CLng(source_number / 1000), "F", 1000)

            ' Append remainder if any
            If (remainder > 0) Then result1 = result1 & " " & RO_Spell(remainder, p_sex)
        ElseIf (source_number >= 1000000) And (source_number <= 999999999) Then
            remainder = source_number Mod 1000000
            source_number = source_number - remainder

            ' Switching to Millions
            ' Calling function recursively for 1 to 999 millions
            If source_number = 1000000 Then
                ' Exactly one million is a fixed phrase.
                result1 = "un milion"
            Else
                ' A millions count whose last digit is 2 is spelled in the feminine: 2000000 gives
                ' două milioane and 12000000 gives douăsprezece milioane. Passing 1 as num_before
                ' stops the singular scale word from being chosen.
                If (source_number Mod 100000000 = 2000000) Or (source_number Mod 10000000 = 2000000) Then
                    result1 = RO_Spell(CLng(source_number / 1000000), "F", 1000000, 1)
                Else
                    result1 = RO_Spell(CLng(source_number / 1000000), "M", 1000000, 1)
                End If
            End If

            ' Append remainder if any
            result1 = result1 & " " & RO_Spell(remainder, p_sex)
        ElseIf (source_number >= 1000000000) And (source_number <= 999999999999.0R) Then
            ' Billions follow the millions pattern in the masculine, and exactly one billion is a
            ' fixed phrase.
            remainder = source_number Mod 1000000000
            source_number = source_number - remainder

            ' Switching to Billions
            If source_number = 1000000000 Then
                ' Calling function recursively for 1 to 999 billions
                result1 = "un miliard"
            Else
                result1 = RO_Spell(CLng(source_number / 1000000000), "M", 1000000000, 1)
            End If

            ' Append remainder if any
            If (remainder > 0) Then result1 = result1 & " " & RO_Spell(remainder, p_sex)
        End If

        RO_Spell = result1

    End Function

    ''' <summary>
    ''' Fills the shared currencies list. Convert also calls ArabicLanguage, so Shared use without
    ''' an instance reaches the same state.
    ''' </summary>
    Sub New()
        ArabicLanguage()
    End Sub
End Class
