' The conversion routines of Module2, called as the editor calls them, with the tables and
' switches they read set first.
Public Class Module2Tests
    <Fact>
    Public Sub Zhuyin_BecomesBrailleCells()
        ' The spaces after syllables are dropped; the toneless ㄇㄚ ends in ' and ㄅㄚˇ ends in `.
        Assert.Equal("o>`m>'", ZhuyinToBraille("ㄅㄚˇ ㄇㄚ "))
        Assert.Equal(")1 a:""", ZhuyinToBraille("ㄧㄚˊ ㄓˋ "))
        ' This variant drops the space that ZhuyinToBraille keeps between the two syllables.
        Assert.Equal(")1a:""", ZhuyinToBrailleUnspaced("ㄧㄚˊ ㄓˋ "))
        Assert.Equal(")1a:""", ConvertBopomofoToBraille("ㄧㄚˊㄓˋ"))
        ' This variant puts its space after the first cell, and ConvertPhoneticToBraille3 leaves
        ' out that first cell.
        Assert.Equal(") 1a""", ConvertPhoneticToBraille2("ㄧㄚˊㄓˋ"))
        Assert.Equal("1a:""", ConvertPhoneticToBraille3("ㄧㄚˊㄓˋ"))
        Assert.Equal("l`h:""j:1", ConvertPhoneticToBraille3("ㄎㄚˇㄗˋㄘˊ"))
    End Sub

    <Fact>
    Public Sub ConvertPhoneticToBraille2_WritesPunctuationAndSignsLikeItsSiblings()
        ' Roman numerals get a double comma and lower-case letters, as Math2brl gives for Ⅳ.
        Assert.Equal(",,iv,,ii", ConvertPhoneticToBraille2("ⅣⅡ"))
        ' The long dash gives the same pair that Math2brl gives for ──.
        Assert.Equal("o""1", ConvertPhoneticToBraille2("ㄅ──"))
        Assert.Equal("o- p", ConvertBopomofoToBraille("ㄅ。ㄆ"))
    End Sub

    <Fact>
    Public Sub ChineseText_GoesThroughTheCallersMaps()
        ' The map is one string in which each character is followed by its cells; the digit, not
        ' in it, passes through.
        ChineseToBrailleMap = "爸o>`媽m>'"
        Assert.Equal("o>`m>'1", ConvertPhoneticToBraille("爸媽1"))
        ' Pairs are character\zhuyin, each ended by '|', and the half-width % comes out
        ' full-width.
        ChineseToPhoneticMap = "爸\ㄅㄚˋ|媽\ㄇㄚ|"
        Assert.Equal("ㄅㄚˋㄇㄚ％", ApplyPhoneticSubstitutions("爸媽%"))
    End Sub

    <Fact>
    Public Sub Braille_ReadsBackAsZhuyinAndSpeech()
        ' A group ending in 'a' reads with the neutral tone ˙, and the space becomes a full-width
        ' space padded with spaces.
        Assert.Equal("ㄅㄚˇ 　ㄇㄚ˙ ", Brl2Phone("o>` m>a"))
        ' Each page entry is cells followed by zhuyin, and P_bpMax is set to the last filled
        ' index.
        BraillePages(1) = "m> ㄇㄚ" : BraillePages(2) = "m>'ㄇㄚ" : BraillePages(3) = "o>`ㄅㄚˇ" : P_bpMax = 3
        Assert.Equal("ㄅㄚˇ", BrailleToPhonetic("o>`"))
        ' 'm>' matches the entry whose cells are followed by a space, not the longer 'm>''.
        Assert.Equal("ㄇㄚ", BrailleToPhonetic("m>"))
        ' Cells found on no page give a single space.
        Assert.Equal(" ", BrailleToPhonetic("zz"))
        ' With False the last cell becomes a full-width ！; with True, on the next line, the same
        ' cell is spoken as 控驚嘆號.
        Assert.Equal("ㄅㄚˇ ㄇㄚ ！", Brl2SpeechMan("o>` m>' l", False))
        Assert.Equal("ㄇㄚ控驚嘆號 ", Brl2SpeechMan("m>' l", True))
        ' '{a' is found only once P_bpMax is raised to include page 4.
        BraillePages(4) = "{a ㄧㄠ˙" : P_bpMax = 4
        Assert.Equal("ㄧㄠ˙", Brl2SpeechMan("{a", False))
    End Sub

    <Fact>
    Public Sub Braille_NumbersPunctuationAndBrackets()
        ' '#' starts a number written as full-width digits after 數, '4' gives the point, and '-'
        ' gives 。.
        Assert.Equal("數１２. ３  　。", Brl2Phone("#ab4c -"))
        Assert.Equal("（ㄇㄚ　）？", Brl2Phone("{m> o"))
        Assert.Equal("ㄓ；ㄔ", Brl2Phone("a;b"))
        ' The spoken form uses half-width digits and 點 for the point.
        Assert.Equal("12點 3  ，", Brl2SpeechMan("#ab4c 2", False))
        ' The flag chooses between the symbol ； and its name 分號.
        Assert.Equal("；|分號 ", Brl2SpeechMan(";", False) & "|" & Brl2SpeechMan(";", True))
    End Sub

    <Fact>
    Public Sub Brl2Key_GivesTheEditorsKeys()
        ' Each cell group turns into key text ended by {ESC}, and the input's end adds one more
        ' {ESC}.
        Assert.Equal("183{ESC} a87{ESC}{ESC}", Brl2Key("o>` m>a"))
        ' Letters and the '#' number are each wrapped in a pair of {CAPSLOCK} keys.
        Assert.Equal("{CAPSLOCK}ab{CAPSLOCK} {CAPSLOCK}3{CAPSLOCK}{ESC}", Brl2Key("ab #c"))
    End Sub

    <Fact>
    Public Sub English_BecomesBraille()
        ' A comma comes before each capital, and the comma and period become 1 and 4; both
        ' converters agree here.
        Assert.Equal(",hello1 ,world4", EnglishToBraille("Hello, World."))
        Assert.Equal(",hello1 ,world4", Eng2Brl_old("Hello, World."))
        ' A digit right after a letter gets no '#', while the standalone 2 does.
        Assert.Equal(",a1 b .k #2", ToBrailleCode("A1 b=2"))
        Assert.Equal(",hi ,bob", MarkCapitalsWithComma("Hi Bob"))
        ' The first two words go to SavedObject1 and SavedObject2, lower-cased with capital signs,
        ' and the rest go to SavedString.
        SetAbcParts("Ann Bob Cy Dee")
        Assert.Equal({",ann", ",bob", ",cy ,dee"}, {SavedObject1, SavedObject2, SavedString})
        Assert.True(ISabc("q"))
        Assert.False(ISabc("1"))
    End Sub

    <Fact>
    Public Sub English_CapitalAndNumberSigns()
        ' A word in all capitals gets a double capital sign.
        Assert.Equal(",,abc def", EnglishToBraille("ABC def"))
        Assert.Equal(",,abc def", Eng2Brl_old("ABC Def"))
        ' ToBrailleCode gives each capital its own comma and keeps digits after '#'.
        Assert.Equal(",a,b #12 #34", ToBrailleCode("AB 12 34"))
        P_模式 = 0
        Assert.Equal(",i said 7ab7 3_45", EnglishToBraille("I said (ab) 3.5"))
        SetAbcParts("One Two")
        ' With only two words, SavedString holds a single space.
        Assert.Equal({",one", ",two", " "}, {SavedObject1, SavedObject2, SavedString})
    End Sub

    <Fact>
    Public Sub PageNumberLine_FillsToTheNumber()
        LineLength = 10
        ' At LineLength 10 the line is 25 dashes, a space and #ab.
        Assert.Equal(New String("-"c, 25) & " #ab", Eng2Brl_old("/p.12"))
        Assert.Equal(New String("-"c, 25) & " #ab", EnglishToBraille("/p.12"))
        ' A page range fills with double quotes and writes both numbers.
        Assert.Equal(New String(""""c, 21) & " #ab #ac", Eng2Brl_old("/p.12--13"))
        LineLength = 40
        ' At 40 the line starts with a space and has 34 dashes, 39 characters in all.
        Assert.Equal(" " & New String("-"c, 34) & " #ab", Eng2Brl_old("/p.12"))
    End Sub

    <Fact>
    Public Sub Math_BecomesBraille()
        P_MathS = ""
        Assert.Equal("#1+2 .k #3", Math2brl("1+2=3"))
        Assert.Equal("x~2 .k #1", Math2Brl_x0425("x^2=1"))
        Assert.Equal("#12+(3)", Key2Math("12+(3)"))
        Assert.Equal("#1 .k #2", Key2Math1("1=2"))
        Assert.Equal("#ab #c", ConvertNumeralsToBraille("12 3"))
        Assert.Equal("#ab", ConvertFullWidthNumerals("１２"))
        ' Math2Ss gives one x for each of the three characters here.
        Assert.Equal("xxx", Math2Ss("??1"))
    End Sub

    <Fact>
    Public Sub Math2brl_SignsNumbersAndTime()
        ' P_time 0 reads 10:30 as two numbers with a separator between them; 1 writes it as one
        ' joined time.
        P_MathS = "" : P_time = 0
        Assert.Equal("#12+3 -#4", Math2brl("12+3 -4"))
        ' Full-width digits give the same cells as half-width ones.
        Assert.Equal("#12", Math2brl("１２"))
        Assert.Equal(",y+,x", Math2brl("Y+X"))
        Assert.Equal(",,iv", Math2brl("Ⅳ"))
        Assert.Equal("a $33o b|a ${33 b", Math2brl("a→b") & "|" & Math2brl("a←b"))
        Assert.Equal("a""1b", Math2brl("a──b"))
        ' '@' squares the term before it, and before '=' the closing quote is left out.
        Assert.Equal("x~2""y|x~2 .k y", Math2brl("x@y") & "|" & Math2brl("x@=y"))
        Assert.Equal("#10 ""1 #30", Math2brl("10:30"))
        P_time = 1
        Assert.Equal("#10_3#30", Math2brl("10:30"))
        P_time = 0
    End Sub

    <Fact>
    Public Sub Key2Math_CapitalsAndSquaredLikeItsSiblings()
        ' Key2Math keeps the letter after the capital sign upper-case, where Math2brl lowers it.
        Assert.Equal(",Y+,X", Key2Math("Y+X"))
        ' The square closes with the full-width quote U+FF02 instead of the ASCII one.
        Assert.Equal("x~2" & ChrW(&HFF02) & " .k #1", Key2Math("x@=1"))
        Assert.Equal("x~2" & ChrW(&HFF02) & """y", Key2Math("x@y"))
        Assert.Equal("(1);2", Key2Math1("(1)2"))
    End Sub

    <Fact>
    Public Sub Math2Brl_x0425_MarksNestedFractionsAndRoots()
        ' Lines ended by carriage returns map 子, 母, 根 and 束 to the fraction and root marks.
        P_MathS = "子?" & vbCr & "母#" & vbCr & "根>" & vbCr & "束}" & vbCr
        ' The inner fraction gets plain marks, and the outer one gets comma-prefixed opener,
        ' divider and closer.
        Assert.Equal(",??1/2#,/3,#", Math2Brl_x0425("子子1/2母/3母"))
        ' For nested roots the inner opener and closer carry a leading period.
        Assert.Equal(">.>2.}x}", Math2Brl_x0425("根根2束x束"))
        ' Mixed-number underscores appear, and only the leading 1 gets '#'.
        Assert.Equal("#1_?1/2_#+?3/4#", Math2Brl_x0425("1子1/2母+子3/4母"))
        Assert.Equal(" .k ?x/1#", Math2Brl_x0425("=x_1"))
    End Sub
End Class
