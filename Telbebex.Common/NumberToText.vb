' Turns a numeric amount into a written money phrase. Convert picks the wording from the country:
' it either builds Bulgarian text from resource word lists, or runs the shared Russian/English
' path. On that path, dig2word splits the amount into a whole part and rounded cents.
' Russian_num2str cuts the whole part into five three-digit groups, int2str3 spells each group
' from the static word arrays, and GetCurrencyInWord supplies currency noun forms chosen by a
' plural index. Convert writes the language into a shared field before any helper reads it, and
' int2str3 rewrites shared Russian entries for gender, so both carry over between calls.
Imports Telbebex.Common.CommonModule

Public Class NumberToText

    Private Enum Conv_Currency
        RUB = 1
        USD = 2
        EUR = 3
        BGN = 4
        KSH = 5
    End Enum

    ''' <summary>
    ''' Read by every word-lookup helper; for Bulgarian and None those helpers return empty strings,
    ''' since only Russian and English arrays exist in this class.
    ''' </summary>
    Private Enum Conv_Language
        Russian = 0
        English = 1
        None = 2
        Bulgarian = 3
    End Enum

    ''' <summary>
    ''' Passed to int2str3 to pick the Russian forms of one and two; it has no effect on English
    ''' output.
    ''' </summary>
    Private Enum TGender
        Male = 1
        Female = 2
        Nomale = 3
    End Enum

    Private Const MAX_DIGITS As Integer = 15
    ''' <summary>
    ''' Index n holds the word for n+1, so index 0 is one and index 18 is nineteen. int2str3
    ''' overwrites Russian entries 0 and 1 at run time to match gender.
    ''' </summary>
    Private Shared ruUnitsInWords As String() = New String(18) {"один", "два", "три", "четыре", "пять", "шесть", "семь", "восемь", "девять", "десять", "одиннадцать", "двенадцать", "тринадцать", _
       "четырнадцать", "пятнадцать", "шестнадцать", "семнадцать", "восемнадцать", "девятнадцать"}
    Private Shared enUnitsInWords As String() = New String(18) {"one", "two", "three", "four", "five", "six", "seven", "eight", "nine", "ten", "eleven", "twelve", "thirteen", _
       "fourteen", "fifteen", "sixteen", "seventeen", "eighteen", "nineteen"}
    ''' <summary>
    ''' Index 0 is twenty, so int2str3 subtracts 2 from the tens digit.
    ''' </summary>
    Private Shared ruTensInWords As String() = New String(7) {"двадцать", "тридцать", "сорок", "пятьдесят", "шестьдесят", "семьдесят", "восемьдесят", "девяносто"}
    Private Shared enTensInWords As String() = New String(7) {"twenty", "thirty", "forty", "fifty", "sixty", "seventy", "eighty", "ninety"}
    ''' <summary>
    ''' Index n holds n+1 hundreds; int2str3 subtracts 1 from the leading digit.
    ''' </summary>
    Private Shared ruHundrInWords As String() = New String(8) {"сто", "двести", "триста", "четыреста", "пятьсот", "шестьсот", "семьсот", "восемьсот", "девятьсот"}
    Private Shared enHundrInWords As String() = New String(8) {"one hundred", "two hundred", "three hundred", "four hundred", "five hundred", "six hundred", "seven hundred", "eight hundred", "nine hundred"}
    ''' <summary>
    ''' Fixed slots: 0 minus word, 1 zero, 2 thousand, 3 million, 4 billion, 5 trillion.
    ''' Russian_num2str appends the Russian case endings to slots 2 to 5 itself.
    ''' </summary>
    Private Shared ruGreateUnitsInWords As String() = New String(5) {"минус", "нуль", "тысяч", "миллион", "миллиард", "триллион"}
    Private Shared enGreateUnitsInWords As String() = New String(5) {"minus", "zero", "thousand", "million", "billion", "trillion"}
    ''' <summary>
    ''' When True and there are no cents, dig2word appends the fourth cents entry instead of "00"
    ''' and the plural cents noun.
    ''' </summary>
    Private Shared m_CutOffZero As Boolean = True
    ''' <summary>
    ''' When True, dig2word spells the cents in words instead of writing them as digits.
    ''' </summary>
    Private Shared m_OddMoneyInWords As Boolean = False
    ''' <summary>
    ''' Convert overwrites this on every call before any helper reads it.
    ''' </summary>
    Private Shared m_Language As Conv_Language = Conv_Language.English

    Private Shared m_Currency As Conv_Currency = Conv_Currency.EUR

    ''' <summary>
    ''' Instance property over a Shared field, so setting it on any instance changes what the Shared
    ''' Convert returns for all callers; OddMoneyInWords works the same way.
    ''' </summary>
    Public Property CutOffZero() As Boolean
        Get
            Return m_CutOffZero
        End Get
        Set(ByVal Value As Boolean)
            m_CutOffZero = Value
        End Set
    End Property

    Public Property OddMoneyInWords() As Boolean
        Get
            Return m_OddMoneyInWords
        End Get
        Set(ByVal Value As Boolean)
            m_OddMoneyInWords = Value
        End Set
    End Property

    ''' <summary>
    ''' Convertion of number to Text 
    ''' </summary>
    ''' <param name="value">Number which need to be convert</param>
    ''' <returns>String value</returns>
    Public Shared Function Convert(ByVal value As Double, ByVal lang As TLanguage, ByVal country As TCountry) As String
        ' Only the country decides the path. Bulgaria uses the resource-driven routine, Russia
        ' gives Russian text in roubles, and any country without its own case gets English text
        ' with euro names.
        Dim strFromNumberToText As String = String.Empty
        Select Case country
            Case TCountry.Bulgaria
                m_Language = Conv_Language.Bulgarian

                strFromNumberToText = NumberToTextBG(value)
            Case TCountry.Russia
                ' Assigned before the call because dig2word and the word helpers read m_Language
                ' rather than taking the language as a parameter.
                m_Language = Conv_Language.Russian

                strFromNumberToText = dig2word(value, Conv_Currency.RUB)
            ' Kenya gives English wording with Kenyan shilling names.
            Case TCountry.Kenya
                m_Language = Conv_Language.English

                strFromNumberToText = dig2word(value, Conv_Currency.KSH)
            Case Else
                m_Language = Conv_Language.English

                strFromNumberToText = dig2word(value, Conv_Currency.EUR)
        End Select


        Return strFromNumberToText

    End Function


    ''' <summary>
    ''' An index outside 0 to 18 throws here; int2str3 relies on that when a group's last two digits
    ''' are 00.
    ''' </summary>
    Private Shared Function UnitsInWords(ByVal language As Conv_Language, ByVal index As Integer) As String
        Select Case language
            Case Conv_Language.Russian
                Return ruUnitsInWords(index)
            Case Conv_Language.English
                Return enUnitsInWords(index)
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
            Case Else
                Return ""
        End Select
    End Function

    'Common method
    Private Shared Function GetCurrencyInWord(ByVal currency As Conv_Currency, ByVal language As Conv_Language, ByVal cents As Boolean) As String
        'cents true if conversion of cents

        Dim enRoubleNameSingular As String = "rouble"
        Dim enRoubleNamePlural As String = "roubles"

        Dim enKopeckNameSingular As String = "kopeck"
        Dim enKopeckNamePlural As String = "kopecks"

        Dim ruRoubleNameAcc As String = "рубль"
        Dim ruRoubleNameGen1 As String = "рубля"
        Dim ruRoubleNameGen2 As String = "рублей"

        Dim ruKopeckNameAcc As String = "копейка"
        Dim ruKopeckNameGen1 As String = "копейки"
        Dim ruKopeckNameGen2 As String = "копеек"

        'Euro
        Dim ruEuroNameAcc As String = "евро"
        Dim ruEuroNameGen1 As String = "евро"
        Dim ruEuroNameGen2 As String = "евро"

        Dim ruCentNameAcc As String = "цент"
        Dim ruCentNameGen1 As String = "цента"
        Dim ruCentNameGen2 As String = "центов"

        Dim enEuroNameSingular As String = "euro"
        Dim enEuroNamePlural As String = "euros"

        'Kenia
        Dim ruKeniaNameAcc As String = "кенийский шиллинг"
        Dim ruKeniaNameGen1 As String = "кенийских шиллингов"
        Dim ruKeniaNameGen2 As String = "кенийских шиллингов"

        Dim enKeniaNameSingular As String = "kenyan shilling"
        Dim enKeniaNamePlural As String = "kenyan shillings"

        ' Returns comma-separated noun forms in the order used by dig2word's plural index: form 1
        ' for counts ending in 1, form 2 for 2 to 4, form 3 for the rest. English lists repeat the
        ' plural in slots 2 and 3. Cents lists add a fourth entry, used when there are no cents
        ' and CutOffZero is set. An unmatched currency returns an empty string.
        Select Case currency

            Case Conv_Currency.RUB  'Rouble
                If cents = False Then
                    If language = Conv_Language.Russian Then
                        Return ruRoubleNameAcc + "," + ruRoubleNameGen1 + "," + ruRoubleNameGen2
                    Else
                        Return enRoubleNameSingular + "," + enRoubleNamePlural + "," + enRoubleNamePlural
                    End If
                Else
                    If language = Conv_Language.Russian Then
                        Return ruKopeckNameAcc + "," + ruKopeckNameGen1 + "," + ruKopeckNameGen2 + "," + "ровно"
                    Else
                        Return enKopeckNameSingular + "," + enKopeckNamePlural + "," + enKopeckNamePlural + "," + "only"
                    End If
                End If

            Case Conv_Currency.USD 'Dollar
                If cents = False Then
                    If language = Conv_Language.Russian Then
                        Return "доллар" + "," + "доллара" + "," + "долларов"
                    Else
                        Return "dollar" + "," + "dollars" + "," + "dollars"
                    End If
                Else
                    If language = Conv_Language.Russian Then
                        Return "цент" + "," + "цента" + "," + "центов" + "," + "ровно"
                    Else
                        Return "cent" + "," + "cents" + "," + "cents" + "," + "only"
                    End If
                End If

            Case Conv_Currency.EUR 'Euro
                If cents = False Then
                    If language = Conv_Language.Russian Then
                        Return ruEuroNameAcc + "," + ruEuroNameGen1 + "," + ruEuroNameGen2
                    Else
                        Return enEuroNameSingular + "," + enEuroNamePlural + "," + enEuroNamePlural
                    End If
                Else
                    If language = Conv_Language.Russian Then
                        Return ruCentNameAcc + "," + ruCentNameGen1 + "," + ruCentNameGen2 + "," + "ровно"
                    Else
                        Return "cent" + "," + "cents" + "," + "cents" + "," + "only"
                    End If
                End If

            Case Conv_Currency.KSH 'Kenyan shilling - KES
                If cents = False Then
                    If language = Conv_Language.Russian Then
                        Return ruKeniaNameAcc + "," + ruKeniaNameGen1 + "," + ruKeniaNameGen2
                    Else
                        Return enKeniaNameSingular + "," + enKeniaNamePlural + "," + enKeniaNamePlural
                    End If
                Else
                    If language = Conv_Language.Russian Then
                        Return ruCentNameAcc + "," + ruCentNameGen1 + "," + ruCentNameGen2 + "," + "ровно"
                    Else
                        Return "cent" + "," + "cents" + "," + "cents" + "," + "only"
                    End If
                End If

            Case Else
                Return ""
        End Select
    End Function


    ''' <summary>
    ''' Builds the money phrase for the Russian and English paths: whole part in words, currency
    ''' noun, then cents as digits or words with the cents noun. Cents are taken from the absolute
    ''' value, so a sign can only show through the whole part.
    ''' </summary>
    Private Shared Function dig2word(ByVal ParamSumma As Double, ByVal currency As Conv_Currency) As String

        Dim Frac As Double = 0
        Dim i As Int32 = 0
        Dim fraction As Double
        Dim kopys As Double = 0
        Dim rub As Int32 = 0
        Dim gend As TGender = TGender.Male
        Dim add As Int32 = 0

        'PARSE OUT THE NAMES FOR THE CURRENCY FOR THE ROUBLES AND THE KOPEKS
        Dim numer() As String = Split(GetCurrencyInWord(currency, m_Language, False), ",")
        Dim numerKop() As String = Split(GetCurrencyInWord(currency, m_Language, True), ",")

        'CONVERT num TO A NUMBER
        Frac = ParamSumma

        ' Fix truncates toward zero, so -3.7 gives -3, and the 0.7 is handled as cents below.
        rub = Fix(Frac)

        'extract kopek
        fraction = Math.Abs(Frac) - Int(Math.Abs(Frac))

        'convert kopek to int
        kopys = fraction * 100 - CInt(fraction * 100)
        ' CInt rounds to nearest with ties to even, so the difference lies between -0.5 and 0.5.
        ' It reaches 0.5 only for an exact half that CInt rounded down, and adding 1 then rounds
        ' that tie up. Example: a fraction of 0.125 gives 12.5, CInt gives 12, the difference is
        ' 0.5, so i becomes 13.
        kopys = CInt(IIf(kopys < 0.5, 0, 1))
        i = CInt(fraction * 100) + kopys

        ' Rounding can reach 100 cents: 4.999 gives 99.9, rounded to 100. The excess is carried
        ' into the whole part, away from zero, so the result reads 5 (or minus 5) with no cents.
        If i >= 100 Then
            rub = rub + Math.Sign(Frac)
            i = i - 100
        End If

        Dim amountText As String = ""

        ' Called with the signed whole part and male gender. The minus word and the capital first
        ' letter therefore come from Russian_num2str.
        amountText = Russian_num2str(rub, gend)

        ' Picks plural index 1, 2 or 3. English takes the plural above 1, and also at 0 through
        ' the digit rule. Russian follows the ending rule: 21 gives 1, 22 gives 2, 12 and 25 give
        ' 3.
        If ((m_Language = Conv_Language.English) And (Math.Abs(rub) > 1)) Then
            add = 3
        Else
            add = ExtractLastDigit(Math.Abs(rub))
            add = CInt(IIf(add = 1, add, IIf(add > 1 And add < 5, 2, 3)))
        End If
        ' Russian_num2str leaves a trailing space when its units group is zero, so 1000 would
        ' produce "One thousand  euros". Replace collapses that to a single space.
        amountText = (amountText & " " & numer(add - 1)).Replace("  ", " ")


        'ADD KOPEK IN THE TEXT
        If i > 0 Then
            ' The same ending rule is applied to the cent count i (1 to 99), and English forces
            ' the plural for any count above 1.
            add = ExtractLastDigit(i)
            add = CInt(IIf(add = 1, add, IIf(add > 1 And add < 5, 2, 3)))
            If ((m_Language = Conv_Language.English) And (i > 1)) Then add = 3
            If m_OddMoneyInWords Then
                ' Rouble cents use the feminine forms and other currencies the male ones. LCase
                ' undoes the capital letter that Russian_num2str puts at the start.
                amountText = amountText & " " & LCase(Russian_num2str(i, IIf((currency = Conv_Currency.RUB), TGender.Female, TGender.Male))) & " " & numerKop(add - 1)
            Else
                amountText = amountText & " " & Trim(CStr(i)) & " " & numerKop(add - 1)
            End If
        Else
            ' With zero cents in English euros, 5 reads "Five euros only" when CutOffZero is set,
            ' otherwise "Five euros 00 cents".
            If m_CutOffZero Then
                add = 4
                amountText = amountText & " " & numerKop(add - 1)
            Else
                add = 3
                amountText = amountText & " 00 " & numerKop(add - 1)
            End If
        End If

        Return amountText

    End Function


    ''' <summary>
    ''' Spells a whole number of magnitude below 10^15 in the current language, from trillions down,
    ''' with the minus word for negatives and a capital first letter. Any fractional part is
    ''' dropped. Out-of-range values return an empty string.
    ''' </summary>
    Private Shared Function Russian_num2str(ByVal inNumber As Double, ByVal gender As TGender) As String

        Dim strNumber As String
        Dim val1 As Int32
        Dim val2 As Int32
        Dim val3 As Int32
        Dim val4 As Int32
        Dim val5 As Int32
        Dim Minus As String
        Dim strInt2 As String
        Dim strInt3 As String
        Dim strInt4 As String
        Dim strInt5 As String
        Dim strInt6 As String
        Dim strOut As String


        Const prec As Integer = 15

        If inNumber <= -10 ^ 15 Or inNumber >= (10 ^ 15) Then
            Russian_num2str = ""
            Exit Function
        End If

        Minus = ""
        strInt2 = ""
        strInt3 = ""
        strInt4 = ""
        strInt5 = ""
        strInt6 = ""
        strOut = ""

        ' The absolute integer part is turned into a string and zero-padded to 15 characters, so
        ' the five Mid calls always read trillions, billions, millions, thousands and units.
        ' Example: 2021 becomes "000000000002021", giving val2 = 2 and val1 = 21.
        strNumber = Math.Abs(Fix(inNumber))
        strNumber = New String("0", prec - Len(strNumber)) & strNumber

        'Parse the input number into variables with prec(ision) 3 digits
        val5 = Mid(strNumber, 1, 3)
        val4 = Mid(strNumber, 4, 3)
        val3 = Mid(strNumber, 7, 3)
        val2 = Mid(strNumber, 10, 3)
        val1 = Mid(strNumber, 13, 3)


        'CONVERT NEGATIVE VALS
        Minus = IIf(inNumber < 0, GreateUnitsInWords(m_Language, 0) & " ", "").ToString

        'Create the strings
        strInt2 = GreateUnitsInWords(m_Language, 1)
        ' The units slot defaults to the zero word and is replaced whenever the number is
        ' non-zero. For 1000 the units part is therefore empty rather than zero.
        If inNumber <> 0 Then strInt2 = int2str3(val1, gender)

        If val2 <> 0 Then
            ' Russian thousands take the feminine one and two. The ending follows the last digits:
            ' 1 or 21 adds "а", 2 to 4 adds "и", and 0 or 5 to 20 keep the bare word. For 2021,
            ' val2 = 2 gives the feminine two plus the thousands word with "и".
            strInt3 = int2str3(val2, TGender.Female) & " " & GreateUnitsInWords(m_Language, 2)
            If m_Language = Conv_Language.Russian Then
                Select Case ExtractLastDigit(val2)
                    Case 1
                        strInt3 = strInt3 & "а"
                    Case 2, 3, 4
                        strInt3 = strInt3 & "и"
                End Select
            End If
            strInt3 = strInt3 & " "
        End If
        If val3 <> 0 Then
            ' Millions, billions and trillions use male forms and a different ending set: none for
            ' 1, "а" for 2 to 4, "ов" otherwise. English adds no endings, so group words stay
            ' singular.
            strInt4 = int2str3(val3, TGender.Male) & " " & GreateUnitsInWords(m_Language, 3)
            If m_Language = Conv_Language.Russian Then
                Select Case ExtractLastDigit(val3)
                    Case 1
                        'Do not add any symbol to the string
                    Case 2, 3, 4
                        strInt4 = strInt4 & "а"
                    Case Else
                        strInt4 = strInt4 & "ов"
                End Select
            End If
            strInt4 = strInt4 & " "
        End If
        If val4 <> 0 Then
            strInt5 = int2str3(val4, TGender.Male) & " " & GreateUnitsInWords(m_Language, 4)
            If m_Language = Conv_Language.Russian Then
                Select Case ExtractLastDigit(val4)
                    Case 1
                        'Do not add any symbol to the string
                    Case 2, 3, 4
                        strInt5 = strInt5 & "а"
                    Case Else
                        strInt5 = strInt5 & "ов"
                End Select
            End If
            strInt5 = strInt5 & " "
        End If
        If val5 <> 0 Then
            strInt6 = int2str3(val5, TGender.Male) & " " & GreateUnitsInWords(m_Language, 5)
            If m_Language = Conv_Language.Russian Then
                Select Case ExtractLastDigit(val5)
                    Case 1
                        'Do not add any symbol to the string
                    Case 2, 3, 4
                        strInt6 = strInt6 & "а"
                    Case Else
                        strInt6 = strInt6 & "ов"
                End Select
            End If
            strInt6 = strInt6 & " "
        End If

        'Compile the result
        strOut = Minus & strInt6 & strInt5 & strInt4 & strInt3 & strInt2

        'Uppercase the first letter
        strOut = UCase(Left(strOut, 1)) & Mid(strOut, 2)


        Return strOut


    End Function 'num2str


    ''' <summary>
    ''' Spells one group of 0 to 999 from its decimal string. The first digit picks the hundreds
    ''' word when the value exceeds 99. Last two digits below 20 pick a units word; otherwise a tens
    ''' word is used, plus a units word if the last digit is non-zero. Zero returns an empty string,
    ''' so empty groups add nothing.
    ''' </summary>
    Private Shared Function int2str3(ByVal inNumber As Long, ByVal gender As TGender) As String

        Dim outVal As String
        Dim srcVal As String
        Dim grVal As String

        If (inNumber = 0) Then
            int2str3 = ""
            Return int2str3
        End If

        ' The gender forms are written into the shared Russian array and stay there, so later
        ' Russian lookups of one and two use whatever gender the most recent call set.
        If m_Language = Conv_Language.Russian Then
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
        End If

        srcVal = inNumber

        grVal = IIf(inNumber > 99, HundrInWords(m_Language, CInt(Left(srcVal, 1)) - 1) & " ", "").ToString

        ' For an exact hundreds value such as 500, the last two digits are 00, the index becomes
        ' -1 and the lookup throws. On Error Resume Next skips that assignment, so outVal stays
        ' empty and only the hundreds word with its trailing space is returned.
        If CLng(Right(srcVal, 2)) < 20 Then
            On Error Resume Next
            outVal = ""
            outVal = UnitsInWords(m_Language, CInt(Right(srcVal, 2)) - 1)
            On Error GoTo 0
        Else
            ' Example 47: tens digit 4 gives index 2 (forty), units digit 7 gives index 6 (seven),
            ' and the two are joined with a space.
            outVal = TensInWords(m_Language, CInt(Left(Right(srcVal, 2), 1)) - 2)

            If CLng(Right(srcVal, 1)) > 0 Then
                outVal = outVal & " " & UnitsInWords(m_Language, CInt(Right(srcVal, 1)) - 1)
            End If
        End If

        Return grVal & outVal

    End Function


    ''' <summary>
    ''' Returns the last two digits when they are 20 or less, otherwise only the last digit, so 11
    ''' to 19 stay distinct for the Russian plural rule. 113 gives 13, 121 gives 1, and 1000 gives
    ''' 0.
    ''' </summary>
    Private Shared Function ExtractLastDigit(ByVal number As Int32) As Int32
        Dim tmpval As Integer = CInt(Right(Trim(CStr(number)), 2))
        Return IIf(tmpval > 20, tmpval Mod 10, tmpval)
    End Function

#Region "Bulgarian num2str"
    ''' <summary>
    ''' Builds Bulgarian money text from comma-separated word lists in the Common resource set. It
    ''' then appends the currency name, plus the conjunction, cent digits and cents name when there
    ''' are cents. Negative amounts and integer parts longer than 15 digits raise ArgumentException.
    ''' </summary>
    Private Shared Function NumberToTextBG(ByVal Number As Double) As String
        Dim Ones() As String = New String(9) {}
        Dim OnesCount() As String = New String(2) {}
        Dim OnesCountFem() As String = New String(2) {}
        Dim Teens() As String = New String(9) {}
        Dim Tens() As String = New String(7) {}
        Dim Hundrets() As String = New String(9) {}
        Dim Thousands() As String = New String(6) {}
        Dim ThousandsCount() As String = New String(6) {}

        Dim ThousandAdded As Boolean

        Dim ThousandsPositions As Byte()
        ThousandsPositions = New Byte(6) {30, 40, 50, 60, 70, 80, 90}

        Dim L0 As String = ""
        Dim StringOfAnd As String = ""
        Dim CurrencyCents As String = ""
        Dim Currency As String = ""

        Dim L1 As String
        Dim resourceText As String

        Dim AddAnd As Boolean


        ' Each list is read by key from the resources of the assembly holding CommonModule. The
        ' count passed to Split caps each array's size, so extra commas stay inside the last
        ' element.
        Dim rm As System.Resources.ResourceManager = New System.Resources.ResourceManager("Common", GetType(CommonModule).Assembly)

        '	// THESE ARE THE ARRAYS FOR THE FUNCTIONS
        For i As Int32 = 0 To 9
            Select Case i
                Case 0
                    resourceText = rm.GetString("IDS_Ones")
                    Ones = resourceText.Split(New Char() {","c}, 10)
                Case 1
                    resourceText = rm.GetString("IDS_OnesCount")
                    OnesCount = resourceText.Split(New Char() {","c}, 3)
                Case 2
                    resourceText = rm.GetString("IDS_OnesCountFem")
                    OnesCountFem = resourceText.Split(New Char() {","c}, 3)
                Case 4
                    resourceText = rm.GetString("IDS_Teens")
                    Teens = resourceText.Split(New Char() {","c}, 10)
                Case 5
                    resourceText = rm.GetString("IDS_Tens")
                    Tens = resourceText.Split(New Char() {","c}, 9)
                Case 6
                    resourceText = rm.GetString("IDS_Hundrets")
                    Hundrets = resourceText.Split(New Char() {","c}, 10)
                Case 7
                    resourceText = rm.GetString("IDS_Thousands")
                    Thousands = resourceText.Split(New Char() {","c}, 7)
                Case 8
                    resourceText = rm.GetString("IDS_ThousandsCount")
                    ThousandsCount = resourceText.Split(New Char() {","c}, 7)
                Case 9
                    Currency = rm.GetString("IDS_Currency")
                    CurrencyCents = rm.GetString("IDS_CurrencyCents")
                    StringOfAnd = rm.GetString("IDS_AndString")
            End Select
        Next i
        If Number < 0 Then
            Throw New ArgumentException
        End If
        'DECIMAL PART OF VALUE
        Dim valueCents As Byte = System.Convert.ToByte(Format(Decimal.ToDouble(System.Convert.ToDecimal(Number) - Decimal.Floor(System.Convert.ToDecimal(Number))) * 100, "00"))
        'INTEGER PART OF VALUE
        Dim Position As Double = Decimal.ToDouble(Decimal.Truncate(System.Convert.ToDecimal(Number)))
        ' Cents come from Decimal arithmetic and are formatted with "00", which rounds, so .999
        ' becomes 99.9 and then 100. That overflow is moved into the integer part, so 7.999 reads
        ' as 8 with no cents.
        If valueCents = 100 Then valueCents = 0 : Position = Position + 1
        L1 = Position.ToString
        If L1.Length > MAX_DIGITS Then
            Throw New ArgumentException
        End If
        L1 = L1.PadLeft(MAX_DIGITS, "0")

        Dim ThousandsCountNumbers As Byte
        ' With the 15-character padding this always comes to 5 groups.
        If Len(L1) Mod 3 <> 0 Then
            ThousandsCountNumbers = CByte(Len(L1) \ 3 + 1)
        Else
            ThousandsCountNumbers = CByte(Len(L1) \ 3)
        End If
        Dim CurrentThousand As Integer
        Dim CurrentHundred As Byte
        Dim CurrentTens As Byte
        Dim CurrentOnes As Byte
        Dim CurrentTeens As Byte
        For ThousandLoop As Integer = 1 To ThousandsCountNumbers
            '// FIND THE CURRENT THOUSAND STRING BEING USED
            CurrentThousand = CType(L1.Substring(ThousandLoop * 3 - 3, 3), Integer)
            CurrentHundred = CType(CurrentThousand \ 100, Byte)
            CurrentTens = CType((CurrentThousand Mod 100) \ 10, Byte)
            CurrentOnes = CType(CurrentThousand Mod 10, Byte)
            CurrentTeens = CType(CurrentThousand Mod 100, Byte)
            AddAnd = True
            ' Equals 2 in the thousands group and 1 in the units group. Thousands and
            ' ThousandsCount are indexed by this value minus 1.
            Dim ThousandNumbersToProcess As Integer = 6 - ThousandLoop
            '// ADD IN THE WORD FOR "AND" IF THAT IS APPROPRIATE
            If ThousandNumbersToProcess = 1 And ThousandAdded = True And CurrentHundred > 0 And CurrentTeens = 0 Then
                L0 = L0 & " " & StringOfAnd
            End If
            '// ADD IN THE WORDS FOR THE NUMBER OF HUNDREDS
            L0 = L0 & Hundrets(CurrentHundred)
            '// TENS ARE GREATER THAN ONE
            If ((CurrentTeens >= 1 And CurrentTeens <= 20) Or (Array.IndexOf(Of Byte)(ThousandsPositions, CurrentTeens) <> -1)) And ((CurrentHundred <> 0) Or (ThousandAdded = True)) Then
                L0 = L0 & " " & StringOfAnd
            End If
            '// TENS GREATER THAN ONE
            If CurrentTens > 1 Then
                L0 = L0 & Tens(CurrentTens - 1)
                If CurrentOnes > 0 Then
                    L0 = L0 & " " & StringOfAnd
                End If
            Else
                '// AT THE TEENS VALUES (1 SPACE VALUES)
                If CurrentTens = 1 Then
                    AddAnd = False
                    L0 = L0 & Teens(CurrentTeens - 10)
                End If
            End If
            '// ADD IN THE WORDS FOR THE NUMBER OF ONES
            If CurrentOnes >= 3 And CurrentOnes <= 9 And AddAnd = True Then
                L0 = L0 & Ones(CurrentOnes)
            End If
            '// ONE THROUGH NINE - SPECIAL HANDLING OF THE WORDS ONE AND TWO
            If CurrentOnes = 1 And AddAnd = True Then
                If (ThousandNumbersToProcess <> 2) Or (CurrentThousand > 1) Then
                    L0 = L0 & OnesCount(CurrentOnes)
                End If
            End If
            ' A 2 takes the OnesCount form in the thousands group and the OnesCountFem form in
            ' every other group.
            If CurrentOnes = 2 And AddAnd = True Then
                If ThousandNumbersToProcess = 2 Then
                    L0 = L0 & OnesCount(CurrentOnes)
                Else
                    L0 = L0 & OnesCountFem(CurrentOnes)
                End If
            End If
            '// ADD IN THE WORDS FOR THE CURRENT THOUSAND
            If ThousandNumbersToProcess > 1 And CurrentThousand > 0 Then
                ThousandAdded = True
                If CurrentThousand > 1 Then
                    L0 = L0 & ThousandsCount(ThousandNumbersToProcess - 1)
                Else
                    L0 = L0 & Thousands(ThousandNumbersToProcess - 1)
                End If
            End If
        Next ThousandLoop
        L0 = L0.Trim()


        '// ADD THAT THE NUMBER IS EQUAL TO ZERO
        If L0 = "" Then
            L0 = Ones(0).Trim()
        End If

        ' Replaces the OnesCount form of two with the OnesCountFem form wherever it directly
        ' precedes the thousands count word (ThousandsCount index 1).
        L0 = L0.Replace(OnesCount(2).Trim() + " " + ThousandsCount(1).Trim(), OnesCountFem(2).Trim() + " " + ThousandsCount(1).Trim())

        If valueCents > 0 Then
            ' The first letter is uppercased. Cents are always written as digits in this routine,
            ' joined by the conjunction.
            L0 = L0.Substring(0, 1).ToUpperInvariant() & L0.Substring(1) & " " & Currency & " " & StringOfAnd & " " & valueCents.ToString() & " " & CurrencyCents
        Else
            L0 = L0.Substring(0, 1).ToUpperInvariant() & L0.Substring(1) & " " & Currency
        End If

        ' Where the Ones form of two stands right before the currency name, it is replaced by the
        ' OnesCount form. This line handles the capitalised start of the text; the next handles
        ' other occurrences.
        L0 = L0.Replace(Ones(2).Trim().Substring(0, 1).ToUpperInvariant() & Ones(2).Trim().Substring(1) & " " & Currency, OnesCount(2).Trim().Substring(0, 1).ToUpperInvariant() & OnesCount(2).Trim().Substring(1) & " " & Currency)
        L0 = L0.Replace(Ones(2).Trim().Substring(0, 1) & Ones(2).Trim().Substring(1) & " " & Currency, OnesCount(2).Trim() & " " & Currency)


        Return L0
    End Function

#End Region

End Class
