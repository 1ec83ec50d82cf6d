Partial Module Module2


    ''' <summary>
    ''' This maps each braille ASCII cell to the keys the editor expects. {(}, {)}, {{} and {}} are
    ''' the escaped forms of the brackets in the key string.
    ''' </summary>
    Function Brl2Key(ByVal txt As String)
        On Error GoTo FINISH
        Dim i, j, k, n As Integer
        Dim word, punctuation, letters, keystrokes As String
        Dim in2str As Short
        Dim Capson, Quo1, Quo2 As Boolean
        in2str = 0
        keystrokes = ""
        letters = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"
        punctuation = " 2346780-,"
        ' The leading space sends the first word through the " " case, so it gets the same
        ' all-capital check as later words. The Trim on return drops it again.
        txt = " " & Trim(LCase(txt))
        Quo1 = False
        Quo2 = False
        If txt = " " Then GoTo FINISH
        For n = 1 To Len(txt)
            Select Case Mid(txt, n, 1)
                Case " "
                    keystrokes &= " "
                    ' i is the position of the next space, or the end of the text when this is the
                    ' last word.
                    i = InStr(n + 1, txt, " ")
                    If i < 1 Then i = Len(txt)
                    word = Mid(txt, n + 1, i - n)
                    Capson = True
                    If word > " " Then
                        For k = 1 To Len(word)
                            ' A word counts as all-capital only if every character is a letter or
                            ' one of the punctuation cells. These hold a space, so the word's
                            ' trailing space does not fail the test. Since txt is lowercased, only
                            ' the lowercase half of letters can match.
                            If Not InStr(letters & punctuation, Mid(word, k, 1)) > 0 Then
                                Capson = False
                                Exit For
                            End If
                        Next
                    End If
                    If Capson = True Then
                        keystrokes &= "{CAPSLOCK}"
                        n += 1
                        For j = n To i
                            Select Case Mid(txt, j, 1)
                                Case " "
                                    keystrokes &= "{CAPSLOCK}" : Exit For
                                Case ","
                                    ' Inside a capital word, a comma before a letter switches caps
                                    ' off for that one letter and beeps. Raising j skips the
                                    ' letter so it is not typed a second time.
                                    If InStr(letters, Mid(txt, j + 1, 1)) > 0 Then keystrokes &= "{CAPSLOCK}" & Mid(txt, j + 1, 1) & "{CAPSLOCK}" : j += 1 : Beep()
                                Case "1"
                                    keystrokes &= ","
                                Case "2"
                                    keystrokes &= ";"
                                Case "3"
                                    keystrokes &= ":"
                                Case "4"
                                    keystrokes &= "."
                                Case "'"
                                    keystrokes &= "'"
                                Case "6"
                                    keystrokes &= "!"
                                Case "7"
                                    ' Quo1 keeps its value across words in one call, so successive
                                    ' 7 cells alternate between opening and closing parenthesis.
                                    ' Quo2 does the same for 8, giving a double quote and then
                                    ' "?".
                                    If Quo1 = False Then Quo1 = True : keystrokes &= "{(}" Else Quo1 = False : keystrokes &= "{)}"
                                Case "8"
                                    If Quo2 = False Then Quo2 = True : keystrokes &= """" Else Quo2 = False : keystrokes &= "?"
                                Case "0"
                                    keystrokes &= """"
                                Case "-"
                                    keystrokes &= "-"
                                Case Else
                                    keystrokes &= Mid(txt, j, 1)
                            End Select
                            ' A capital word that ends the text turns caps off here, since no
                            ' closing space follows.
                            If j = Len(txt) Then keystrokes &= " {CAPSLOCK}"
                        Next
                        ' Setting n to j - 1 makes the outer Next land back on the space that
                        ' ended the word, so the next word gets its own capital check. When the
                        ' word runs to the end of the text, n passes the end and the loop stops.
                        n = j - 1
                    End If
                Case "#"
                    keystrokes &= "{CAPSLOCK}"
                    ' A number right after "(" or "{" also types an opening parenthesis before its
                    ' digits.
                    If n > 1 Then If Mid(txt, n - 1, 1) = "(" Or Mid(txt, n - 1, 1) = "{" Then keystrokes &= "{(}"
                    For i = n + 1 To Len(txt)
                        Select Case Mid(txt, i, 1)
                            Case " "
                                keystrokes &= " {CAPSLOCK}" : Exit For
                            Case "a"
                                keystrokes &= "1"
                            Case "b"
                                keystrokes &= "2"
                            Case "c"
                                keystrokes &= "3"
                            Case "d"
                                keystrokes &= "4"
                            Case "e"
                                keystrokes &= "5"
                            Case "f"
                                keystrokes &= "6"
                            Case "g"
                                keystrokes &= "7"
                            Case "h"
                                keystrokes &= "8"
                            Case "i"
                                keystrokes &= "9"
                            Case "j"
                                keystrokes &= "0"
                            Case "1"
                                keystrokes &= "1"
                            Case "2"
                                keystrokes &= "2"
                            Case "3"
                                keystrokes &= "3"
                            Case "4"
                                ' A 4 right after a digit letter is a decimal point, so "#a4b"
                                ' gives "1.2" while "#14" gives "14".
                                If InStr("abcdefghij", Mid(txt, i - 1, 1)) > 0 Then keystrokes &= "." Else keystrokes &= "4"
                            Case "5"
                                keystrokes &= "5"
                            Case "6"
                                keystrokes &= "6"
                            Case "7"
                                keystrokes &= "7"
                            Case "8"
                                keystrokes &= "8"
                            Case "9"
                                keystrokes &= "9"
                            Case "0"
                                keystrokes &= "0"
                            Case "+"
                                keystrokes &= "+"
                            Case "-"
                                keystrokes &= "-"
                            Case "`"
                                ' A lone "`" in a number types nothing; only "`*" gives "*".
                                If Mid(txt, i + 1, 1) = "*" Then keystrokes &= "*" : i += 1
                            Case "."
                                If Mid(txt, i + 1, 1) = "/" Then keystrokes &= "/" : i += 1 Else keystrokes &= "."
                            Case "o"
                                keystrokes &= "{)}"
                            Case ")"
                                keystrokes &= "{)}"
                            Case Else
                                ' Any other character inside a number becomes a space, but number
                                ' mode continues until a real space.
                                keystrokes &= " "
                        End Select
                        If i = Len(txt) Then keystrokes &= "{CAPSLOCK}"
                    Next
                    ' This resumes the outer loop the same way: at the space that ended the
                    ' number, or past the end of the text.
                    n = i - 1
                Case "-"
                    ' Raising n consumes the following cell as part of the pair. Later cases use
                    ' the same pattern.
                    If Not Mid(txt, n + 1, 1) = "2" Then keystrokes &= ">" Else keystrokes &= "]" : n += 1
                Case "2"
                    keystrokes &= "<"
                Case ","
                    ' The Integer 127 is concatenated as the three characters "127".
                    If Not Mid(txt, n + 1, 1) = "-" Then keystrokes &= "'" Else keystrokes &= 127 : n += 1
                Case ";"
                    Select Case Mid(txt, n + 1, 1)
                        Case "-"
                            keystrokes &= "[" : n += 1
                        Case ";"
                            keystrokes &= 127 : n += 1
                        Case Else
                            keystrokes &= """"
                    End Select
                Case "{"
                    ' An unmatched "{" sets in2str, so a later word-final "o" types the closing
                    ' parenthesis instead of "?".
                    If InStr("'1@`""", Mid(txt, n + 1, 1)) > 0 Then keystrokes &= "ul" Else If Mid(txt, n + 1, 1) = "o" Then keystrokes &= "◎" : n += 1 Else keystrokes &= "{(}" : in2str = 1
                Case "'"
                    keystrokes &= " {ESC}"
                Case "1"
                    keystrokes &= "6{ESC}"
                Case "@"
                    If Mid(txt, n + 1, 1) = "#" Then keystrokes &= "*" : n += 1 Else keystrokes &= "3{ESC}"
                Case "`"
                    If Mid(txt, n + 1, 1) = "#" Then keystrokes &= "*" : n += 1 Else keystrokes &= "3{ESC}"
                Case """"
                    If Mid(txt, n + 1, 1) = "1" Then keystrokes &= " " : n += 1 Else If Mid(txt, n + 1, 2) = """""" Then keystrokes &= " " : n += 2 Else keystrokes &= "4{ESC}"
                Case "o"
                    If n = Len(txt) Or Mid(txt, n + 1, 1) = " " Then
                        If in2str = 1 Then keystrokes &= "{)}" : in2str = 0 Else keystrokes &= "?"
                    Else
                        keystrokes &= "1"
                    End If
                Case "p"
                    keystrokes &= "q"
                Case "m"
                    keystrokes &= "a"
                Case "q"
                    keystrokes &= "z"
                Case "d"
                    keystrokes &= "2"
                Case "f"
                    keystrokes &= "w"
                Case "n"
                    keystrokes &= "s"
                Case "c"
                    keystrokes &= "x"
                Case "k"
                    If InStr("/><!5w0%(vuxz937$}=_&,", Mid(txt, n + 1, 1)) > 0 Then keystrokes &= "e" Else keystrokes &= "r"
                Case "l"
                    If n = Len(txt) Or InStr("-o ", Mid(txt, n + 1, 1)) > 0 Then keystrokes &= "!" Else keystrokes &= "d"
                Case "r"
                    keystrokes &= "c"
                Case "j"
                    If InStr("/><!5w0%(vuxz937$}=_&,:", Mid(txt, n + 1, 1)) > 0 Then keystrokes &= "h" Else keystrokes &= "f"
                Case "e"
                    If InStr("/><!5w0%(vuxz937$}=_&,:", Mid(txt, n + 1, 1)) > 0 Then keystrokes &= "n" Else keystrokes &= "v"
                Case "a"
                    If n = 1 Then keystrokes &= "5"
                    If n > 1 Then If InStr("><!5w0%(vuxz:*/|)0+5st?.y937$}=_&8^46", Mid(txt, n - 1, 1)) > 0 Then keystrokes &= "7{ESC}" Else keystrokes &= "5"
                Case "b"
                    keystrokes &= "t"
                Case "i"
                    keystrokes &= "g"
                Case "g"
                    keystrokes &= "b"
                Case "h"
                    keystrokes &= "y"
                Case ">"
                    keystrokes &= "8"
                Case "<"
                    keystrokes &= "i"
                Case "!"
                    keystrokes &= "k"
                Case "w"
                    keystrokes &= "9"
                Case "0"
                    If Mid(txt, n + 1, 1) = "0" Then keystrokes &= "{}}" : n += 1 Else keystrokes &= "o"
                Case "%"
                    keystrokes &= "l"
                Case "("
                    keystrokes &= "."
                Case "v"
                    keystrokes &= "0"
                Case "u"
                    keystrokes &= "p"
                Case "x"
                    keystrokes &= ";"
                Case "z"
                    keystrokes &= "/"
                Case ":"
                    ' After one of the letters abighje, a ":" types nothing.
                    If n = 1 Then keystrokes &= "-" Else If n > 1 And InStr("abighje", Mid(txt, n - 1, 1)) > 0 Then keystrokes &= "" Else keystrokes &= "-"
                Case "*"
                    keystrokes &= "u"
                Case "/"
                    keystrokes &= "j"
                Case "|"
                    keystrokes &= "m"
                Case ")"
                    keystrokes &= "u8"
                Case "+"
                    keystrokes &= "u,"
                Case "5"
                    keystrokes &= "u9"
                Case "s"
                    keystrokes &= "u."
                Case "t"
                    keystrokes &= "u0"
                Case "?"
                    keystrokes &= "up"
                Case "."
                    ' n += 2 consumes the "k" and also the character after it.
                    If Mid(txt, n + 1, 1) = "k" Then keystrokes &= "{CAPSLOCK}={CAPSLOCK}" : n += 2 Else keystrokes &= "u;"
                Case "y"
                    If InStr("'1@`""", Mid(txt, n + 1, 1)) > 0 Then keystrokes &= "u/" Else keystrokes &= "{)}"
                Case "9"
                    keystrokes &= "j8"
                Case "3"
                    If Mid(txt, n + 1, 1) = "3" Then keystrokes &= ":" : n += 1 Else keystrokes &= "ji"
                Case "7"
                    keystrokes &= "j9"
                Case "$"
                    keystrokes &= "jo"
                Case "}"
                    keystrokes &= "j0"
                Case "="
                    keystrokes &= "jp"
                Case "_"
                    keystrokes &= "j;"
                Case "&"
                    If InStr("'1@`""", Mid(txt, n + 1, 1)) > 0 Then keystrokes &= "j/" Else keystrokes &= "{(}"
                Case "8"
                    If Mid(txt, n + 1, 1) = "8" Then keystrokes &= "{{}" : n += 1 Else keystrokes &= "m,"
                Case "^"
                    keystrokes &= "m0"
                Case "~"
                    keystrokes &= "m0"
                Case "4"
                    keystrokes &= "mp"
                Case "6"
                    keystrokes &= "m/"
            End Select
        Next
FINISH:
        ' The result always ends with {ESC}. An empty or all-space line returns just "{ESC}", and
        ' a runtime error returns whatever was built so far.
        Return (Trim(keystrokes) & "{ESC}")

    End Function

End Module
