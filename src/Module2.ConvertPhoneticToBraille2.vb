' Maps a string of Bopomofo symbols, tone marks, punctuation, math signs, Greek letters and unit
' signs to a code string in one left-to-right pass, appending a fixed sequence for each recognised
' character. Most characters map on their own. The medials ㄧ, ㄨ and ㄩ merge with a following final
' into one code, and a double dash merges into one code. Several punctuation marks pick a
' different code when P_前一字 holds a digit. Characters with no case are copied unchanged.
Partial Module Module2
    ''' <summary>
    ''' Builds the result in s by walking the padded copy of SS; cases that consume the next
    ''' character advance i inside the loop body, so the For counter is changed there on purpose.
    ''' </summary>
    Public Function ConvertPhoneticToBraille2(ByVal SS As String) As String
        Dim i%, s$, u$
        Dim uu As Boolean
        Dim kind$, qq$
        Dim SM$
        Dim N$
        Dim MM$, NN$, NNN$
        SM = ""
        qq = ""
        ' MM, NN and NNN list the finals that merge with ㄧ, ㄨ and ㄩ respectively; a final's
        ' position in its list selects the character at the same position in A, B or N.
        MM = "ㄚㄛㄝㄞㄠㄡㄢㄣㄤㄥ"
        NN = "ㄚㄛㄞㄟㄢㄣㄤㄥ"
        NNN = "ㄝㄢㄣㄥ"
        Dim A$, B$
        ' A must stay aligned character-for-character with MM (10 each), B with NN (8 each) and N
        ' with NNN (4 each); adding or removing one entry without the other shifts every later
        ' lookup.
        A$ = ")0+5{st?.y" : B$ = "937$}=_&" : N$ = "8~46"
        s = ""
        ' The space on each side lets Mid(SS, i + 1, 1) always return a look-ahead character, even
        ' for the last real character. The loop bounds 2 to Len(SS) - 1 visit exactly the original
        ' characters, so i = 2 always means the first one.
        SS = " " + SS + " "
        uu = False
        For i = 2 To Len(SS) - 1
            u = Mid(SS, i, 1)
            ' kind is the following character, or the padding space after the last one; the
            ' combining medials and the dash case read it.
            kind = Mid(SS, i + 1, 1)
            ' uu is True only when P_前一字 is one of the ten ASCII digits. It is not assigned in
            ' this loop, so it has the same value for every character of one call.
            If InStr("0123456789", P_前一字) = 0 Then
                uu = False
            Else
                uu = True
            End If
            Select Case u
                ' After a digit the comma, semicolon, full stop, question mark and ellipsis switch
                ' to their alternative codes, most of them followed by a space.
                Case "，", "﹐"
                    If uu = False Then s = s + "2" Else s = s + ", "
                Case "；"
                    If uu = False Then s = s + ";" Else s = s + "_2 "
                Case "、", "﹑" : s = s + ","
                Case "：", "︰" : s = s + "33"
                Case "。"
                    If uu = False Then
                        ' The first character of a longer input gets no trailing space, and every
                        ' other case gets one. For example, "。" alone gives SS = " 。 " with Len 3,
                        ' so "- " is appended, while "。a" has Len 4 at i = 2 and appends just "-".
                        If i = 2 And Len(SS) > 3 Then s = s + "-" Else s = s + "- "
                    Else
                        s = s + "_4 "
                    End If
                Case "？", "?", "﹖"
                    If uu = False Then
                        If i = 2 And Len(SS) > 3 Then s = s + "o" Else s = s + "o "
                    Else
                        s = s + "_8 "
                    End If
                Case "！", "﹗"
                    ' ！ follows the same first-character spacing rule as 。 but ignores uu.
                    If i = 2 And Len(SS) > 3 Then s = s + "l" Else s = s + "l "
                Case "（", "〈", "︵", "︿", "﹙" : s = s + "{"
                Case "）", "〉", "︶", "﹀", "﹚", "》"
                    If i = 2 And Len(SS) > 3 Then s = s + "o" Else s = s + "o "
                Case ChrW(&H201C), "〝" : s = s + "8"
                Case ChrW(&H201D), "〞" : s = s + "0"
                Case "‘", "‵" : s = s + ",8"
                Case "’", "‶" : s = s + "0,"
                Case "《" : s = s + "{,'"
                Case "「", "﹁" : s = s + ";-"
                Case "」", "﹂"
                    ' The trailing space is dropped only when the closing bracket is the first
                    ' character and the next original character is one of 。，；？！, so that mark's
                    ' code follows directly.
                    If i = 2 And InStr("。，；？！", Mid(SS, 3, 1)) > 0 Then s = s + "-2" Else s = s + "-2 "
                Case "『", "﹃" : s = s + "88"
                Case "』", "﹄"
                    If i = 2 And InStr("。，；？！", Mid(SS, 3, 1)) > 0 Then s = s + "00" Else s = s + "00 "
                Case "【", "︻", "〔", "︹" : s = s + " &"
                Case "】", "︼", "〕", "︺" : s = s + "y "
                Case "｛", "︷" : s = s + " 8"
                Case "｝", "︸" : s = s + "0 "
                Case "…"
                    If uu = False Then s = s + """""""" Else s = s + " '''"
                Case "‥" : s = s + "'''"
                Case "‧", "．"
                    If InStr(SM, qq) > 0 Then s = s + "4 " Else s = s + "-"
                Case "◎", ChrW(&HF6F2) : s = s + "{o "
                Case "※", "﹡", ChrW(&HF6F6), "＊" : s = s + "`# "
                Case "_", "ˍ" : s = s + "-"
                Case "□" : s = s + "{o"
                Case "■" : s = s + " $_4 "
                Case "▲", "△", "⊿" : s = s + " $t "
                Case "▼", "▽" : s = s + " .$ "
                Case "◇", "◆" : s = s + " $d "
                Case "○" : s = s + "{o"
                Case "●" : s = s + "',"
                Case "⊙" : s = s + " $c_$*} "
                Case "⊕" : s = s + " $c_$+} "
                Case "㊣" : s = s + " $c_$az""} "
                Case "☆", "★" : s = s + " $s "
                Case "＠" : s = s + " `a "
                Case "←" : s = s + " ${33 "
                Case "→" : s = s + " $33o "
                Case "↑" : s = s + " $<33o "
                Case "↓" : s = s + " $%33o "
                Case "↖" : s = s + " $~{33 "
                Case "↗" : s = s + "$~33o "
                Case "↙" : s = s + " $;{33 "
                Case "↘" : s = s + " $;33o"
                Case "︽" : s = s + ";-"
                Case "︾" : s = s + "-2"
                Case "§" : s = s + " `,s "
                Case "＋", "﹢" : s = s + "+"
                Case "－", "─", "﹣"
                    ' A dash followed by － or ─ becomes one two-character code, and i is advanced
                    ' so the second dash is not converted again. A dash followed by anything else
                    ' maps to "-".
                    If (kind = "－") = True Or (kind = "－") = True Or (kind = "─") = True Then
                        s = s + """1" : i = i + 1
                    Else
                        s = s + "-"
                    End If
                Case "±" : s = s + "+-"
                ' The multiplication sign also depends on whether P_前一字 is a digit.
                Case "×", "╳" : If uu = False Then s = s + "{o" Else s = s + "`*"
                Case "÷" : s = s + "./"
                Case "＝", "﹦" : s = s + " .k "
                Case "／", "∕" : s = s + " / "
                Case "＜", "﹤" : s = s + " ""k "
                Case "＞", "﹥" : s = s + " .1 "
                Case "％" : s = s + "`0"
                Case "≠" : s = s + " /.k "
                Case "≦" : s = s + " ""k: "
                Case "≧" : s = s + " .1: "
                Case "∵" : s = s + " `/ "
                Case "∴" : s = s + " ,* "
                Case "∞" : s = s + ",="
                Case "～" : s = s + "`:"
                Case "∩" : s = s + ".%"
                Case "∪" : s = s + ".+"
                Case "⊥" : s = s + "$p"
                Case "∠" : s = s + "${ "
                Case ChrW(&HF6B1) : s = s + "{#a0"
                Case ChrW(&HF6B2) : s = s + "{#b0"
                Case ChrW(&HF6B3) : s = s + "{#c0"
                Case ChrW(&HF6B4) : s = s + "{#d0"
                Case ChrW(&HF6B5) : s = s + "{#e0"
                Case ChrW(&HF6B6) : s = s + "{#f0"
                Case ChrW(&HF6B7) : s = s + "{#g0"
                Case ChrW(&HF6B8) : s = s + "{#h0"
                Case ChrW(&HF6B9) : s = s + "{#i0"
                Case ChrW(&HF6BA) : s = s + "{#aj0"
                Case ChrW(&HF6BB) : s = s + "(1) "
                Case ChrW(&HF6BC) : s = s + "(2) "
                Case ChrW(&HF6BD) : s = s + "(3) "
                Case ChrW(&HF6BE) : s = s + "(4) "
                Case ChrW(&HF6BF) : s = s + "(5) "
                Case ChrW(&HF6C0) : s = s + "(6) "
                Case ChrW(&HF6C1) : s = s + "(7) "
                Case ChrW(&HF6C2) : s = s + "(8) "
                Case ChrW(&HF6C3) : s = s + "(9) "
                Case ChrW(&HF6C4) : s = s + "(10) "
                ' Initials map one-to-one with no look-ahead, and some codes are shared: ㄍ and ㄐ
                ' both give "k", ㄑ and ㄘ both "j", ㄒ and ㄙ both "e".
                Case "ㄅ" : s = s + "o"
                Case "ㄆ" : s = s + "p"
                Case "ㄇ" : s = s + "m"
                Case "ㄈ" : s = s + "q"
                Case "ㄉ" : s = s + "d"
                Case "ㄊ" : s = s + "f"
                Case "ㄋ" : s = s + "n"
                Case "ㄌ" : s = s + "c"
                Case "ㄍ" : s = s + "k"
                Case "ㄎ" : s = s + "l"
                Case "ㄏ" : s = s + "r"
                Case "ㄐ" : s = s + "k"
                Case "ㄑ" : s = s + "j"
                Case "ㄒ" : s = s + "e"
                Case "ㄓ" : s = s + "a"
                Case "ㄔ" : s = s + "b"
                Case "ㄕ" : s = s + "i"
                Case "ㄖ" : s = s + "g"
                Case "ㄗ" : s = s + "h"
                Case "ㄘ" : s = s + "j"
                Case "ㄙ" : s = s + "e"
                ' If the next character is in MM, one code from A plus a space is appended and i
                ' skips that final. For example, with ㄧ then ㄤ, InStr(MM, "ㄤ") = 9, so A's 9th
                ' character is used. Otherwise ㄧ alone gives "*".
                Case "ㄧ" : If InStr(MM, kind) > 0 Then s = s + Mid(A, InStr(MM, kind), 1) + " " : i = i + 1 Else s = s + "*"
                ' The same merge is done for ㄨ through NN and B. For example, ㄨ then ㄟ is at
                ' position 4 of NN and takes B's 4th character. A lone ㄨ gives "/".
                Case "ㄨ" : If InStr(NN, kind) > 0 Then s = s + Mid(B, InStr(NN, kind), 1) + " " : i = i + 1 Else s = s + "/"
                ' ㄩ merges only with the four finals in NNN, taking the matching character of N;
                ' otherwise it gives "|".
                Case "ㄩ" : If InStr(NNN, kind) > 0 Then s = s + Mid(N, InStr(NNN, kind), 1) + " " : i = i + 1 Else s = s + "|"
                Case "ㄚ" : s = s + ">"
                Case "ㄛ" : s = s + "<"
                Case "ㄜ" : s = s + "!"
                Case "ㄝ" : s = s + "5"
                Case "ㄞ" : s = s + "w"
                Case "ㄟ" : s = s + "0"
                Case "ㄠ" : s = s + "%"
                Case "ㄡ" : s = s + "("
                Case "ㄢ" : s = s + "v"
                Case "ㄣ" : s = s + "u"
                Case "ㄤ" : s = s + "x"
                Case "ㄥ" : s = s + "z"
                Case "ㄦ" : s = s + ":"
                ' Tone marks append one code after whatever the preceding symbols produced; only ˇ
                ' looks at other state.
                Case "˙" : s = s + "a"
                Case "ˊ" : s = s + "1"
                ' The third tone picks between two codes depending on whether qq is found in the
                ' listed finals and medials.
                Case "ˇ" : If InStr("ㄚㄛㄜㄝㄞㄟㄠㄡㄢㄣㄤㄥㄦㄧㄨㄩ", qq) > 0 Then s = s + "`" Else s = s + "5>"
                Case "ˋ" : s = s + """"
                ' Each capital Greek letter reuses its lowercase code with "," inserted after the
                ' leading "."; for example, α gives ".a" and Α gives ".,a".
                Case "Α" : s = s + ".,a"
                Case "Β" : s = s + ".,b"
                Case "Γ" : s = s + ".,g"
                Case "Δ" : s = s + ".,d"
                Case "Ε" : s = s + ".,e"
                Case "Ζ" : s = s + ".,z"
                Case "Η" : s = s + ".,:"
                Case "Θ" : s = s + ".,?"
                Case "Ι" : s = s + ".,i"
                Case "Κ" : s = s + ".,k"
                Case "Λ" : s = s + ".,l"
                Case "Μ" : s = s + ".,m"
                Case "Ν" : s = s + ".,n"
                Case "Ξ" : s = s + ".,x"
                Case "Ο" : s = s + ".,o"
                Case "Π" : s = s + ".,p"
                Case "Ρ" : s = s + ".,r"
                Case "Σ" : s = s + ".,s"
                Case "Τ" : s = s + ".,t"
                Case "Υ" : s = s + ".,u"
                Case "Φ" : s = s + ".,f"
                Case "Χ" : s = s + ".,&"
                Case "Ψ" : s = s + ".,y"
                Case "Ω" : s = s + ".,w"
                Case "α" : s = s + ".a"
                Case "β" : s = s + ".b"
                Case "γ" : s = s + ".g"
                Case "δ" : s = s + ".d"
                Case "ε" : s = s + ".e"
                Case "ζ" : s = s + ".z"
                Case "η" : s = s + ".:"
                Case "θ" : s = s + ".?"
                Case "ι" : s = s + ".i"
                Case "κ" : s = s + ".k"
                Case "λ" : s = s + ".l"
                Case "μ" : s = s + ".m"
                Case "ν" : s = s + ".n"
                Case "ξ" : s = s + ".x"
                Case "ο" : s = s + ".o"
                Case "π" : s = s + ".p"
                Case "ρ" : s = s + ".r"
                Case "σ" : s = s + ".s"
                Case "τ" : s = s + ".t"
                Case "υ" : s = s + ".u"
                Case "φ" : s = s + ".f"
                Case "χ" : s = s + ".&"
                Case "ψ" : s = s + ".y"
                Case "ω" : s = s + ".w"
                Case "﹒" : s = s + "-"
                Case "｜", "︱", "︳" : s = s + " _ "
                Case "-" : s = s + "-"
                Case "﹍", "﹎" : s = s + "'''"
                Case "＃", "﹟" : s = s + ".#"
                Case "＆", "﹠" : s = s + "_&"
                Case "＄", "﹩" : s = s$ + ""
                Case "√" : s = s + " >} "
                Case "≒" : s = s + " "".k%*<*} "
                Case "≡" : s = s + "_l"
                Case "℉" : s = s + "~.* ;,f "
                Case "℃" : s = s + "~.* ;,c "
                Case "﹪" : s = s + "`0"
                Case "﹫" : s = s + "`a"
                Case "°" : s = s + "~.* "
                ' Roman numerals spell their letters, with a single "," before one-letter numerals
                ' and ",," before multi-letter ones; for example, Ⅴ gives ",v" and Ⅳ gives ",,iv".
                Case "Ⅰ" : s = s + ",i"
                Case "Ⅱ" : s = s + ",,ii"
                Case "Ⅲ" : s = s + ",,iii"
                Case "Ⅳ" : s = s + ",,iv"
                Case "Ⅴ" : s = s + ",v"
                Case "Ⅵ" : s = s + ",,vi"
                Case "Ⅶ" : s = s + ",,vii"
                Case "Ⅷ" : s = s + ",,viii"
                Case "Ⅸ" : s = s + ",,ix"
                Case "Ⅹ" : s = s + ",x"
                Case "￠" : s = s + "`c"
                Case "￡" : s = s + "`l"
                ' Unit signs expand to their letter spellings; ㎡ also appends "~2 ", and ㏎ takes
                ' the ",," prefix.
                Case "㏕" : s = s + "mil"
                Case "㎜" : s = s + "mm"
                Case "㎝" : s = s + "cm"
                Case "㎞" : s = s + "km"
                Case "㏎" : s = s + ",,km"
                Case "㎡" : s = s + "m~2 "
                Case "㎎" : s = s + "mg"
                Case "㎏" : s = s + "kg"
                Case "㏄" : s = s + "cc"
                Case "㏒" : s = s + "log "
                Case "㏑" : s = s + "ln"
                ' Any character without a case, such as a Chinese character, an ASCII letter, a
                ' digit or a space, is appended as it is.
                Case Else
                    s = s + u
            End Select
        Next
        ' The two padding spaces are never visited, so the only spaces in the result are copied
        ' ones and those the cases add.
        Return s
    End Function
End Module
