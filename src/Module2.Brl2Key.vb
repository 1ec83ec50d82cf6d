Partial Module Module2


    ''' <summary>
    ''' This maps each braille ASCII cell to the keys the editor expects. {(}, {)}, {{} and {}} are
    ''' the escaped forms of the brackets in the key string.
    ''' </summary>
    Function Brl2Key(ByVal txt As String)
        On Error GoTo t1
        Dim i, j, k, n As Integer
        Dim tmp, tmp2, t3, t4 As String
        Dim in2str As Short
        Dim Capson, Quo1, Quo2 As Boolean
        in2str = 0
        t4 = ""
        t3 = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"
        tmp2 = " 2346780-,"
        ' The leading space sends the first word through the " " case, so it gets the same
        ' all-capital check as later words. The Trim on return drops it again.
        txt = " " & Trim(LCase(txt))
        Quo1 = False
        Quo2 = False
        If txt = " " Then GoTo t1
        For n = 1 To Len(txt)
            Select Case Mid(txt, n, 1)
                Case " "
                    t4 &= " "
                    ' i is the position of the next space, or the end of the text when this is the
                    ' last word.
                    i = InStr(n + 1, txt, " ")
                    If i < 1 Then i = Len(txt)
                    tmp = Mid(txt, n + 1, i - n)
                    Capson = True
                    If tmp > " " Then
                        For k = 1 To Len(tmp)
                            ' A word counts as all-capital only if every character is a letter or
                            ' one of the cells in tmp2. tmp2 holds a space, so the word's trailing
                            ' space does not fail the test. Since txt is lowercased, only the
                            ' lowercase half of t3 can match.
                            If Not InStr(t3 & tmp2, Mid(tmp, k, 1)) > 0 Then
                                Capson = False
                                Exit For
                            End If
                        Next
                    End If
                    If Capson = True Then
                        t4 &= "{CAPSLOCK}"
                        n += 1
                        For j = n To i
                            Select Case Mid(txt, j, 1)
                                Case " "
                                    t4 &= "{CAPSLOCK}" : Exit For
                                Case ","
                                    ' Inside a capital word, a comma before a letter switches caps
                                    ' off for that one letter and beeps. Raising j skips the
                                    ' letter so it is not typed a second time.
                                    If InStr(t3, Mid(txt, j + 1, 1)) > 0 Then t4 &= "{CAPSLOCK}" & Mid(txt, j + 1, 1) & "{CAPSLOCK}" : j += 1 : Beep()
                                Case "1"
                                    t4 &= ","
                                Case "2"
                                    t4 &= ";"
                                Case "3"
                                    t4 &= ":"
                                Case "4"
                                    t4 &= "."
                                Case "'"
                                    t4 &= "'"
                                Case "6"
                                    t4 &= "!"
                                Case "7"
                                    ' Quo1 keeps its value across words in one call, so successive
                                    ' 7 cells alternate between opening and closing parenthesis.
                                    ' Quo2 does the same for 8, giving a double quote and then
                                    ' "?".
                                    If Quo1 = False Then Quo1 = True : t4 &= "{(}" Else Quo1 = False : t4 &= "{)}"
                                Case "8"
                                    If Quo2 = False Then Quo2 = True : t4 &= """" Else Quo2 = False : t4 &= "?"
                                Case "0"
                                    t4 &= """"
                                Case "-"
                                    t4 &= "-"
                                Case Else
                                    t4 &= Mid(txt, j, 1)
                            End Select
                            ' A capital word that ends the text turns caps off here, since no
                            ' closing space follows.
                            If j = Len(txt) Then t4 &= " {CAPSLOCK}"
                        Next
                        ' Setting n to j - 1 makes the outer Next land back on the space that
                        ' ended the word, so the next word gets its own capital check. When the
                        ' word runs to the end of the text, n passes the end and the loop stops.
                        n = j - 1
                    End If
                Case "#"
                    t4 &= "{CAPSLOCK}"
                    ' A number right after "(" or "{" also types an opening parenthesis before its
                    ' digits.
                    If n > 1 Then If Mid(txt, n - 1, 1) = "(" Or Mid(txt, n - 1, 1) = "{" Then t4 &= "{(}"
                    For i = n + 1 To Len(txt)
                        Select Case Mid(txt, i, 1)
                            Case " "
                                t4 &= " {CAPSLOCK}" : Exit For
                            Case "a"
                                t4 &= "1"
                            Case "b"
                                t4 &= "2"
                            Case "c"
                                t4 &= "3"
                            Case "d"
                                t4 &= "4"
                            Case "e"
                                t4 &= "5"
                            Case "f"
                                t4 &= "6"
                            Case "g"
                                t4 &= "7"
                            Case "h"
                                t4 &= "8"
                            Case "i"
                                t4 &= "9"
                            Case "j"
                                t4 &= "0"
                            Case "1"
                                t4 &= "1"
                            Case "2"
                                t4 &= "2"
                            Case "3"
                                t4 &= "3"
                            Case "4"
                                ' A 4 right after a digit letter is a decimal point, so "#a4b"
                                ' gives "1.2" while "#14" gives "14".
                                If InStr("abcdefghij", Mid(txt, i - 1, 1)) > 0 Then t4 &= "." Else t4 &= "4"
                            Case "5"
                                t4 &= "5"
                            Case "6"
                                t4 &= "6"
                            Case "7"
                                t4 &= "7"
                            Case "8"
                                t4 &= "8"
                            Case "9"
                                t4 &= "9"
                            Case "0"
                                t4 &= "0"
                            Case "+"
                                t4 &= "+"
                            Case "-"
                                t4 &= "-"
                            Case "`"
                                ' A lone "`" in a number types nothing; only "`*" gives "*".
                                If Mid(txt, i + 1, 1) = "*" Then t4 &= "*" : i += 1
                            Case "."
                                If Mid(txt, i + 1, 1) = "/" Then t4 &= "/" : i += 1 Else t4 &= "."
                            Case "o"
                                t4 &= "{)}"
                            Case ")"
                                t4 &= "{)}"
                            Case Else
                                ' Any other character inside a number becomes a space, but number
                                ' mode continues until a real space.
                                t4 &= " "
                        End Select
                        If i = Len(txt) Then t4 &= "{CAPSLOCK}"
                    Next
                    ' This resumes the outer loop the same way: at the space that ended the
                    ' number, or past the end of the text.
                    n = i - 1
                Case "-"
                    ' Raising n consumes the following cell as part of the pair. Later cases use
                    ' the same pattern.
                    If Not Mid(txt, n + 1, 1) = "2" Then t4 &= ">" Else t4 &= "]" : n += 1
                Case "2"
                    t4 &= "<"
                Case ","
                    ' The Integer 127 is concatenated as the three characters "127".
                    If Not Mid(txt, n + 1, 1) = "-" Then t4 &= "'" Else t4 &= 127 : n += 1
                Case ";"
                    Select Case Mid(txt, n + 1, 1)
                        Case "-"
                            t4 &= "[" : n += 1
                        Case ";"
                            t4 &= 127 : n += 1
                        Case Else
                            t4 &= """"
                    End Select
                Case "{"
                    ' An unmatched "{" sets in2str, so a later word-final "o" types the closing
                    ' parenthesis instead of "?".
                    If InStr("'1@`""", Mid(txt, n + 1, 1)) > 0 Then t4 &= "ul" Else If Mid(txt, n + 1, 1) = "o" Then t4 &= "◎" : n += 1 Else t4 &= "{(}" : in2str = 1
                Case "'"
                    t4 &= " {ESC}"
                Case "1"
                    t4 &= "6{ESC}"
                Case "@"
                    If Mid(txt, n + 1, 1) = "#" Then t4 &= "*" : n += 1 Else t4 &= "3{ESC}"
                Case "`"
                    If Mid(txt, n + 1, 1) = "#" Then t4 &= "*" : n += 1 Else t4 &= "3{ESC}"
                Case """"
                    If Mid(txt, n + 1, 1) = "1" Then t4 &= " " : n += 1 Else If Mid(txt, n + 1, 2) = """""" Then t4 &= " " : n += 2 Else t4 &= "4{ESC}"
                Case "o"
                    If n = Len(txt) Or Mid(txt, n + 1, 1) = " " Then
                        If in2str = 1 Then t4 &= "{)}" : in2str = 0 Else t4 &= "?"
                    Else
                        t4 &= "1"
                    End If
                Case "p"
                    t4 &= "q"
                Case "m"
                    t4 &= "a"
                Case "q"
                    t4 &= "z"
                Case "d"
                    t4 &= "2"
                Case "f"
                    t4 &= "w"
                Case "n"
                    t4 &= "s"
                Case "c"
                    t4 &= "x"
                Case "k"
                    If InStr("/><!5w0%(vuxz937$}=_&,", Mid(txt, n + 1, 1)) > 0 Then t4 &= "e" Else t4 &= "r"
                Case "l"
                    If n = Len(txt) Or InStr("-o ", Mid(txt, n + 1, 1)) > 0 Then t4 &= "!" Else t4 &= "d"
                Case "r"
                    t4 &= "c"
                Case "j"
                    If InStr("/><!5w0%(vuxz937$}=_&,:", Mid(txt, n + 1, 1)) > 0 Then t4 &= "h" Else t4 &= "f"
                Case "e"
                    If InStr("/><!5w0%(vuxz937$}=_&,:", Mid(txt, n + 1, 1)) > 0 Then t4 &= "n" Else t4 &= "v"
                Case "a"
                    If n = 1 Then t4 &= "5"
                    If n > 1 Then If InStr("><!5w0%(vuxz:*/|)0+5st?.y937$}=_&8^46", Mid(txt, n - 1, 1)) > 0 Then t4 &= "7{ESC}" Else t4 &= "5"
                Case "b"
                    t4 &= "t"
                Case "i"
                    t4 &= "g"
                Case "g"
                    t4 &= "b"
                Case "h"
                    t4 &= "y"
                Case ">"
                    t4 &= "8"
                Case "<"
                    t4 &= "i"
                Case "!"
                    t4 &= "k"
                Case "w"
                    t4 &= "9"
                Case "0"
                    If Mid(txt, n + 1, 1) = "0" Then t4 &= "{}}" : n += 1 Else t4 &= "o"
                Case "%"
                    t4 &= "l"
                Case "("
                    t4 &= "."
                Case "v"
                    t4 &= "0"
                Case "u"
                    t4 &= "p"
                Case "x"
                    t4 &= ";"
                Case "z"
                    t4 &= "/"
                Case ":"
                    ' After one of the letters abighje, a ":" types nothing.
                    If n = 1 Then t4 &= "-" Else If n > 1 And InStr("abighje", Mid(txt, n - 1, 1)) > 0 Then t4 &= "" Else t4 &= "-"
                Case "*"
                    t4 &= "u"
                Case "/"
                    t4 &= "j"
                Case "|"
                    t4 &= "m"
                Case ")"
                    t4 &= "u8"
                Case "+"
                    t4 &= "u,"
                Case "5"
                    t4 &= "u9"
                Case "s"
                    t4 &= "u."
                Case "t"
                    t4 &= "u0"
                Case "?"
                    t4 &= "up"
                Case "."
                    ' n += 2 consumes the "k" and also the character after it.
                    If Mid(txt, n + 1, 1) = "k" Then t4 &= "{CAPSLOCK}={CAPSLOCK}" : n += 2 Else t4 &= "u;"
                Case "y"
                    If InStr("'1@`""", Mid(txt, n + 1, 1)) > 0 Then t4 &= "u/" Else t4 &= "{)}"
                Case "9"
                    t4 &= "j8"
                Case "3"
                    If Mid(txt, n + 1, 1) = "3" Then t4 &= ":" : n += 1 Else t4 &= "ji"
                Case "7"
                    t4 &= "j9"
                Case "$"
                    t4 &= "jo"
                Case "}"
                    t4 &= "j0"
                Case "="
                    t4 &= "jp"
                Case "_"
                    t4 &= "j;"
                Case "&"
                    If InStr("'1@`""", Mid(txt, n + 1, 1)) > 0 Then t4 &= "j/" Else t4 &= "{(}"
                Case "8"
                    If Mid(txt, n + 1, 1) = "8" Then t4 &= "{{}" : n += 1 Else t4 &= "m,"
                Case "^"
                    t4 &= "m0"
                Case "~"
                    t4 &= "m0"
                Case "4"
                    t4 &= "mp"
                Case "6"
                    t4 &= "m/"
            End Select
        Next
t1:
        ' The result always ends with {ESC}. An empty or all-space line returns just "{ESC}", and
        ' a runtime error returns whatever was built so far.
        Return (Trim(t4) & "{ESC}")

    End Function

End Module
