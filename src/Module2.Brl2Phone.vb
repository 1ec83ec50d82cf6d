' Converts a string of ASCII codes into Zhuyin phonetic symbols, tone marks and full-width Chinese
' punctuation in a single left-to-right scan. Each character goes through one large Select Case.
' Many cases look at the next character, or for "a" the previous one, and advance the loop index
' to consume a two- or three-character code. A "#" hands control to a nested loop that converts
' digits until a space. The only state carried between characters is only_one, which pairs an
' opening "（" with a later closing "）".
Partial Module Module2
    Public Function Brl2Phone(ByVal txt As String) As String
        ' Any runtime error jumps to FINISH, so the caller gets whatever was converted before the
        ' error.
        On Error GoTo FINISH
        Dim Sresult As String
        ' only_one is 1 while a "（" emitted by "{" is still open; the next "o" that ends a word
        ' then closes it.
        Dim i As Integer, only_one As Integer = 0, count As Integer
        Dim tempChar As String, next_char As String, After_char As String
        Sresult = ""
        ' The body advances i itself to skip characters it has already consumed as part of a
        ' multi-character code. Mid beyond the end of txt returns an empty string, so lookaheads
        ' at the last character fall through to the Else branches.
        For i = 1 To Len(txt)
            tempChar = Mid(txt, i, 1)
            Select Case tempChar
                Case " " : Sresult = Sresult + "　" ' 空格鍵
                ' Number mode converts the characters after "#" in a nested loop. Example: "#ab4c"
                ' gives "數１２. ３", because the "4" follows the digit letter "b" and becomes a
                ' decimal point.
                Case "#" : Sresult = Sresult & "數"
                    'count :如果數字已到達最末項應停止迴圈，否則會產生亂碼     2009/6/2
                    For count = i + 1 To Len(txt)
                        After_char = Mid(txt, count, 1)
                        Select Case After_char
                            ' A space leaves number mode with count still on the space. Other
                            ' characters run the loop to Len(txt) + 1.
                            Case " " : Sresult = Sresult & "  " : Exit For
                            Case "a" : Sresult = Sresult & "１"
                            Case "b" : Sresult = Sresult & "２"
                            Case "c" : Sresult = Sresult & "３"
                            Case "d" : Sresult = Sresult & "４"
                            Case "e" : Sresult = Sresult & "５"
                            Case "f" : Sresult = Sresult & "６"
                            Case "g" : Sresult = Sresult & "７"
                            Case "h" : Sresult = Sresult & "８"
                            Case "i" : Sresult = Sresult & "９"
                            Case "j" : Sresult = Sresult & "０"
                            Case "1" : Sresult = Sresult & "1"
                            Case "2" : Sresult = Sresult & "2"
                            Case "3" : Sresult = Sresult & "3"
                            Case "4"
                                ' count is at least i + 2 here, so count - 1 never drops below 1.
                                If InStr("abcdefghij", Mid(txt, count - 1, 1), CompareMethod.Binary) > 0 Then
                                    Sresult = Sresult & ". "
                                Else
                                    Sresult = Sresult + "4"
                                End If
                            Case "5" : Sresult = Sresult & "5"
                            Case "6" : Sresult = Sresult & "6"
                            Case "7" : Sresult = Sresult & "7"
                            Case "8" : Sresult = Sresult & "8"
                            Case "9" : Sresult = Sresult & "9"
                            Case "0" : Sresult = Sresult & "0"
                            Case "+" : Sresult = Sresult & "＋" '通常不會連一起用http://www.moe.gov.tw/chinese/app201-n.doc   2009/6/2
                            Case "-" : Sresult = Sresult & "－" '通常不會連一起用     2009/6/2
                            Case "`"
                                ' The "*" is consumed by bumping count. A backtick not followed by
                                ' "*" adds nothing.
                                If Mid(txt, count + 1, 1) = "*" Then Sresult = Sresult + "×" : count = count + 1
                            Case "."
                                If Mid(txt, count + 1, 1) = "/" Then Sresult = Sresult & "÷" : count = count + 1        '除
                            ' Anything not listed is copied through unchanged while in number
                            ' mode.
                            Case Else : Sresult = Sresult & Mid(txt, count, 1)
                        End Select
                    Next count
                    ' With count - 1, the outer Next lands on the terminating space, so that space
                    ' is also handled by the outer Select. If no space was found, i becomes
                    ' Len(txt) and the outer loop ends.
                    i = count - 1  ''跳出數字轉換迴圈     2009/6/2
                ' "-2" is read as one code giving "」"; a lone "-" gives "。".
                Case "-" : If Mid(txt, i + 1, 1) = "2" Then
                        Sresult = Sresult & "」" : i = i + 1
                    Else
                        Sresult = Sresult & "。"
                    End If

                Case "2" : Sresult = Sresult & "，"
                ' ",-" consumes both characters; "," alone gives "﹑".
                Case "," : If Mid(txt, i + 1, 1) = "-" Then
                        Sresult = Sresult & "書名"
                        i = i + 1
                    Else
                        Sresult = Sresult & "﹑"
                    End If
                ' ";-" opens "「" and ";;" gives "私名", each consuming the second character.
                Case ";"
                    next_char = Mid(txt, i + 1, 1)
                    Select Case next_char
                        Case "-" : Sresult = Sresult + "「" : i = i + 1
                        Case ";" : Sresult = Sresult + "私名" : i = i + 1
                        Case Else : Sresult = Sresult & "；"
                    End Select

                ' Before a tone character ("'", "1", "@", "`" or a quote), "{" is a final "∣ㄠ" and
                ' the tone is left for the next pass. "{o" is "◎". Otherwise "{" opens a
                ' parenthesis and sets only_one.
                Case "{" : If InStr("'1@`""", Mid(txt, i + 1, 1), CompareMethod.Binary) > 0 Then
                        Sresult = Sresult + "∣ㄠ"
                    ElseIf Mid(txt, i + 1, 1) = "o" Then
                        Sresult = Sresult + "◎" : i = i + 1
                    Else
                        Sresult = Sresult + "（"
                        only_one = 1
                    End If  ''跳出標楷體括號迴圈
                Case "" : Sresult = Sresult & ""  ''避免出現錯誤而當機
                Case "'" : Sresult = Sresult & "　"
                ' Tone marks are followed by an ASCII space; "1" is the rising tone, "@" and "`"
                ' the dipping tone, and a quote the falling tone.
                Case "1" : Sresult = Sresult & "ˊ "
                Case "@" : If Mid(txt, i + 1, 1) = "#" Then
                        Sresult = Sresult + "※"
                        i = i + 1
                    Else : Sresult = Sresult & "ˇ "
                    End If

                Case "`" : If Mid(txt, i + 1, 1) = "#" Then
                        Sresult = Sresult + "※"
                        i = i + 1
                    Else : Sresult = Sresult & "ˇ "
                    End If
                ' A quote followed by "1" gives "破折". Three quotes in a row give "刪節", consuming
                ' the two extra quotes.
                Case """" : If Mid(txt, i + 1, 1) = "1" Then
                        Sresult = Sresult & "破折"
                        i = i + 1
                    ElseIf Mid(txt, i + 1, 2) = """""" Then
                        Sresult = Sresult & "刪節"
                        i = i + 2
                    Else
                        Sresult = Sresult & "ˋ "
                    End If  ''刪節號 或 破折號
                ' An "o" at the end of the text or before a space is punctuation. It closes an
                ' open "（" and clears only_one, or else gives "？". Anywhere else it is the initial
                ' "ㄅ".
                Case "o" : If i = Len(txt) Or Mid(txt, i + 1, 1) = " " Then
                        If only_one = 1 Then Sresult = Sresult + "）" : only_one = 0 Else : Sresult = Sresult + "？"
                    Else
                        Sresult = Sresult + "ㄅ"
                    End If

                Case "p" : Sresult = Sresult + "ㄆ"
                Case "m" : Sresult = Sresult + "ㄇ"
                Case "q" : Sresult = Sresult + "ㄈ"
                Case "d" : Sresult = Sresult + "ㄉ"
                Case "f" : Sresult = Sresult + "ㄊ"
                Case "n" : Sresult = Sresult + "ㄋ"
                Case "c" : Sresult = Sresult + "ㄌ"
                ' The lookahead set picks ㄍ over ㄐ. For example, "k>" gives "ㄍㄚ" and "k*" gives
                ' "ㄐ∣".
                Case "k" : If InStr("/><!5w0%(vuxz937$}=_&,", Mid(txt, i + 1, 1), CompareMethod.Binary) > 0 Then
                        Sresult = Sresult + "ㄍ"
                    Else : Sresult = Sresult + "ㄐ"
                    End If
                ' Like "o", "l" at a word end is punctuation ("！"); otherwise it is "ㄎ".
                Case "l" : If i = Len(txt) Or Mid(txt, i + 1, 1) = " " Then
                        Sresult = Sresult + "！"
                    Else : Sresult = Sresult + "ㄎ"
                    End If

                Case "r" : Sresult = Sresult + "ㄏ"
                ' Same test as for "k", with ":" added to the set; "j" gives ㄘ or ㄑ.
                Case "j" : If InStr("/><!5w0%(vuxz937$}=_&,:", Mid(txt, i + 1, 1), CompareMethod.Binary) > 0 Then
                        Sresult = Sresult + "ㄘ"
                    Else : Sresult = Sresult + "ㄑ"
                    End If
                ' Uses the same set as "j"; "e" gives ㄙ or ㄒ.
                Case "e" : If InStr("/><!5w0%(vuxz937$}=_&,:", Mid(txt, i + 1, 1), CompareMethod.Binary) > 0 Then
                        Sresult = Sresult + "ㄙ"
                    Else : Sresult = Sresult + "ㄒ"
                    End If
                ' "a" looks backwards. If the previous character is in the set, "a" becomes the
                ' neutral tone mark; for example, "%a" gives "ㄠ˙ ". At the start of the text it is
                ' always "ㄓ".
                Case "a" : If i = 1 Then Sresult = Sresult + "ㄓ"
                    If i > 1 Then
                        If InStr("><!5w0%(vuxz:*/|)0+5st?.y937$}=_&8^46", Mid(txt, i - 1, 1), CompareMethod.Binary) > 0 Then
                            Sresult = Sresult + "˙ "
                        Else : Sresult = Sresult + "ㄓ"
                        End If
                    End If
                Case "b" : Sresult = Sresult + "ㄔ"
                Case "i" : Sresult = Sresult + "ㄕ"
                Case "g" : Sresult = Sresult + "ㄖ"
                Case "h" : Sresult = Sresult + "ㄗ"
                Case ">" : Sresult = Sresult + "ㄚ"
                Case "<" : Sresult = Sresult + "ㄛ"
                Case "!" : Sresult = Sresult + "ㄜ"
                Case "w" : Sresult = Sresult + "ㄞ"
                ' "00" gives "』", consuming the second "0"; a lone "0" is "ㄟ".
                Case "0" : If Mid(txt, i + 1, 1) = "0" Then
                        Sresult = Sresult & "』"
                        i = i + 1
                    Else
                        Sresult = Sresult + "ㄟ"
                    End If
                Case "%" : Sresult = Sresult + "ㄠ"
                Case "(" : Sresult = Sresult + "ㄡ"
                Case "v" : Sresult = Sresult + "ㄢ"
                Case "u" : Sresult = Sresult + "ㄣ"
                Case "x" : Sresult = Sresult + "ㄤ"
                Case "z" : Sresult = Sresult + "ㄥ"
                Case ":" : Sresult = Sresult + "ㄦ"
                Case "*" : Sresult = Sresult + "∣"
                Case "/" : Sresult = Sresult + "ㄨ"
                Case "|" : Sresult = Sresult + "ㄩ"
                Case ")" : Sresult = Sresult + "∣ㄚ"
                Case "+" : Sresult = Sresult + "∣ㄝ"
                Case "5" : Sresult = Sresult + "∣ㄞ"
                Case "s" : Sresult = Sresult + "∣ㄡ"
                Case "t" : Sresult = Sresult + "∣ㄢ"
                Case "?" : Sresult = Sresult + "∣ㄣ"
                ' ".k" gives "＝ ". i + 2 skips both the "k" and the character after it.
                Case "." : If Mid(txt, i + 1, 1) = "k" Then Sresult = Sresult + "＝ " : i = i + 2 Else Sresult = Sresult + "∣ㄤ"
                ' As with "{", a following tone character makes "y" a final ("∣ㄥ"); otherwise it
                ' is the bracket "〕".
                Case "y" : If InStr("'1@`""", Mid(txt, i + 1, 1), CompareMethod.Binary) > 0 Then
                        Sresult = Sresult + "∣ㄥ"
                    Else : Sresult = Sresult + "〕"
                    End If
                Case "9" : Sresult = Sresult + "ㄨㄚ"
                ' "33" gives a full-width colon; a lone "3" is "ㄨㄛ".
                Case "3" : If Mid(txt, i + 1, 1) = "3" Then
                        Sresult = Sresult + "："
                        i = i + 1
                    Else
                        Sresult = Sresult + "ㄨㄛ"
                    End If
                Case "7" : Sresult = Sresult + "ㄨㄞ"
                Case "$" : Sresult = Sresult + "ㄨㄟ"
                Case "}" : Sresult = Sresult + "ㄨㄢ"
                Case "=" : Sresult = Sresult + "ㄨㄣ"
                Case "_" : Sresult = Sresult + "ㄨㄤ"
                ' As with "y", "&" is the final "ㄨㄥ" before a tone, and the bracket "〔" otherwise.
                Case "&" : If InStr("'1@`""", Mid(txt, i + 1, 1), CompareMethod.Binary) > 0 Then
                        Sresult = Sresult + "ㄨㄥ"
                    Else
                        Sresult = Sresult + "〔"
                    End If
                ' "88" opens "『", consuming the second "8"; a lone "8" is "ㄩㄝ".
                Case "8" : If Mid(txt, i + 1, 1) = "8" Then
                        Sresult = Sresult + "『"
                        i = i + 1
                    Else : Sresult = Sresult + "ㄩㄝ"
                    End If

                ' "^" and "~" both give "ㄩㄢ".
                Case "^" : Sresult = Sresult + "ㄩㄢ"
                Case "~" : Sresult = Sresult + "ㄩㄢ"
                Case "4" : Sresult = Sresult + "ㄩㄣ"
                Case "6" : Sresult = Sresult + "ㄩㄥ"
                ' Unmapped characters pass through unchanged.
                Case Else : Sresult = Sresult & Mid(txt, i, 1)
            End Select
        Next
' Reached both at the normal end of the loop and after a runtime error. In both cases the text
' built so far is returned.
FINISH:
        Brl2Phone = Sresult
    End Function
End Module
