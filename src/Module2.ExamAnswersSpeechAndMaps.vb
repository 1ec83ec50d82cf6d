' Reformats pasted exam text so each question is followed by its answer label, and converts coded
' input text into Chinese punctuation, digits and syllables, or rewrites text through two
' module-level map strings. The three Test2Ans functions share one pipeline. They normalize
' full-width characters and whitespace, write the text to TEMP.txt in the temp folder, read it
' back line by line, and move a leading answer token after the question. All three reuse the same
' temp file name, so their calls must not overlap. Brl2SpeechMan scans its input with a
' hand-advanced index. ApplyPhoneticSubstitutions and ConvertPhoneticToBraille walk
' ChineseToPhoneticMap and ChineseToBrailleMap.
Partial Module Module2
    Public Function Test2AnsB(txt As String) As String
        Dim s As String = ""
        Dim i, j As Integer
        ' Full-width space, parentheses and letters A–E are folded to ASCII first, so the
        ' answer-letter test in the read loop sees plain letters.
        txt = txt.Replace(vbTab, " ")
        txt = txt.Replace(vbCr, "")
        txt = txt.Replace("　", " ")
        txt = txt.Replace("（", "(")
        txt = txt.Replace("）", ")")
        txt = txt.Replace("Ａ", "A")
        txt = txt.Replace("Ｂ", "B")
        txt = txt.Replace("Ｃ", "C")
        txt = txt.Replace("Ｄ", "D")
        txt = txt.Replace("Ｅ", "E")
        txt = txt.Replace("(Ａ)", "(A)")
        txt = txt.Replace("(Ｂ)", "(B)")
        txt = txt.Replace("(Ｃ)", "(C)")
        txt = txt.Replace("(Ｄ)", "(D)")
        txt = txt.Replace("(Ｅ)", "(E)")

        ' Each pass removes one space before and one after every line feed, so up to ten leading
        ' or trailing spaces per line are trimmed and blank lines become runs of bare line feeds.
        For i = 1 To 10
            txt = txt.Replace(" " & vbLf, vbLf)
            txt = txt.Replace(vbLf & " ", vbLf)
        Next

        ' Each pass turns every non-overlapping triple of line feeds into two without rescanning,
        ' so a run of six goes 6→4→3→2 over three passes.
        txt = txt.Replace(vbLf & vbLf & vbLf, vbLf & vbLf)
        txt = txt.Replace(vbLf & vbLf & vbLf, vbLf & vbLf)
        txt = txt.Replace(vbLf & vbLf & vbLf, vbLf & vbLf)
        txt = txt.Replace(vbLf & vbLf & vbLf, vbLf & vbLf)
        txt = txt.Replace(vbLf & vbLf & vbLf, vbLf & vbLf)
        ' Paragraph breaks are parked as "\\", lone line feeds inside a question become "\", then
        ' the paragraph breaks are restored, so each line of the temp file holds one whole
        ' question.
        txt = txt.Replace(vbLf & vbLf, "\\")
        txt = txt.Replace(vbLf, "\")
        txt = txt.Replace("\\", vbLf & vbLf)

        ' The file name is fixed, so all three answer formatters overwrite the same temp file.
        Dim TMP1 As String = IO.Path.Combine(IO.Path.GetTempPath(), "TEMP.txt")
        Dim fn As Integer = FreeFile()
        ' File number fn is used for both the write and the read-back. Writing and re-reading the
        ' text lets LineInput split it into one question per line.
        FileOpen(fn, TMP1, OpenMode.Output)
        Print(fn, txt)
        FileClose(fn)
        FileOpen(fn, TMP1, OpenMode.Input)

        While Not EOF(fn)
            Dim s1 As String = LineInput(fn)
            ' Lines of five characters or fewer pass through unchanged.
            If s1.Length > 5 Then
                Dim s2 As String = Mid(s1, 1, 1)
                ' i is nonzero only when the line starts with A–F or 全, and j is the first space,
                ' which must fall within the first five characters.
                i = InStr("ABCDEF全", s2)
                j = InStr(s1, " ")
                If i > 0 And j > 0 And j < 6 Then
                    ' Example: "AB The sky is blue" gives j = 3, so the line becomes "The sky is
                    ' blue", a line feed, then the answer label followed by "AB " (the prefix
                    ' keeps its trailing space).
                    s1 = Mid(s1, j + 1, s1.Length - j) & vbLf & "  解答：" & Mid(s1, 1, j)
                End If
            End If
            ' Every line, changed or not, is appended with a line feed, so the result ends with
            ' one.
            s = s & s1 & vbLf
        End While
        FileClose(fn)


        ' Restores the in-question line breaks that were parked as "\" before the temp write; any
        ' backslash already present in the input also becomes a line feed here.
        s = s.Replace("\", vbLf)

        Return s
    End Function
    ''' <summary>
    ''' Uses the same normalization and temp-file round trip as Test2AnsB, but keeps single line
    ''' breaks and finds the answer by a digit after a space rather than by a leading letter, then
    ''' passes the result to STautoTEST.
    ''' </summary>
    Public Function Test2AnsC(txt As String) As String
        Dim s As String = ""
        Dim v As String
        Dim i As Integer
        txt = txt.Replace(vbTab, " ")
        txt = txt.Replace(vbCr, "")
        txt = txt.Replace("　", " ")
        txt = txt.Replace("（", "(")
        txt = txt.Replace("）", ")")
        txt = txt.Replace("Ａ", "A")
        txt = txt.Replace("Ｂ", "B")
        txt = txt.Replace("Ｃ", "C")
        txt = txt.Replace("Ｄ", "D")
        txt = txt.Replace("Ｅ", "E")
        txt = txt.Replace("(Ａ)", "(A)")
        txt = txt.Replace("(Ｂ)", "(B)")
        txt = txt.Replace("(Ｃ)", "(C)")
        txt = txt.Replace("(Ｄ)", "(D)")
        txt = txt.Replace("(Ｅ)", "(E)")

        For i = 1 To 10
            ' Collapsing double spaces here means the split below sees at most one space between
            ' the answer prefix and the question number.
            txt = txt.Replace("  ", " ")
            txt = txt.Replace(" " & vbLf, vbLf)
            txt = txt.Replace(vbLf & " ", vbLf)
        Next

        txt = txt.Replace(vbLf & vbLf & vbLf, vbLf & vbLf)
        txt = txt.Replace(vbLf & vbLf & vbLf, vbLf & vbLf)
        txt = txt.Replace(vbLf & vbLf & vbLf, vbLf & vbLf)
        txt = txt.Replace(vbLf & vbLf & vbLf, vbLf & vbLf)
        txt = txt.Replace(vbLf & vbLf & vbLf, vbLf & vbLf)


        Dim TMP1 As String = IO.Path.Combine(IO.Path.GetTempPath(), "TEMP.txt")
        Dim fn As Integer = FreeFile()
        FileOpen(fn, TMP1, OpenMode.Output)
        Print(fn, txt)
        FileClose(fn)
        FileOpen(fn, TMP1, OpenMode.Input)

        While Not EOF(fn)
            Dim s1 As String = LineInput(fn)
            If s1.Length > 5 Then
                ' The search starts at position 3, so a space in the first two characters is
                ' skipped; v is the character right after the found space.
                i = InStr(3, s1, " ")
                v = Mid(s1, i + 1, 1)
                ' Example: "(A) 1. Which..." gives i = 4 and v = "1", so the line becomes "1.
                ' Which...", a line feed, then the label with "(A) ". When no space is found i is
                ' 0, and the i > 0 test keeps the line unchanged.
                If i > 0 And InStr("1234567890", v) > 0 Then
                    s1 = Mid(s1, i + 1, s1.Length - i) & vbLf & "  解答：" & Mid(s1, 1, i)
                End If
            End If
            s = s & s1 & vbLf
        End While
        FileClose(fn)

        s = STautoTEST(s)

        Return s
    End Function
    ''' <summary>
    ''' Performs the same steps as Test2AnsC, with TT in place of v.
    ''' </summary>
    Public Function Test2AnsD(txt As String) As String
        Dim s As String = ""
        Dim TT As String
        Dim i As Integer
        txt = txt.Replace(vbTab, " ")
        txt = txt.Replace(vbCr, "")
        txt = txt.Replace("　", " ")
        txt = txt.Replace("（", "(")
        txt = txt.Replace("）", ")")
        txt = txt.Replace("Ａ", "A")
        txt = txt.Replace("Ｂ", "B")
        txt = txt.Replace("Ｃ", "C")
        txt = txt.Replace("Ｄ", "D")
        txt = txt.Replace("Ｅ", "E")
        txt = txt.Replace("(Ａ)", "(A)")
        txt = txt.Replace("(Ｂ)", "(B)")
        txt = txt.Replace("(Ｃ)", "(C)")
        txt = txt.Replace("(Ｄ)", "(D)")
        txt = txt.Replace("(Ｅ)", "(E)")
        For i = 1 To 10
            txt = txt.Replace("  ", " ")
            txt = txt.Replace(" " & vbLf, vbLf)
            txt = txt.Replace(vbLf & " ", vbLf)
        Next

        txt = txt.Replace(vbLf & vbLf & vbLf, vbLf & vbLf)
        txt = txt.Replace(vbLf & vbLf & vbLf, vbLf & vbLf)
        txt = txt.Replace(vbLf & vbLf & vbLf, vbLf & vbLf)
        txt = txt.Replace(vbLf & vbLf & vbLf, vbLf & vbLf)
        txt = txt.Replace(vbLf & vbLf & vbLf, vbLf & vbLf)


        Dim TMP1 As String = IO.Path.Combine(IO.Path.GetTempPath(), "TEMP.txt")
        Dim fn As Integer = FreeFile()
        FileOpen(fn, TMP1, OpenMode.Output)
        Print(fn, txt)
        FileClose(fn)
        FileOpen(fn, TMP1, OpenMode.Input)

        While Not EOF(fn)
            Dim s1 As String = LineInput(fn)
            If s1.Length > 5 Then
                i = InStr(3, s1, " ")
                TT = Mid(s1, i + 1, 1)
                If i > 0 And InStr("1234567890", TT) > 0 Then
                    s1 = Mid(s1, i + 1, s1.Length - i) & vbLf & "  解答：" & Mid(s1, 1, i)
                End If
            End If
            s = s & s1 & vbLf
        End While
        FileClose(fn)

        s = STautoTEST(s)

        Return s
    End Function
    ''' <summary>
    ''' Walks TXT one character at a time and emits Chinese punctuation, digits or BrailleToPhonetic
    ''' syllables. With PH true, punctuation is written as its spoken name plus a space and a space
    ''' becomes 控; otherwise the printed mark is written. The loop index i is advanced inside the
    ''' body to consume multi-character sequences.
    ''' </summary>
    Public Function Brl2SpeechMan(TXT As String, PH As Boolean) As String
        Dim initials, rhymes, tones As String
        Dim s1 As String
        Dim i, j As Integer
        ' point records that an opening bracket was emitted, so the next word-final "o" closes it
        ' instead of being read as a question mark.
        Dim point As Short = 0
        s1 = ""
        ' These three strings act as character sets. A syllable is an initials character, a rhymes
        ' character and a tones character, or just a rhyme and a tone.
        initials = "opmqdfncklrkjeabighje"
        rhymes = "><!5w0%(vuxz:*/|)0+5{st?.y937$}=_&8~46"
        tones = "'1`""a"


        For i = 1 To Len(TXT)
            Dim ok1 As Boolean = False
            Dim ok2 As Boolean = False
            Dim nok As Boolean = False
            Select Case Mid(TXT, i, 1)
                Case " "
                    If PH Then
                        s1 = s1 & "控"
                    Else
                        s1 = s1 & " "
                    End If
                ' A "#" starts a number that runs to the next space: a–j give 1–9 and 0, digits
                ' pass through, and "+", "-", "`*" and "./" become arithmetic words.
                Case "#"
                    For j = i + 1 To Len(TXT)
                        Select Case Mid(TXT, j, 1)
                            Case " "
                                s1 = s1 & " "
                                Exit For
                            Case "a"
                                s1 = s1 & "1"
                            Case "b"
                                s1 = s1 & "2"
                            Case "c"
                                s1 = s1 & "3"
                            Case "d"
                                s1 = s1 & "4"
                            Case "e"
                                s1 = s1 & "5"
                            Case "f"
                                s1 = s1 & "6"
                            Case "g"
                                s1 = s1 & "7"
                            Case "h"
                                s1 = s1 & "8"
                            Case "i"
                                s1 = s1 & "9"
                            Case "j"
                                s1 = s1 & "0"
                            Case "1"
                                s1 = s1 & "1"
                            Case "2"
                                s1 = s1 & "2"
                            Case "3"
                                s1 = s1 & "3"
                            Case "4"
                                ' A "4" directly after a letter digit is read as a decimal point,
                                ' so "#a4e " yields "1點 5 ".
                                If InStr("abcdefghij", Mid(TXT, j - 1, 1)) > 0 Then
                                    s1 = s1 & "點 "
                                Else
                                    s1 = s1 & "4"
                                End If
                            Case "5"
                                s1 = s1 & "5"
                            Case "6"
                                s1 = s1 & "6"
                            Case "7"
                                s1 = s1 & "7"
                            Case "8"
                                s1 = s1 & "8"
                            Case "9"
                                s1 = s1 & "9"
                            Case "0"
                                s1 = s1 & "0"
                            Case "+"
                                s1 = s1 & "加"
                            Case "-"
                                s1 = s1 & "減"
                            Case "`"
                                If Mid(TXT, j + 1, 1) = "*" Then
                                    s1 = s1 & "成"
                                    j = j + 1
                                End If
                            Case "."
                                If Mid(TXT, j + 1, 1) = "/" Then
                                    s1 = s1 & "除"
                                    j = j + 1
                                End If
                            Case "o"
                                If PH Then
                                    s1 = s1 & "後括弧 "
                                End If

                            Case Else
                                s1 = s1 & " "
                        End Select
                    Next
                    ' j sits on the terminating space, or one past the end, so i = j - 1 lets Next
                    ' land on that space.
                    i = j - 1
                Case "-"
                    ' "-2" is a closing quote and both characters are consumed; "---" ends the
                    ' whole conversion and drops the rest of TXT.
                    If Mid(TXT, i + 1, 1) = "2" Then
                        If PH Then
                            s1 = s1 & "後引號 "
                        Else
                            s1 = s1 & "」"
                        End If
                        i = i + 1
                    Else
                        If Mid(TXT, i, 3) = "---" Then Exit For
                        If PH Then
                            s1 = s1 & "句號 "
                        Else
                            s1 = s1 & "。"
                        End If

                    End If
                Case "l"
                    ' "l" counts as an exclamation mark only at the end, before a space or before
                    ' "-"; i + 1 also consumes the following character.
                    If i = Len(TXT) Or Mid(TXT, i + 1, 1) = " " Or Mid(TXT, i + 1, 1) = "-" Then
                        If PH Then
                            s1 = s1 & "驚嘆號 "
                        Else
                            s1 = s1 & "！"
                        End If
                        i = i + 1
                    End If
                Case "2"
                    If PH Then
                        s1 = s1 & "逗號 "
                    Else
                        s1 = s1 & "，"
                    End If
                Case ","
                    If Mid(TXT, i + 1, 1) = "-" Then
                        If PH Then
                            s1 = s1 & "書名號 "
                        Else
                            s1 = s1 & "，"
                        End If
                        i = i + 1
                    Else
                        If PH Then
                            s1 = s1 & "頓號 "
                        Else
                            s1 = s1 & "、"
                        End If
                    End If
                Case ";"
                    ' The character after ";" picks the mark: "-" gives an opening quote, ";" a
                    ' proper-name mark (printed as a comma), and anything else a semicolon. The
                    ' two-character forms consume both characters.
                    Select Case Mid(TXT, i + 1, 1)
                        Case "-"
                            If PH Then
                                s1 = s1 & "前引號 "
                            Else
                                s1 = s1 & "「"
                            End If
                            i = i + 1
                        Case ";"
                            If PH Then
                                s1 = s1 & "私名號 "
                            Else
                                s1 = s1 & "，"
                            End If
                            i = i + 1
                        Case Else
                            If PH Then
                                s1 = s1 & "分號 "
                            Else
                                s1 = s1 & "；"
                            End If
                    End Select
                Case "{"
                    ' A "{" followed by a tone character emits nothing here, "{o" is a reading
                    ' mark, and any other follower opens a bracket and sets point. When "{" is
                    ' last, Mid returns "" and InStr of an empty search string returns 1, so
                    ' nothing is emitted.
                    If InStr("'1@`""a", Mid(TXT, i + 1, 1)) = 0 Then
                        If Mid(TXT, i + 1, 1) = "o" Then
                            If PH Then
                                s1 = s1 & "精讀號 "
                            Else
                                s1 = s1 & "◎"
                            End If
                            i = i + 1
                        Else

                            If PH Then
                                s1 = s1 & "前括弧 "
                            Else
                                s1 = s1 & "（"
                            End If
                            point = 1
                        End If
                    End If
                Case """"
                    ' A double quote followed by "1" is a dash; followed by two more double quotes
                    ' it is an ellipsis, and all three are consumed.
                    If Mid(TXT, i + 1, 1) = "1" Then
                        If PH Then
                            s1 = s1 & "破折號 "
                        Else
                            s1 = s1 & "－－"
                        End If
                        i = i + 1
                    Else
                        If Mid(TXT, i + 1, 2) = """""" Then
                            If PH Then
                                s1 = s1 & "刪節號 "
                            Else
                                s1 = s1 & "…"
                            End If
                            i = i + 2
                        End If
                    End If
                Case "o"
                    ' Example: after "{", a word-final "o" with point = 1 emits a closing bracket
                    ' and clears point; without an open bracket the same "o" emits a question
                    ' mark.
                    If (i = Len(TXT)) Or Mid(TXT, i + 1, 1) = " " Then
                        If (point = 1) Then
                            If PH Then
                                s1 = s1 & "後括號 "
                            Else
                                s1 = s1 & "）"
                            End If
                            point = 0
                        Else
                            If PH Then
                                s1 = s1 & "問號 "
                            Else
                                s1 = s1 & "？"
                            End If
                        End If
                    End If
                Case Else
                    nok = True
            End Select

            ' Mid past the end returns "", and InStr of an empty search string returns 1, so the
            ' length test is what stops a match in the last characters. After a three-character
            ' match, i moves to its last cell, and the two-character check below then starts from
            ' that character in the same pass.
            If InStr(initials, Mid(TXT, i, 1)) > 0 And InStr(rhymes, Mid(TXT, i + 1, 1)) > 0 And InStr(tones, Mid(TXT, i + 2, 1)) > 0 And i <= Len(TXT) - 2 Then
                s1 = s1 & BrailleToPhonetic(Mid(TXT, i, 3))
                i = i + 2
                ok1 = True
            End If
            If InStr(rhymes, Mid(TXT, i, 1)) > 0 And InStr(tones, Mid(TXT, i + 1, 1)) > 0 And i <= Len(TXT) - 1 Then
                s1 = s1 & BrailleToPhonetic(Mid(TXT, i, 2))
                i = i + 1
                ok2 = True
            End If

            If ok1 = False And ok2 = False And nok = False Then
                If i = 10000 Then
                    j = InStr(i, " ", TXT)


                    If j > 0 Then
                        s1 = s1 & Mid(TXT, i, j - i + 1)
                    Else
                        j = TXT.Length
                        s1 = s1 & Mid(TXT, i, j - i + 1)
                    End If
                    i = j
                End If
            End If
        Next
        Brl2SpeechMan = s1
    End Function
    ''' <summary>
    ''' Reads ChineseToPhoneticMap as entries of the form from\to| and applies them in order with
    ''' String.Replace, so an earlier entry's output can be rewritten by a later entry.
    ''' </summary>
    Public Function ApplyPhoneticSubstitutions(Txt As String) As String
        Dim ii, en, pt As Integer
        ii = 1
        pt = 1
        Dim S1, S2 As String

        Txt = Txt.Replace("沼", "找")
        Txt = Txt.Replace("%", "％")
        Do While pt > 0
            ' ii is the start of the current entry, en the next "\" and pt the next "|" after it.
            ' A hypothetical entry "甲\乙|" at ii = 1 gives en = 2 and pt = 4, so S1 = "甲" and S2 =
            ' "乙".
            en = InStr(ii + 1, ChineseToPhoneticMap, "\")
            pt = InStr(ii + 1, ChineseToPhoneticMap, "|")
            ' An entry whose "|" comes before its "\" is skipped, but ii still moves past that
            ' "|".
            If pt > 0 And pt > en And en > ii Then

                S1 = Mid(ChineseToPhoneticMap, ii, en - ii)
                S2 = Mid(ChineseToPhoneticMap, en + 1, pt - en - 1)
                Txt = Txt.Replace(S1, S2)
            End If
            ii = pt + 1
            ' The loop stops once either delimiter is no longer found, so text after the last "|"
            ' is ignored.
            If en < 1 Or pt < 1 Then Exit Do
        Loop

        Return Txt
    End Function
    ''' <summary>
    ''' Replaces each character found in ChineseToBrailleMap with the three characters stored after
    ''' it and copies everything else unchanged.
    ''' </summary>
    Public Function ConvertPhoneticToBraille(Txt As String) As String
        Dim Kk As String = ""
        Dim S1, S2 As String
        Dim leng, i, iend As Integer
        leng = Txt.Length
        For i = 1 To leng
            S1 = Mid(Txt, i, 1)
            ' Only characters that compare greater than "~" are looked up; all others are copied
            ' as they are.
            If S1 > "~" Then
                ' The map is searched for the first occurrence of the character, and the next
                ' three characters are taken as its code, so each key is expected to be followed
                ' by exactly three code characters.
                iend = InStr(ChineseToBrailleMap, S1)
                If iend > 0 Then
                    S2 = Mid(ChineseToBrailleMap, iend + 1, 3)
                    Kk = Kk & S2
                Else
                    Kk = Kk & S1
                End If
            Else
                Kk = Kk & S1
            End If
        Next

        Return Kk
    End Function
End Module
