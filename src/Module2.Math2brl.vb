' Converts one line of mixed math notation and text into a braille ASCII string, mapping each
' character, sometimes together with a look-ahead character, to a fixed code. The input is
' normalised, checked for a "??" diagnostic case and rewritten by Math2Ss and HL_case. Text
' opening with "p." goes to ConvertNumeralsToBraille instead. Otherwise the padded string is
' walked once: ASCII-range characters go to one Select, and all others go to a second that can
' also append text looked up in P_MathS. Module-level settings steer several choices, and local
' flags track brackets and the nesting of the 根, 指 and 束 markers. Every path ends at FINISH.
Partial Module Module2
    ''' <summary>
    ''' The result is built by appending to the function name Math2brl, so every branch below writes
    ''' through that variable, and whatever it holds at FINISH is returned. Because st is passed
    ''' ByVal, the many reassignments of st below leave the caller's variable unchanged.
    ''' </summary>
    Public Function Math2brl(ByVal st As String) As String
        ' Any runtime error jumps to FINISH. The text built up to the failing character still gets
        ' the closing replacements and is returned, instead of raising.
        On Error GoTo FINISH
        ' LargeValue is shared module state and is reset to 1 on each call. The "{" and "}" cases
        ' read it again, so the value it holds when the loop reaches a brace decides which code is
        ' written.
        LargeValue = 1
        Dim i, j, k, L, o As Integer
        Dim s, t, v As String
        Dim P1, P2, P3 As Boolean
        ' Start from an empty result. The "??" check assigns to it, and the page-prefix path and
        ' the loop append to it.
        Math2brl = ""
        ' v starts empty, so a ":" met before any non-ASCII character has been scanned does not
        ' take the v = " " branch.
        v = ""
        ' Full-width spaces become ASCII spaces, so the neighbour tests against " " treat both
        ' kinds alike.
        st = st.Replace("　", " ")
        ' A double quote directly before a space, or before one of the relation and arrow symbols
        ' on the following lines, is dropped and only the symbol is kept.
        st = st.Replace(Chr(34) & " ", " ")
        st = st.Replace(Chr(34) & "=", "=")
        st = st.Replace(Chr(34) & ">", ">")
        st = st.Replace(Chr(34) & "<", "<")
        st = st.Replace(Chr(34) & "≠", "≠")
        st = st.Replace(Chr(34) & "≒", "≒")
        st = st.Replace(Chr(34) & "≦", "≦")
        st = st.Replace(Chr(34) & "≧", "≧")
        st = st.Replace(Chr(34) & "→", "→")
        st = st.Replace(Chr(34) & "←", "←")
        ' The full-width period is folded into "‧", so both reach the same branch in the non-ASCII
        ' Select, which writes "*".
        st = st.Replace("．", "‧")
        ' Diagnostic guard: when "??" occurs at a position greater than that of "##" (0 if "##" is
        ' absent), the result is just the two positions, with no conversion. Example: "a??b" gives
        ' i = 2, j = 0 and the result "===  2  0", while "a??##" gives i = 2, j = 4 and is
        ' converted normally.
        i = InStr(st, "??")
        j = InStr(st, "##")
        If i > 0 And i > j Then
            Math2brl = "===  " & i & "  " & j
        Else
            If LargeValue = 0 Then st = st.Replace("{", "大")
            ' Math2Ss rewrites st first. The two replacements after it turn ">>" and "<<" into the
            ' single markers √ and 束, which the non-ASCII Select converts to ">" and "}"; 束 also
            ' closes a level of the k nesting count.
            st = Math2Ss(st)
            st = st.Replace(">>", "√")
            st = st.Replace("<<", "束")
            ' Input starting with "p." (optionally after one space) skips all math handling and is
            ' converted wholly by ConvertNumeralsToBraille; the character loop never runs for it.
            If Left(st, 2) = "p." Or Left(st, 3) = " p." Then
                Math2brl = ConvertNumeralsToBraille(st)
            Else
                ' J7 is recomputed for each non-ASCII character from P_前一字. F2 stays False here
                ' and is only read by the plain "/" case.
                Dim J7, F2 As Boolean
                F2 = False
                ' With P_math空 set, every space is removed, so the neighbour tests see only the
                ' two padding spaces added below, and spacing around operators comes solely from
                ' the spaces this function inserts.
                If P_math空 Then st = st.Replace(" ", "") : st = st.Replace("　", "")
                st = HL_case(st)
                Dim 轉, Lw, 前, 後 As String
                ' Lw and 轉 are parallel tables: the position of a full-width digit in 轉 picks the
                ' character at the same position in Lw. Example: "３" is 4th in 轉 and becomes "c";
                ' "０" is 1st and becomes "j".
                Lw = "jabcdefghi."
                轉 = "０１２３４５６７８９‧"
                ' L stays 1 and is only read by the "/" case. k counts nesting depth for 根, 指 and
                ' 束; it starts at 1, so the first level gives k = 2 and dots are only written from
                ' k = 3 on.
                L = 1 : k = 1
                ' Padding puts a space before the first and after the last character, so the
                ' neighbour reads at i - 1 and i + 1 always return a character. The loop therefore
                ' runs from 2 to Len - 1, and i = 2 and i = j mark the first and last real
                ' characters.
                st = " " & st & " "
                ' Full-width spaces are folded again here, after Math2Ss and HL_case have
                ' rewritten st.
                st = st.Replace("　", " ")
                ' A For loop evaluates its bound once, so the i = i + 1 and i = i + 2 look-ahead
                ' steps below skip characters without changing where the loop ends.
                j = Len(st) - 1

                ' Each pass reads one character t with its neighbours 前 and 後. These are taken
                ' before any look-ahead skip, so after a skip 後 still holds the character that was
                ' consumed.
                For i = 2 To j
                    t = Mid(st, i, 1)
                    前 = Mid(st, i - 1, 1)
                    後 = Mid(st, i + 1, 1)
                    ' P2 is a single flag, not a depth count: any opener sets it and the first
                    ' closer clears it. Digits read while it is set never get the "#" prefix.
                    If InStr("([{", t) > 0 Then P2 = True
                    If InStr(")]}", t) > 0 Then P2 = False
                    ' 根 and 指 raise k before their output is written, and further down 束 and 指
                    ' lower it afterwards. As a result, 指 is counted only while its own text is
                    ' produced, and a 根 level stays open until a 束.
                    If t = "根" Then k = k + 1
                    If t = "指" Then k = k + 1
                    ' ASCII-range characters are handled by this first Select, and characters
                    ' comparing above "~" fall to the second block, so each character read is
                    ' handled by exactly one of them.
                    If t <= "~" Then
                        Select Case t
                            ' A backquote produces no output.
                            Case "`" ' 091110
                            Case "1", "2", "3", "4", "5", "6", "7", "8", "9", "0"
                                ' Worked example in the loop: "12 3" becomes "#12 #3". "1" is the
                                ' first character, "2" follows "1", the space passes through Case
                                ' Else, and "3" then follows a space. Inside brackets (P2) the
                                ' prefix is left off.
                                If (i = 2 Or Right(Math2brl, 1) = " " Or Right(Math2brl, 2) = " -" Or Right(Math2brl, 2) = "-") And Not (P2) And Not (P3) Then
                                    Math2brl = Math2brl & "#" & t
                                Else
                                    Math2brl = Math2brl & t
                                End If
                            ' A period that begins the text or follows a space becomes "#.", a
                            ' period that is the last character becomes "_4", and any other period
                            ' stays ".". The FINISH replacements later collapse some of these
                            ' runs.
                            Case "."
                                If i = 2 Or Right(Math2brl, 1) = " " Then  '0102231053
                                    Math2brl = Math2brl & "#."
                                Else
                                    If i = Len(st) - 1 Then Math2brl = Math2brl & "_4" Else Math2brl = Math2brl & "."   '0102112228
                                End If
                            Case "~"
                                ' "~=" is read as one symbol: both characters are consumed and
                                ' written as a spaced " `:.k ".
                                If Mid(st, i + 1, 1) = "=" Then     '0102231811
                                    Math2brl = Math2brl & " `:.k "
                                    i = i + 1
                                Else      '0102231811
                                    ' For i = 2 the left neighbour is the padding space, so the
                                    ' extra i = 2 test forces a leading space at the very start;
                                    ' the i = j test does the same at the end. The ">" and "<"
                                    ' cases below lack these tests and get no space at the text
                                    ' edges.
                                    If 前 <> " " Or i = 2 Then Math2brl = Math2brl & " "
                                    Math2brl = Math2brl & "`:"
                                    If 後 <> " " Or i = j Then Math2brl = Math2brl & " "
                                End If
                            Case "_"
                                Math2brl = Math2brl & "/"
                            Case ","
                                ' And binds tighter than Or, so the condition reads (next is a
                                ' space and this is not the last character) or P_math逗. A comma
                                ' followed by a space, or any comma when P_math逗 is set, is
                                ' written bare; otherwise a space is added after it, including for
                                ' a comma at the very end.
                                If 後 = " " And i < Len(st) - 1 Or P_math逗 Then  '0102231812
                                    Math2brl = Math2brl & ","
                                Else
                                    Math2brl = Math2brl & ", "
                                End If
                            Case "\"
                                Math2brl = Math2brl & "./" '0102231812
                            Case "="
                                ' Example in the loop: "x=y" becomes "x .k y". "x = y" gets no
                                ' extra spaces because both neighbours already are spaces, which
                                ' gives the same result.
                                If 前 <> " " Or i = 2 Then Math2brl = Math2brl & " " '0102231812
                                Math2brl = Math2brl & ".k"
                                If 後 <> " " Or i = j Then Math2brl = Math2brl & " "
                            Case ">"
                                If 前 <> " " Then Math2brl = Math2brl & " " '0102231812
                                Math2brl = Math2brl & ".1"
                                If 後 <> " " Then Math2brl = Math2brl & " "
                            Case "<"
                                If 前 <> " " Then Math2brl = Math2brl & " "
                                Math2brl = Math2brl & Chr(34) & "k"
                                If 後 <> " " Then Math2brl = Math2brl & " "
                            Case "%"
                                Math2brl = Math2brl & "`0"
                            Case "*"
                                Math2brl = Math2brl & "`*"
                            Case "/"
                                ' A slash looks ahead one or two characters. The negated forms put
                                ' "/" before the code the following symbol gets alone (".k",
                                ' Chr(34) & "k", ".1", "$p"). "//" becomes "$l" and "///" becomes
                                ' "/$l", and i skips the characters consumed.
                                s = Mid(st, i + 1, 1)
                                Select Case s
                                    Case "/"        '0102231814
                                        If Mid(st, i + 2, 1) = "/" Then
                                            Math2brl = Math2brl & " /$l "
                                            i = i + 2
                                        Else
                                            Math2brl = Math2brl & " $l "
                                            i = i + 1
                                        End If
                                    Case "＝", "="    '0102231815
                                        Math2brl = Math2brl & " /.k "
                                        i = i + 1
                                    Case "＜", "<"    '0102231815
                                        Math2brl = Math2brl & " /" & Chr(34) & "k "
                                        i = i + 1
                                    Case "＞", ">"    '0102231815
                                        Math2brl = Math2brl & " /.1 "
                                        i = i + 1
                                    Case "⊥"        '0102231815
                                        Math2brl = Math2brl & " /$p "   '0102231815
                                        i = i + 1
                                    Case Else
                                        ' A plain slash with nothing combinable after it. L is 1
                                        ' throughout this function, so it is written "_/", the
                                        ' same code the full-width slash gets.
                                        If L = 1 Then Math2brl = Math2brl & "_/" Else If (o - L + 1 > 0 Or F2) Then Math2brl = Math2brl & (New String(Chr(44), o - L + 1)) & "/" Else Math2brl = Math2brl & "/"
                                End Select
                            ' ASCII "?" and the full-width question marks both become "=".
                            Case "?"
                                Math2brl = Math2brl & "="     '0102231816
                            Case ";"        ' 091110
                                ' A semicolon followed by a space becomes "_2"; one directly
                                ' followed by another character stays ";".
                                If 後 = " " Then Math2brl = Math2brl & "_2" Else Math2brl = Math2brl & ";"
                            Case "["
                                ' P_math大 switches square brackets between the "`,(" / "`,)" pair
                                ' and the "`(" / "`)" pair.
                                If P_math大 Then   '0102231820
                                    Math2brl = Math2brl & "`,("
                                Else
                                    Math2brl = Math2brl & "`("
                                End If
                            Case "]"
                                If P_math大 Then '0102231820
                                    Math2brl = Math2brl & "`,)"
                                Else
                                    Math2brl = Math2brl & "`)"
                                End If
                            Case "{"
                                ' The brace code depends on LargeValue: 0 gives ".,(", 1 (the
                                ' value set at entry) gives ".(", and 2 keeps the brace itself.
                                ' Any other value writes nothing.
                                Select Case LargeValue
                                    Case 0
                                        Math2brl = Math2brl & ".,("
                                    Case 1
                                        Math2brl = Math2brl & ".("
                                    Case 2
                                        Math2brl = Math2brl & "{"
                                End Select
                            Case "}"
                                Select Case LargeValue
                                    Case 0
                                        Math2brl = Math2brl & ".,)"
                                    Case 1
                                        Math2brl = Math2brl & ".)"
                                    Case 2
                                        Math2brl = Math2brl & "}" '0103051237 010813
                                End Select
                            Case "!"
                                Math2brl = Math2brl & "&"     '0102231820
                            Case "^"
                                Math2brl = Math2brl & "~"   '0304220900
                            ' Capitals get a "," prefix before the lowercase letter, so "AB"
                            ' becomes ",a,b"; lowercase ASCII letters pass through Case Else
                            ' unchanged.
                            Case "A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"
                                Math2brl = Math2brl & "," & LCase(t)
                            Case "@"    '0102281053
                                ' An "@" that is not the last character also gets a trailing
                                ' double quote, unless the next character is a space, "=", "<",
                                ' ">", CR or LF. At the end of the text it is just "~2". The "°"
                                ' case follows the same pattern.
                                If i < Len(st) - 1 Then
                                    If InStr(" =<>" & vbCrLf, Mid(st, i + 1, 1)) > 0 Then
                                        Math2brl = Math2brl & "~2"
                                    Else
                                        Math2brl = Math2brl & "~2" & Chr(34)
                                    End If
                                Else
                                    Math2brl = Math2brl & "~2"
                                End If
                            ' CR and LF are copied through, so multi-line input keeps its line
                            ' breaks.
                            Case Chr(13)
                                Math2brl = Math2brl & vbCr
                            Case Chr(10)
                                Math2brl = Math2brl & vbLf
                            Case ":", "：", "︰"
                                ' P_time = 1, or a space after the colon, selects the "_3" form.
                                ' Within it, a space in v gives plain "_3", and otherwise "_3#" is
                                ' written unless a space follows. Any other colon is written as
                                ' Chr(34) & "1", spaced against non-space neighbours.
                                If P_time = 1 Or 後 = " " Then
                                    If v = " " Then
                                        Math2brl = Math2brl & "_3"
                                    Else
                                        If 後 = " " Then Math2brl = Math2brl & "_3" Else Math2brl = Math2brl & "_3#"
                                    End If
                                Else
                                    If 前 <> " " Or i = 2 Then Math2brl = Math2brl & " "
                                    Math2brl = Math2brl & Chr(34) & "1"
                                    If 後 <> " " Or i = j Then Math2brl = Math2brl & " "
                                End If
                                ' If the colon produced the whole output so far, the "_3" form is
                                ' swapped for the other one. Example: input ":" alone pads to " :
                                ' ", 後 is a space and v is empty, so "_3" is written and then
                                ' replaced by Chr(34) & "1".
                                If Math2brl = "_3" Then Math2brl = Chr(34) & "1"   '092030
                                If Math2brl = " _3" Then Math2brl = " " & Chr(34) & "1"   '092030

                            Case Else
                                ' Every other ASCII character is copied unchanged, including
                                ' spaces, lowercase letters, parentheses, "+", "-" and "#".
                                Math2brl = Math2brl & t
                        End Select
                    End If
                    ' The text after the first occurrence of t in P_MathS is added before the
                    ' Select below. It runs up to the next carriage return, with at most 20
                    ' characters. A character found there can therefore get both outputs. v keeps
                    ' the last character read, and it is checked later for ":".
                    If t > "~" Then
                        Dim il, ie As Integer
                        ' il is 0 when t does not occur in P_MathS. The scan then reads P_MathS
                        ' from its first character, so v still changes, but s is discarded by the
                        ' il > 0 test below.
                        il = InStr(P_MathS, t)
                        s = ""
                        For ie = il + 1 To il + 20
                            v = Mid(P_MathS, ie, 1)
                            If v = vbCr Then Exit For
                            s = s & v
                        Next

                        If il > 0 Then
                            ' Nesting dots: when k > 2 the marker is at least two levels deep and
                            ' gets k - 2 dots before its P_MathS text, and only when il > 0.
                            ' Example: a 根 inside a 根 raises k from 1 to 2 to 3, so the inner one
                            ' gets one ".". 指 sets P1, so a following nested 根 gets no dots, and
                            ' that 根 clears P1 after the test.
                            If k > 2 Then
                                If t = "根" And Not P1 Then Math2brl = Math2brl & New String(".", k - 2)
                                If t = "束" Then Math2brl = Math2brl & New String(".", k - 2)
                                If t = "指" Then Math2brl = Math2brl & New String(".", k - 2) : P1 = True
                                If t = "根" Then P1 = False
                            End If
                            Math2brl = Math2brl & s
                        End If
                        ' Lowering k only after the output means 束 takes its dots from the depth
                        ' of the level it closes, while 指 returns k to the value it had before it.
                        If t = "束" Then k = k - 1
                        If t = "指" Then k = k - 1
                        If t = "　" Then Math2brl = Math2brl & " "
                        ' J7 is True when P_前一字 is found in the ASCII digit string, which switches
                        ' the full-width comma and semicolon to their forms for use after a
                        ' number.
                        If InStr("0123456789", P_前一字) = 0 Then J7 = False Else J7 = True
                        Select Case t
                            Case "１", "２", "３", "４", "５", "６", "７", "８", "９", "０"
                                ' Same "#" rule as for ASCII digits, with the letter taken from
                                ' the Lw/轉 tables, so "１２" at the start becomes "#ab".
                                If (i = 2 Or Right(Math2brl, 1) = " " Or Right(Math2brl, 2) = " -" Or Right(Math2brl, 2) = "-") And Not (P2) And Not (P3) Then
                                    Math2brl = Math2brl & "#" & Mid(Lw, InStr(轉, t), 1)
                                Else
                                    Math2brl = Math2brl & Mid(Lw, InStr(轉, t), 1)
                                End If
                            Case "，", "﹐"
                                ' A full-width comma becomes "2", or ", " when J7 is set.
                                If Not J7 Then Math2brl = Math2brl & "2" Else Math2brl = Math2brl & ", "
                            Case "；"
                                ' "；" stays ";" when J7 is clear and it is not the last character;
                                ' otherwise it becomes "_2 ".
                                If Not J7 And i < j Then Math2brl = Math2brl & ";" Else Math2brl = Math2brl & "_2 "
                            Case "子" : Math2brl = Math2brl & "?"
                            Case "母" : Math2brl = Math2brl & "#"
                            Case "上" : Math2brl = Math2brl & "<"
                            Case "下" : Math2brl = Math2brl & "%"
                            Case "﹑", "、"
                                ' Enumeration commas are written as "," with a space added unless
                                ' a space already follows.
                                Math2brl = Math2brl & ","
                                If 後 <> " " Then Math2brl = Math2brl & " "
                            Case "。" : Math2brl = Math2brl & "_4"
                            Case "？", "?", "﹖" : Math2brl = Math2brl & "="
                            Case "！", "﹗" : Math2brl = Math2brl & "&"
                            Case "（", "〈", "︵", "︿", "﹙" : Math2brl = Math2brl & "("
                            Case "）", "〉", "︶", "﹀", "﹚" : Math2brl = Math2brl & ")"
                            ' Curly and vertical double quotes map to "8" and "0". The
                            ' single-quote forms below use the same codes with an added "," before
                            ' the opening code and after the closing one.
                            Case ChrW(&H201C), "〝" : Math2brl = Math2brl & "8"
                            Case ChrW(&H201D), "〞" : Math2brl = Math2brl & "0"
                            Case "‘", "‵" : Math2brl = Math2brl & ",8"
                            Case "’", "‶" : Math2brl = Math2brl & "0,"
                            Case "《" : Math2brl = Math2brl & "{,'"       '1104121041
                            Case "》" : Math2brl = Math2brl & "o " '1104121041
                            Case "「", "﹁" : Math2brl = Math2brl & "`~(" '1104121124
                            Case "」", "﹂" : Math2brl = Math2brl & "`;)" '1104121124
                            Case "『", "﹃" : Math2brl = Math2brl & "88"
                            Case "』", "﹄" : Math2brl = Math2brl & "00"
                            Case "【", "︻" : Math2brl = Math2brl & "`("
                            Case "〔", "︹" : Math2brl = Math2brl & "`("
                            Case "】", "︼" : Math2brl = Math2brl & "`)"
                            Case "〕", "︺" : Math2brl = Math2brl & "`) "
                            Case "｛", "︷" : Math2brl = Math2brl & ".("
                            Case "｝", "︸" : Math2brl = Math2brl & ".) "
                            Case "…" : Math2brl = Math2brl & "'''"
                            Case "‥" : Math2brl = Math2brl & "'''"
                            Case "‧", "．" : Math2brl = Math2brl & "*"
                            Case "◎", ChrW(&HF6F2) : Math2brl = Math2brl & "{o "
                            Case "※", "﹡", ChrW(&HF6F6), "＊" : Math2brl = Math2brl & "`# "
                            Case "_", "ˍ" : Math2brl = Math2brl & "-"
                            ' Shape symbols write their code and then a space, unless the next
                            ' character is "=", a space or a double quote, so a following relation
                            ' or quote attaches directly.
                            Case ChrW(&HE096) : Math2brl = Math2brl & "$g" : If InStr("= " & Chr(34), 後) = 0 Then Math2brl = Math2brl & " "
                            Case "□" : Math2brl = Math2brl & "$4" : If InStr("= " & Chr(34), 後) = 0 Then Math2brl = Math2brl & " "
                            Case "■" : Math2brl = Math2brl & "$_4" : If InStr("= " & Chr(34), 後) = 0 Then Math2brl = Math2brl & " "
                            Case "△", "⊿" : Math2brl = Math2brl & "$t" : If InStr("= " & Chr(34), 後) = 0 Then Math2brl = Math2brl & " "   '1104121022
                            Case "▲" : Math2brl = Math2brl & "$_t" : If InStr("= " & Chr(34), 後) = 0 Then Math2brl = Math2brl & " "
                            Case "▽" : Math2brl = Math2brl & ".$" : If InStr("= " & Chr(34), 後) = 0 Then Math2brl = Math2brl & " "
                            Case "▼" : Math2brl = Math2brl & ".$_" : If InStr("= " & Chr(34), 後) = 0 Then Math2brl = Math2brl & " "
                            Case "◇" : Math2brl = Math2brl & "$d" : If InStr("= " & Chr(34), 後) = 0 Then Math2brl = Math2brl & " "
                            Case "◆" : Math2brl = Math2brl & "$_d" : If InStr("= " & Chr(34), 後) = 0 Then Math2brl = Math2brl & " "
                            Case "○" : Math2brl = Math2brl & "$c" : If InStr("= " & Chr(34), 後) = 0 Then Math2brl = Math2brl & " "
                            Case "●" : Math2brl = Math2brl & "$_c" : If InStr("= " & Chr(34), 後) = 0 Then Math2brl = Math2brl & " "
                            Case "☆", "★" : Math2brl = Math2brl & "$s" : If InStr("= " & Chr(34), 後) = 0 Then Math2brl = Math2brl & " "
                            Case "⊙" : Math2brl = Math2brl & "$c_$*}" : If InStr("= " & Chr(34), 後) = 0 Then Math2brl = Math2brl & " "
                            Case "⊕" : Math2brl = Math2brl & "$c_$+}" : If InStr("= " & Chr(34), 後) = 0 Then Math2brl = Math2brl & " "
                            Case "㊣" : Math2brl = Math2brl & "$c_$az" & Chr(34) & "}" : If 後 <> " " Then Math2brl = Math2brl & " " '1112051214
                            Case "＠" : Math2brl = Math2brl & " `a "   '1001240942
                            Case "←"
                                ' "←→" is read as one symbol and its second arrow is consumed.
                                ' Because 後 was taken before the skip, it holds that second arrow,
                                ' so the trailing space is always added. "→←" below works the same
                                ' way.
                                s = Mid(st, i + 1, 1)
                                If 前 <> " " Or i = 2 Then Math2brl = Math2brl & " "
                                If s = "→" Then
                                    Math2brl = Math2brl & "${33o"
                                    i = i + 1
                                Else
                                    Math2brl = Math2brl & "${33"
                                End If
                                If 後 <> " " Or i = j Then Math2brl = Math2brl & " " '1102032255
                            Case "→"
                                s = Mid(st, i + 1, 1)
                                If 前 <> " " Or i = 2 Then Math2brl = Math2brl & " "
                                If s = "←" Then
                                    Math2brl = Math2brl & "$33`o$,{33"
                                    i = i + 1
                                Else
                                    Math2brl = Math2brl & "$33o"
                                End If
                                If 後 <> " " Or i = j Then Math2brl = Math2brl & " "
                            Case "↑"
                                ' Up and down arrows are spaced only against non-space neighbours,
                                ' with no edge tests, so they get no outer space at the text
                                ' edges.
                                If 前 <> " " Then Math2brl = Math2brl & " "
                                Math2brl = Math2brl & "$<33o"
                                If 後 <> " " Then Math2brl = Math2brl & " "
                            Case "↓"
                                If 前 <> " " Then Math2brl = Math2brl & " "
                                Math2brl = Math2brl & "$%33o"
                                If 後 <> " " Then Math2brl = Math2brl & " "
                            ' The diagonal arrows carry fixed spaces inside their codes instead of
                            ' checking neighbours.
                            Case "↖" : Math2brl = Math2brl & " $~{33 "
                            Case "↗" : Math2brl = Math2brl & "$~33o "
                            Case "↙" : Math2brl = Math2brl & " $;{33 "
                            Case "↘" : Math2brl = Math2brl & " $;33o"
                            Case "︽" : Math2brl = Math2brl & ";-"
                            Case "︾" : Math2brl = Math2brl & "-2"
                            Case "§" : Math2brl = Math2brl & " `,s "  '1104081749
                            Case "＋", "﹢" : Math2brl = Math2brl & "+" '0102220907
                            Case "－", "─", "﹣"
                                ' A dash-like character followed by "－" or "─" becomes Chr(34) &
                                ' "1", the same code as a spaced colon, and the second character
                                ' is consumed. A single dash becomes "-".
                                If 後 = "－" Or 後 = "－" Or 後 = "─" Then Math2brl = Math2brl & Chr(34) & "1" : i = i + 1 Else Math2brl = Math2brl & "-"
                            Case "±" : Math2brl = Math2brl & "+-"
                            Case "×", "╳" : Math2brl = Math2brl & "`*"
                            Case "÷" : Math2brl = Math2brl & "./"
                            Case "＝", "﹦"
                                ' Full-width relation symbols get the same codes as their ASCII
                                ' forms. They lack the i = 2 / i = j tests, so they get no forced
                                ' space at the text edges.
                                If 前 <> " " Then Math2brl = Math2brl & " "
                                Math2brl = Math2brl & ".k"
                                If 後 <> " " Then Math2brl = Math2brl & " "
                            Case "／", "∕"
                                Math2brl = Math2brl & "_/"  '0102231820
                            Case "＜", "﹤"
                                If 前 <> " " Then Math2brl = Math2brl & " "
                                Math2brl = Math2brl & Chr(34) & "k"
                                If 後 <> " " Then Math2brl = Math2brl & " "
                            Case "＞", "﹥"
                                If 前 <> " " Then Math2brl = Math2brl & " "
                                Math2brl = Math2brl & ".1"
                                If 後 <> " " Then Math2brl = Math2brl & " "
                            Case "％" : Math2brl = Math2brl & "`0"
                            ' ≠ puts "/" before the "=" code, while ≦ and ≧ append ":" to the "<"
                            ' and ">" codes. Each is spaced against non-space neighbours.
                            Case "≠" : If 前 <> " " Then Math2brl = Math2brl & " "   '1010301241
                                Math2brl = Math2brl & "/.k"
                                If 後 <> " " Then Math2brl = Math2brl & " "
                            Case "≦" : If 前 <> " " Then Math2brl = Math2brl & " "   '1010301241
                                Math2brl = Math2brl & Chr(34) & "k:"
                                If 後 <> " " Then Math2brl = Math2brl & " "
                            Case "≧" : If 前 <> " " Then Math2brl = Math2brl & " "   '1010301241
                                Math2brl = Math2brl & ".1:"
                                If 後 <> " " Then Math2brl = Math2brl & " "
                            Case "∵" : Math2brl = Math2brl & "`/"
                                If 後 <> " " Then Math2brl = Math2brl & " "
                            Case "∴" : Math2brl = Math2brl & ",* "      'm0804230750
                            Case "∞" : Math2brl = Math2brl & ",="      'm0804230750
                            Case "～"
                                ' "～＝" is consumed as one symbol with the same code as ASCII "~=".
                                ' A lone "～" is always written with spaces on both sides.
                                If Mid(st, i + 1, 1) = "＝" Then
                                    Math2brl = Math2brl & " `:.k "
                                    i = i + 1
                                Else
                                    Math2brl = Math2brl & " `: "
                                End If
                            Case "∩" : Math2brl = Math2brl & ".%"
                            Case "∪" : Math2brl = Math2brl & ".+"      'm0804230750
                            Case "⊥" ' 1105051054
                                If 前 <> " " Then Math2brl = Math2brl & " "
                                Math2brl = Math2brl & "$p"
                                If 後 <> " " Then Math2brl = Math2brl & " "
                            Case "∠" : Math2brl = Math2brl & "${" : If 後 <> " " Then Math2brl = Math2brl & " " '110017
                            Case "♀" : Math2brl = Math2brl & "$+<$c}" : If 後 <> " " Then Math2brl = Math2brl & " "     '1102190927
                            Case "♂" : Math2brl = Math2brl & "$c<$<33o}" : If 後 <> " " Then Math2brl = Math2brl & " "    '1102190927
                            ' Ten private-use code points write "{#" followed by a letter sequence
                            ' and "0". The next ten write a number from 1 to 10 in parentheses,
                            ' followed by a space.
                            Case ChrW(&HF6B1)                 '0301130751
                                Math2brl = Math2brl & "{#a0"
                            Case ChrW(&HF6B2)                 '0301130751
                                Math2brl = Math2brl & "{#b0"
                            Case ChrW(&HF6B3)                 '0301130751
                                Math2brl = Math2brl & "{#c0"
                            Case ChrW(&HF6B4)                 '0301130751
                                Math2brl = Math2brl & "{#d0"
                            Case ChrW(&HF6B5)                 '0301130751
                                Math2brl = Math2brl & "{#e0"
                            Case ChrW(&HF6B6)                 '0301130751
                                Math2brl = Math2brl & "{#f0"
                            Case ChrW(&HF6B7)                 '0301130751
                                Math2brl = Math2brl & "{#g0"
                            Case ChrW(&HF6B8)                 '0301130751
                                Math2brl = Math2brl & "{#h0"
                            Case ChrW(&HF6B9)                 '0301130751
                                Math2brl = Math2brl & "{#i0"
                            Case ChrW(&HF6BA)                 '0301130751
                                Math2brl = Math2brl & "{#aj0"
                            Case ChrW(&HF6BB)                 '0301130751
                                Math2brl = Math2brl & "(1) "
                            Case ChrW(&HF6BC)                 '0301130751
                                Math2brl = Math2brl & "(2) "
                            Case ChrW(&HF6BD)                 '0301130751
                                Math2brl = Math2brl & "(3) "
                            Case ChrW(&HF6BE)                 '0301130751
                                Math2brl = Math2brl & "(4) "
                            Case ChrW(&HF6BF)                 '0301130751
                                Math2brl = Math2brl & "(5) "
                            Case ChrW(&HF6C0)                 '0301130751
                                Math2brl = Math2brl & "(6) "
                            Case ChrW(&HF6C1)                 '0301130751
                                Math2brl = Math2brl & "(7) "
                            Case ChrW(&HF6C2)                 '0301130751
                                Math2brl = Math2brl & "(8) "
                            Case ChrW(&HF6C3)                 '0301130751
                                Math2brl = Math2brl & "(9) "
                            Case ChrW(&HF6C4)                 '0301130751
                                Math2brl = Math2brl & "(10) "
                            ' Bopomofo symbols map to single characters. The mapping is
                            ' many-to-one (ㄍ and ㄐ both give "k", ㄑ and ㄘ both give "j", ㄒ and ㄙ
                            ' both give "e"), so the output cannot be mapped back uniquely.
                            Case "ㄅ" : Math2brl = Math2brl & "o" '0111191607
                            Case "ㄆ" : Math2brl = Math2brl & "p" '0111191607
                            Case "ㄇ" : Math2brl = Math2brl & "m" '0111191607
                            Case "ㄈ" : Math2brl = Math2brl & "q" '0111191607
                            Case "ㄉ" : Math2brl = Math2brl & "d" '0111191607
                            Case "ㄊ" : Math2brl = Math2brl & "f" '0111191607
                            Case "ㄋ" : Math2brl = Math2brl & "n" '0111191607
                            Case "ㄌ" : Math2brl = Math2brl & "c" '0111191607
                            Case "ㄍ" : Math2brl = Math2brl & "k" '0111191607
                            Case "ㄎ" : Math2brl = Math2brl & "l" '0111191607
                            Case "ㄏ" : Math2brl = Math2brl & "r" '0111191607
                            Case "ㄐ" : Math2brl = Math2brl & "k" '0111191607
                            Case "ㄑ" : Math2brl = Math2brl & "j" '0111191607
                            Case "ㄒ" : Math2brl = Math2brl & "e" '0111191607
                            Case "ㄓ" : Math2brl = Math2brl & "a" '0111191607
                            Case "ㄔ" : Math2brl = Math2brl & "b" '0111191607
                            Case "ㄕ" : Math2brl = Math2brl & "i" '0111191607
                            Case "ㄖ" : Math2brl = Math2brl & "g" '0111191607
                            Case "ㄗ" : Math2brl = Math2brl & "h" '0111191607
                            Case "ㄘ" : Math2brl = Math2brl & "j" '0111191607
                            Case "ㄙ" : Math2brl = Math2brl & "e" '0111191607
                            Case "ㄧ" : Math2brl = Math2brl & "*" '0111191607
                            Case "ㄨ" : Math2brl = Math2brl & "/" '0111191607
                            Case "ㄩ" : Math2brl = Math2brl & "|" '0111191607
                            Case "ㄚ" : Math2brl = Math2brl & ">" '0111191607
                            Case "ㄛ" : Math2brl = Math2brl & "<" '0111191607
                            Case "ㄜ" : Math2brl = Math2brl & "!" '0111191607
                            Case "ㄝ" : Math2brl = Math2brl & "5" '0111191607
                            Case "ㄞ" : Math2brl = Math2brl & "w" '0111191607
                            Case "ㄟ" : Math2brl = Math2brl & "0" '0111191607
                            Case "ㄠ" : Math2brl = Math2brl & "%" '0111191607
                            Case "ㄡ" : Math2brl = Math2brl & "(" '0111191607
                            Case "ㄢ" : Math2brl = Math2brl & "v" '0111191607
                            Case "ㄣ" : Math2brl = Math2brl & "u" '0111191607
                            Case "ㄤ" : Math2brl = Math2brl & "x" '0111191607
                            Case "ㄥ" : Math2brl = Math2brl & "z" '0111191607
                            Case "ㄦ" : Math2brl = Math2brl & ":" '0111191607
                            ' The four tone marks map to "a", "1", "`" and a double quote.
                            Case "˙" : Math2brl = Math2brl & "a" '0111191607
                            Case "ˊ" : Math2brl = Math2brl & "1" '0111191607
                            Case "ˇ" : Math2brl = Math2brl & "`" '0111191607
                            Case "ˋ" : Math2brl = Math2brl & Chr(34) '0111191607
                            ' Capital Greek letters get ".," before a letter code, and the
                            ' lowercase ones get "." before the same code, so "Σ" gives ".,s" and
                            ' "σ" gives ".s".
                            Case "Α" : Math2brl = Math2brl & ".,a" 'p0204030330
                            Case "Β" : Math2brl = Math2brl & ".,b" 'p0204030330
                            Case "Γ" : Math2brl = Math2brl & ".,g" 'p0204030330
                            Case "Δ" : Math2brl = Math2brl & ".,d" 'p0204030330
                            Case "Ε" : Math2brl = Math2brl & ".,e" 'p0204030330
                            Case "Ζ" : Math2brl = Math2brl & ".,z" 'p0204030330
                            Case "Η" : Math2brl = Math2brl & ".,:" 'p0204030330
                            Case "Θ" : Math2brl = Math2brl & ".,?" 'p0204030330
                            Case "Ι" : Math2brl = Math2brl & ".,i" 'p0204030330
                            Case "Κ" : Math2brl = Math2brl & ".,k" 'p0204030330
                            Case "Λ" : Math2brl = Math2brl & ".,l" 'p0204030330
                            Case "Μ" : Math2brl = Math2brl & ".,m" 'p0204030330
                            Case "Ν" : Math2brl = Math2brl & ".,n" 'p0204030330
                            Case "Ξ" : Math2brl = Math2brl & ".,x" 'p0204030330
                            Case "Ο" : Math2brl = Math2brl & ".,o" 'p0204030330
                            Case "Π" : Math2brl = Math2brl & ".,p" 'p0204030330
                            Case "Ρ" : Math2brl = Math2brl & ".,r" 'p0204030330
                            Case "Σ" : Math2brl = Math2brl & ".,s" 'p0204030330
                            Case "Τ" : Math2brl = Math2brl & ".,t" 'p0204030330
                            Case "Υ" : Math2brl = Math2brl & ".,u" 'p0204030330
                            Case "Φ" : Math2brl = Math2brl & ".,f" 'p0204030330
                            Case "Χ" : Math2brl = Math2brl & ".,&" 'p0204030330
                            Case "Ψ" : Math2brl = Math2brl & ".,y" 'p0204030330
                            Case "Ω" : Math2brl = Math2brl & ".,w" 'p0204030330
                            Case "α" : Math2brl = Math2brl & ".a" 'p0204030330
                            Case "β" : Math2brl = Math2brl & ".b" 'p0204030330
                            Case "γ" : Math2brl = Math2brl & ".g" 'p0204030330
                            Case "δ" : Math2brl = Math2brl & ".d" 'p0204030330
                            Case "ε" : Math2brl = Math2brl & ".e" 'p0204030330
                            Case "ζ" : Math2brl = Math2brl & ".z" 'p0204030330
                            Case "η" : Math2brl = Math2brl & ".:" 'p0204030330
                            Case "θ" : Math2brl = Math2brl & ".?" 'p0204030330
                            Case "ι" : Math2brl = Math2brl & ".i" 'p0204030330
                            Case "κ" : Math2brl = Math2brl & ".k" 'p0204030330
                            Case "λ" : Math2brl = Math2brl & ".l" 'p0204030330
                            Case "μ" : Math2brl = Math2brl & ".m" 'p0204030330
                            Case "ν" : Math2brl = Math2brl & ".n" 'p0204030330
                            Case "ξ" : Math2brl = Math2brl & ".x" 'p0204030330
                            Case "ο" : Math2brl = Math2brl & ".o" 'p0204030330
                            Case "π" : Math2brl = Math2brl & ".p" 'p0204030330
                            Case "ρ" : Math2brl = Math2brl & ".r" 'p0204030330
                            Case "σ" : Math2brl = Math2brl & ".s" 'p0204030330
                            Case "τ" : Math2brl = Math2brl & ".t" 'p0204030330
                            Case "υ" : Math2brl = Math2brl & ".u" 'p0204030330
                            Case "φ" : Math2brl = Math2brl & ".f" 'p0204030330
                            Case "χ" : Math2brl = Math2brl & ".&" 'p0204030330
                            Case "ψ" : Math2brl = Math2brl & ".y" 'p0204030330
                            Case "ω" : Math2brl = Math2brl & ".w" 'p0204030330
                            Case "﹒" : Math2brl = Math2brl & "-" '1208290940
                            ' Vertical bars become a "_" with a space on each side.
                            Case "｜", "︱", "︳" : Math2brl = Math2brl & " _ "
                            Case "-" : Math2brl = Math2brl & "-"
                            Case "﹍", "﹎" : Math2brl = Math2brl & "'''"
                            Case "＃", "﹟" : Math2brl = Math2brl & ".#"
                            Case "＆", "﹠" : Math2brl = Math2brl & "_&" '1001250803
                            ' Dollar signs write nothing, so they vanish from the output.
                            Case "＄", "﹩"
                                Math2brl = Math2brl & ""
                            Case "≒"
                                If 前 <> " " Then Math2brl = Math2brl & " "
                                ' "≒" writes a composite code spaced against non-space neighbours;
                                ' "≡" below is spaced the same way.
                                Math2brl = Math2brl & Chr(34) & ".k%*<*}"
                                If 後 <> " " Then Math2brl = Math2brl & " "
                            Case "≡"
                                If 前 <> " " Then Math2brl = Math2brl & " "
                                Math2brl = Math2brl & "_l"
                                If 後 <> " " Then Math2brl = Math2brl & " "
                            Case "℉" : Math2brl = Math2brl & "~.* ;,f"
                            Case "℃" : Math2brl = Math2brl & "~.* ;,c"
                            Case "﹪" : Math2brl = Math2brl & "`0"
                            Case "﹫" : Math2brl = Math2brl & "`a"
                            Case "°"     '0102231814
                                ' A degree sign adds a double quote after "~.*" unless the next
                                ' character is a space, "=", "<" or ">".
                                If InStr(" =<>", Mid(st, i + 1, 1)) > 0 Then
                                    Math2brl = Math2brl & "~.*"
                                Else
                                    Math2brl = Math2brl & "~.*" & Chr(34)
                                End If
                            ' Roman numerals written with one letter take one "," prefix, and
                            ' those written with several letters take ",,".
                            Case "Ⅰ" : Math2brl = Math2brl & ",i"
                            Case "Ⅱ" : Math2brl = Math2brl & ",,ii"
                            Case "Ⅲ" : Math2brl = Math2brl & ",,iii"
                            Case "Ⅳ" : Math2brl = Math2brl & ",,iv"
                            Case "Ⅴ" : Math2brl = Math2brl & ",v"
                            Case "Ⅵ" : Math2brl = Math2brl & ",,vi"
                            Case "Ⅶ" : Math2brl = Math2brl & ",,vii"
                            Case "Ⅷ" : Math2brl = Math2brl & ",,viii"
                            Case "Ⅸ" : Math2brl = Math2brl & ",,ix"
                            Case "Ⅹ" : Math2brl = Math2brl & ",x"
                            Case "￠" : Math2brl = Math2brl & "`c"
                            Case "￡" : Math2brl = Math2brl & "`l"
                            ' Unit symbols expand to their letters; "㏎" gets the ",," prefix, and
                            ' "㎡" ends with "~2 ", the same code that "@" starts with.
                            Case "㏕" : Math2brl = Math2brl & "mil"
                            Case "㎜" : Math2brl = Math2brl & "mm"
                            Case "㎝" : Math2brl = Math2brl & "cm"
                            Case "㎞" : Math2brl = Math2brl & "km"
                            Case "㏎" : Math2brl = Math2brl & ",,km"
                            Case "㎡" : Math2brl = Math2brl & "m~2 "
                            Case "㎎" : Math2brl = Math2brl & "mg"
                            Case "㎏" : Math2brl = Math2brl & "kg"
                            Case "㏄" : Math2brl = Math2brl & "cc"
                            Case "㏒" : Math2brl = Math2brl & "log "
                            Case "㏑" : Math2brl = Math2brl & "ln"
                            ' √ and 束 are the markers made from ">>" and "<<" before the loop. 束
                            ' has already had its P_MathS text and any dots added above, so "}"
                            ' follows them.
                            Case "√" : Math2brl = Math2brl & ">"
                            Case "指" : Math2brl = Math2brl & "<"
                            Case "束" : Math2brl = Math2brl & "}"
                            Case "線" : Math2brl = Math2brl & "<:}"
                            Case "直" : Math2brl = Math2brl & "<${33o}"
                            Case "射" : Math2brl = Math2brl & "<$33o}"
                            Case "向" : Math2brl = Math2brl & "<$33`o}"
                            Case "弧" : Math2brl = Math2brl & "<$a}"
                            ' 大 writes the same code as "{" does when LargeValue is 0.
                            Case "大" : Math2brl = Math2brl & ".,("
                            Case "帶" : Math2brl = Math2brl & "_?"
                            Case "橫" : Math2brl = Math2brl & "/"
                            Case "素" : Math2brl = Math2brl & "_#"
                            ' Any other character above "~" is copied unchanged.
                            Case Else : Math2brl = Math2brl & t
                        End Select
                    End If
                Next
            End If
        End If
' Reached after normal completion, after the "??" diagnostic, after the page-prefix path and after
' any runtime error, so the three replacements below apply to every result.
FINISH:
        ' A run of periods that was first encoded with the "#." prefix is rewritten to "'''". The
        ' three patterns cover a following period, a following "4", and the "_4" end-of-text form.
        ' Example: "..." alone becomes "#." + "." + "_4" = "#.._4" in the loop and is then
        ' replaced here.
        Math2brl = Math2brl.Replace("#...", "'''")
        Math2brl = Math2brl.Replace("#..4", "'''")   '1105051053
        Math2brl = Math2brl.Replace("#.._4", "'''")   '1105051053
    End Function

End Module
