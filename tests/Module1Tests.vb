Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The conversion routines of Module1, called as the editor calls them, with the tables and
' switches they read set first.
Public Class Module1Tests
    <Fact>
    Public Sub BrailleMath_BecomesLatex()
        ' P_Brl2Latex and P_NOlatex are shared module fields that every call below reads, so they
        ' are emptied first and only the built-in rules apply; the assembly attribute turns off
        ' parallel runs so no other test can change them mid-assert.
        P_Brl2Latex = "" : P_NOlatex = ""
        ' brl2latexIQ wraps the fraction in \( \) with one space on each side, while brl2latex on
        ' the next line leaves only a trailing space.
        Assert.Equal(" \(\frac{1}{2}\) ", brl2latexIQ("?1/2#"))
        ' The braille ' .k ' comes out as ' = ' and the '#' before 4 is dropped, so "x~2"" .k #4"
        ' gives x^{2} = 4.
        Assert.Equal("\(x^{2} = 4\) ", brl2latex("x~2"" .k #4"))
        ' NO_latex drops the empty \(\) and the braces of the single exponent.
        Assert.Equal("x^2", NO_latex("\(\)x^{2}"))
        ' Each line ending in a line feed becomes one row of the cases block, and rows are joined
        ' by \\ with none after the last.
        Assert.Equal("\(\begin{cases}a\\b\end{cases}\)", brl2latex1("a" & vbLf & "b" & vbLf))
        ' Input that holds braille fraction marks gets a leading backslash, and plain letters pass
        ' as they are; the pipe only joins two results into one assertion.
        Assert.Equal("\?1/2#\|ab", Auto_CH_latex("?1/2#") & "|" & Auto_CH_latex("ab"))
        ' An equation is wrapped in \( \), but an expression without '=' is only padded; both keep
        ' two trailing spaces.
        Assert.Equal(" \( x=1  \) | x+1  ", math2latexIQ("x=1") & "|" & math2latexIQ("x+1"))
    End Sub

    <Fact>
    Public Sub BrailleMath_TablesCapitalsFractionsAndRoots()
        ' The table line, ended by a line feed, pairs '$t' with '\△', and the result shows it as
        ' \triangle followed by the plain letters.
        P_Brl2Latex = "$t \△" & vbLf : P_NOlatex = ""
        Assert.Equal("\(\triangle abc\) ", brl2latex("$t abc"))
        P_Brl2Latex = ""
        ' A comma before each fraction mark selects \cfrac, '>' up to '}' gives \sqrt{}, and '<3>'
        ' up to '}' gives a root with index 3.
        Assert.Equal("\(\cfrac{1}{2} \sqrt{2} \sqrt[3]{8}\) ", brl2latex(",?1,/2,# >2} <3>8}"))
        ' ',a' becomes capital A, and with no '=' the result stays outside \( \).
        Assert.Equal(" A+b  ", brl2latexIQ(",a+b"))
        ' A P_NOlatex line names x, so NO_latex strips the delimiters around x but keeps them
        ' around y, while brl2latexIQ still wraps x = 1.
        P_NOlatex = "x" & vbLf
        Assert.Equal(" \(x = 1\) |x \(y\)", brl2latexIQ("x .k #1") & "|" & NO_latex("\(x\) \(y\)"))
        P_NOlatex = ""
    End Sub

    <Fact>
    Public Sub AsciiMath_BecomesLatex()
        ' P_MathAscii holds one pair for pi, which appears as \pi in the second P_Asci2Latex
        ' result.
        P_MathAscii = "pi\\pi" & vbLf
        ' P_mathspace puts spaces around '=', a space after commas, and writes ≠ as /=.
        Assert.Equal("a = b, c /= d", P_mathspace("a=b,c≠d"))
        ' '//' makes a fraction of the numbers on each side, and '>>' a square root of what
        ' follows.
        Assert.Equal(" \(\frac{3}{4} + \sqrt{2}\) ", P_Asci2Latex("3//4 + >>2"))
        ' '==' overlines the next token, and '^^' raises the next token in braces.
        Assert.Equal(" \(2\pi \overline{AB} x^{2}\) ", P_Asci2Latex("2pi ==AB x^^2"))
        P_MathAscii = ""
    End Sub

    <Fact>
    Public Sub Latex_BecomesBrailleMath()
        ' The table pairs x with \alpha, and P_Latex2brl turns \alpha into x, so it reads the pair
        ' from right to left.
        P_latexBrl = "x\\alpha" & vbLf
        ' The output mirrors brl2latex: \frac{1}{2} gives ?1/2#, '=' gives ' .k ', and x^{2} gives
        ' x~2 followed by a double quote.
        Assert.Equal("?1/2# .k x~2""", P_Latex2brl("\frac{1}{2}=x^{2}"))
        Assert.Equal("x+1", P_Latex2brl("\alpha+1"))
        P_latexBrl = ""
        ' A digit right before a fraction makes a mixed number, with the fraction set off by
        ' underscores on both sides.
        Assert.Equal("3_?1/2_#", P_Latex2brl("3\frac{1}{2}"))
        Assert.Equal(">2}", P_Latex2brl("\sqrt{2}"))
    End Sub

    <Fact>
    Public Sub Latex_UnclosedOpenersAndOtherFractionsAreLeftAsTheyAre()
        P_latexBrl = ""
        ' \left[ becomes `( and each number gets '#', but \begin{array} without its \end is copied
        ' as it stands.
        Assert.Equal("`(\begin{array}{cc} #1\\ #2", P_Latex2brl("\left[\begin{array}{cc} 1 \\ 2"))
        ' An \overline whose brace never closes is returned unchanged.
        Assert.Equal("\overline{AB", P_Latex2brl("\overline{AB"))
        ' Only \frac is converted, so \cfrac passes through, though brl2latex produces it.
        Assert.Equal("\cfrac{1}{2}", P_Latex2brl("\cfrac{1}{2}"))
    End Sub

    <Fact>
    Public Sub Latex_BracesAndBraceBlocksKeepTheirCells()
        P_latexBrl = ""
        ' \left\{ and \right\} become .( and .) around the list, and its commas are kept.
        Assert.Equal(".(1,2.)", P_Latex2brl("\left\{1,2\right\}"))
        ' Each array row goes on its own line behind .,( and the \\ separators are dropped; no
        ' line feed follows the last row.
        Assert.Equal(".,(x .k #1" & vbLf & ".,(y .k #2" & vbLf & ".,(z .k #3",
                     P_Latex2brl("\left\{\begin{array}{c} x=1 \\ y=2 \\ z=3 \end{array}\right."))
        ' cases rows get the same prefix, and the last row keeps the space that stood before \end.
        Assert.Equal(".,(x" & vbLf & ".,(y ", P_Latex2brl("\begin{cases} x \\ y \end{cases}"))
    End Sub

    <Fact>
    Public Sub BrailleAscii_AndUnicodeBraille_RoundTripAllCells()
        ' The form is shown so its private BRL field, read through reflection, holds its cell
        ' string; the form is closed before the conversion is checked.
        Dim cai As New Form_CAI
        cai.Show()
        Dim brl = CStr(GetType(Form_CAI).GetField("BRL", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(cai))
        cai.Close()
        ' The blank cell U+2800 comes first, then masks 1 to 63, U+2801 to U+283F, in mask order.
        Dim cells = ChrW(&H2800) & String.Concat(Enumerable.Range(1, 63).Select(Function(mask) ChrW(&H2800 + mask)))
        ' The blank cell maps to a space, so BRL is compared with a space in front.
        Assert.Equal(" " & brl, P_UNICODE2ASC(cells))
        Assert.Equal(cells, P_ASC2UNICODE(" " & brl))
    End Sub

    <Fact>
    Public Sub Text_Reflows()
        ' Broken lines are joined with a space, a line that starts with spaces stays a new line,
        ' and CJK characters join with no space.
        Assert.Equal("ab cd" & vbLf & "  ef中文", DOStoWin1("ab" & vbLf & "cd" & vbLf & "  ef" & vbLf & "中" & vbLf & "文"))
        ' Runs of spaces shrink to one, and an empty line ends the paragraph; the next paragraph
        ' starts with one space.
        Assert.Equal("ab cd ef" & vbLf & vbLf & " gh" & vbLf, DOStoWin2("ab   cd" & vbLf & " ef" & vbLf & vbLf & "gh" & vbLf))
        ' After a line ending in a period, each following line starts on its own line, indented by
        ' two spaces.
        Assert.Equal("x." & vbLf & "  y" & vbLf & "  1.q" & vbLf & "  Abc", PDF2WIN1("x." & vbLf & "y" & vbLf & "1.q" & vbLf & "Abc"))
        Assert.Equal(vbLf & vbLf & vbLf, ILine(3))
    End Sub

    <Fact>
    Public Sub STautoTEST_LaysOutQuestionsWithTheirOptions()
        P_other = ""
        ' The second question has both options on one line, which STautoTEST splits.
        Dim txt = "1.Which is red?" & vbLf & "(A)apple" & vbLf & "(B)sky" & vbLf & "2.Which is blue?" & vbLf & "(A)apple (B)sky"
        ' Only the first question is left unindented; later ones follow an empty line and get two
        ' spaces of indent and a space after the number.
        Assert.Equal("1.Which is red?" & vbLf & "  (A) apple" & vbLf & "  (B) sky" & vbLf & vbLf &
                     "  2. Which is blue?" & vbLf & "  (A) apple" & vbLf & "  (B) sky", STautoTEST(txt))
    End Sub

    <Fact>
    Public Sub STautoTEST_JoinsAnEmptyOptionToTheNext_AndAppliesP_other()
        P_other = ""
        ' An option label with nothing after it, (J), is joined to the line of the next option.
        Assert.Equal("1.q" & vbLf & "  (J) (K) k", STautoTEST("1.q" & vbLf & "(J)" & vbLf & "(K)k"))
        ' A table line 'x(y)' replaces x with (y).
        P_other = "x(y)" & vbLf
        Assert.Equal("a(y)b", P_ohterCH("axb"))
        ' STautoTEST applies the same table, and a lone question gets no indent.
        Assert.Equal("1.a(y)", STautoTEST("1.ax"))
        P_other = ""
    End Sub

    <Fact>
    Public Sub AnswerLabels_MoveBehindTheirQuestions()
        P_other = ""
        ' A leading answer letter is taken off the question and put on a 解答 line after the
        ' options; a question with no letter only gains a trailing line feed.
        Assert.Equal("1. Which?" & vbLf & "(A)x (B)y" & vbLf & "  解答：B " & vbLf & vbLf & "1. no label" & vbLf,
                     Test2AnsB("B 1. Which?" & vbLf & "(A)x (B)y" & vbLf & vbLf & "1. no label"))
        Assert.Equal("Abcdefg" & vbLf, Test2AnsB("Abcdefg"))
        Dim labelled = "(C) 12. Which one?" & vbLf & vbLf & "(A) 13. Other one?"
        ' Both routines move a bracketed label before the number to a 解答 line, indent every later
        ' question by two spaces, and end with an indent.
        Dim expected = "12. Which one?" & vbLf & "  解答：" & vbLf & "  (C)" & vbLf & vbLf & "  13. Other one?" & vbLf & "  解答：" & vbLf & "  (A)" & vbLf & "  "
        Assert.Equal(expected, Test2AnsC(labelled))
        Assert.Equal(expected, Test2AnsD(labelled))
    End Sub

    <Fact>
    Public Sub Questions_AreRenumbered()
        ' Numbering restarts at the given value, so 3 becomes 5 and 9 becomes 6; indent and blank
        ' line are kept.
        Assert.Equal("  5. a" & vbLf & vbLf & "  6. b is long enough", P_autoNUM("  3. a" & vbLf & vbLf & "  9. b is long enough", 5))
    End Sub

    <Fact>
    Public Sub ReplacementTable_AppliesLinesInOrderUpToItsEnd()
        ' Lines run in order on the running result, so a→b gives bbc and then b→c gives ccc.
        Assert.Equal("ccc", P_取代字詞("abc", "a\b" & vbLf & "b\c" & vbLf))
        ' A === line ends the table, so c\z never runs.
        Assert.Equal("xyc", P_取代字詞("abc", "a\x" & vbLf & "b\y" & vbLf & "===" & vbLf & "c\z" & vbLf))
        ' A line with no backslash also ends it, so only a→x applies.
        Assert.Equal("xbc", P_取代字詞("abc", "a\x" & vbLf & "bc" & vbLf & "c\z" & vbLf))
    End Sub
End Class
