' Converts one English string into a braille-cell string, returning text built up in the
' function's own return value. Input wrapped in slashes, and page lines starting with "/p.", are
' handled first and return early. All other input is padded and walked one character at a time.
' Capital signs are added, and a Select Case maps punctuation and symbols to cell sequences. The
' previous character (C2) and the next character (C3) decide context-dependent marks such as
' periods, quotes, brackets and parentheses.
Partial Module Module2
    Public Function Eng2Brl_old(ByVal STT As String) As String
        Dim C1, C2, C3 As String, X1 As Integer, X As Integer
        Dim T As Boolean

        ' Any runtime error jumps to the label at the end, so the caller gets whatever output was
        ' built before the failure.
        On Error GoTo e100
        Eng2Brl_old = ""
        ' Slash-wrapped input is not converted; only its inner text is placed between "33" marks,
        ' so "/ab/" becomes "33ab33".
        If Left(STT, 1) = "/" And Right(STT, 1) = "/" And Len(STT) > 2 And STT <> "///" Then
            Eng2Brl_old = "33" & Mid(STT, 2, Len(STT) - 2) & "33"
            GoTo e100
        End If
        ' Page lines fill the row so the converted number sits near column 38; X is the width of
        ' that number after conversion.
        If Left(STT, 3) = "/p." Then
            X = Len(ConvertNumeralsToBraille(Right(STT, Len(STT) - 3)))
            ' A "--" anywhere in the input switches the fill character from dashes to double
            ' quotes.
            If InStr(STT, "--") = 0 Then
                ' When the number fits on the current line, the fill ends it there. With X = 3 and
                ' LineLength = 10, the fill is 37 - 3 - 10 + 1 = 25 characters. Otherwise a space
                ' starts the fill and it runs 37 - X characters.
                If LineLength < 38 - X Then
                    Eng2Brl_old = Eng2Brl_old & CopyString("-", 37 - X - LineLength + 1) & " "
                Else
                    Eng2Brl_old = Eng2Brl_old & " " & CopyString("-", 37 - X) & " "
                End If
                Eng2Brl_old = Eng2Brl_old & ConvertNumeralsToBraille(Right(STT, Len(STT) - 3))
            Else
                If LineLength < 38 - X Then
                    Eng2Brl_old = Eng2Brl_old & CopyString(Chr(34), 37 - X - LineLength + 1) & " "
                Else
                    Eng2Brl_old = Eng2Brl_old & " " & CopyString(Chr(34), 37 - X) & " "
                End If
                Eng2Brl_old = Eng2Brl_old & ConvertNumeralsToBraille(Right(STT, Len(STT) - 3))
            End If

            Exit Function

        End If
        ' The surrounding spaces let the look-ahead Mid(STT, X + 1, 1) read a character even at
        ' the last real position. The loop from 2 to Len - 1 covers only the original characters.
        STT = " " & STT & " "
        C2 = ""
        Eng2Brl_old = ""
        For X = 2 To Len(STT) - 1
            C1 = Mid(STT, X, 1)
            C3 = Mid(STT, X + 1, 1)
            If C1 >= "A" And C1 <= "Z" Then
                ' Two capitals in a row emit the double sign ",,". The whole string is then
                ' lowercased, so no further capital signs are produced for the rest of the input.
                If C3 >= "A" And C3 <= "Z" Then
                    C1 = LCase(C1)
                    Eng2Brl_old = Eng2Brl_old & ",,"
                    STT = LCase(STT)
                    C3 = LCase(C3)
                Else
                    C1 = LCase(C1)
                    Eng2Brl_old = Eng2Brl_old & ","
                End If
            End If
            If C1 > "0" And C1 <= "9" Then
                T = False
            End If
            ' An ellipsis becomes "'''". The character after it is taken as C1, and X skips the
            ' three dots. C1 is cleared when the dots end the real input, so the trailing pad
            ' space is not emitted.
            If Mid(STT, X, 3) = "..." Then
                Eng2Brl_old = Eng2Brl_old & "'''"
                C1 = Mid(STT, X + 3, 1)
                If X + 3 = Len(STT) Then C1 = ""
                If C1 >= "A" And C1 <= "Z" Then Eng2Brl_old = Eng2Brl_old & "," : C1 = LCase(C1)
                X = X + 3
            End If
            ' A run of three underscores becomes "---" and is skipped the same way, but without
            ' capital handling for the character that follows.
            If Mid(STT, X, 3) = "___" Then
                Eng2Brl_old = Eng2Brl_old & "---"
                C1 = Mid(STT, X + 3, 1)
                X = X + 3
            End If

            Select Case C1
                Case ",": Eng2Brl_old = Eng2Brl_old & "1"
                Case ";", "﹔" : Eng2Brl_old = Eng2Brl_old & "2"
                Case ":", "﹕" : Eng2Brl_old = Eng2Brl_old & "3"
                Case "."
                    ' C2 is empty only for the first character, so a leading period also gets "4".
                    ' A period after a digit stays literal, and any other period gets "_4".
                    If (C2 >= "a" And C2 <= "z") _
                    Or (C2 >= "A" And C2 <= "Z") _
                    Or C2 = "-" Or C2 = "" Then
                        Eng2Brl_old = Eng2Brl_old & "4"
                    Else
                        If C2 >= "0" And C2 <= "9" Then
                            Eng2Brl_old = Eng2Brl_old & C1
                        Else
                            Eng2Brl_old = Eng2Brl_old & "_4"

                        End If
                    End If

                Case "!"
                    Eng2Brl_old = Eng2Brl_old & "6"
                Case "("

                    Eng2Brl_old = Eng2Brl_old & "("
                    ' In mode 10 a second cell follows "(": "(" when the next character is a
                    ' digit, otherwise "7". T records whether the character before the next ")"
                    ' sorts at or above "A".
                    If P_模式 = 10 Then
                        X1 = InStr(X, STT, ")")
                        T = False
                        If X1 > 2 Then
                            If Mid(STT, X1 - 1, 1) >= "A" Then T = True
                        End If

                        If P_模式 = 10 Then

                            If C3 <= "9" And C3 >= "0" Then
                                Eng2Brl_old = Eng2Brl_old & "("
                            Else
                                Eng2Brl_old = Eng2Brl_old & "7"
                            End If

                        Else

                            If C3 >= "a" And C3 <= "z" And T Then
                                Eng2Brl_old = Eng2Brl_old & "7"
                            Else
                                Eng2Brl_old = Eng2Brl_old & "("
                            End If
                        End If
                    End If

                Case ")"
                    Eng2Brl_old = Eng2Brl_old & ")"

                    ' In mode 10 the second cell after ")" is "7" only when the previous character
                    ' is a lowercase letter and T is still set.
                    If P_模式 = 10 Then

                        If P_模式 = 1 Then

                            If C2 <= "9" And C2 >= "0" Then
                                Eng2Brl_old = Eng2Brl_old & ")"
                            Else
                                Eng2Brl_old = Eng2Brl_old & "7"
                            End If

                        Else

                            If C2 >= "a" And C2 <= "z" And T Then
                                Eng2Brl_old = Eng2Brl_old & "7"
                            Else
                                Eng2Brl_old = Eng2Brl_old & ")"
                            End If
                        End If
                    End If
                Case "["
                    ' Brackets get a "," prefix, and the second cell is "7" when a letter sits
                    ' inside the bracket next to it.
                    If C3 >= "a" And C3 <= "z" Then
                        Eng2Brl_old = Eng2Brl_old & ",7"
                    Else
                        Eng2Brl_old = Eng2Brl_old & ",("
                    End If

                Case "]"
                    If (C2) >= "a" And C2 <= "z" _
                    Or (C2 >= "A" And C2 <= "Z") Then
                        Eng2Brl_old = Eng2Brl_old & ",7"
                    Else
                        Eng2Brl_old = Eng2Brl_old & ",)"
                    End If
                Case "?"
                    Eng2Brl_old = Eng2Brl_old & "8"
                Case Chr(34)
                    ' A quote after a space or control character counts as opening ("8");
                    ' otherwise it counts as closing ("0"). The backquote below follows the same
                    ' rule with a "," prefix.
                    If C2 <= " " Then
                        Eng2Brl_old = Eng2Brl_old & "8"
                    Else
                        Eng2Brl_old = Eng2Brl_old & "0"
                    End If
                Case "`"
                    If C2 <= " " Then
                        Eng2Brl_old = Eng2Brl_old & ",8"
                    Else
                        Eng2Brl_old = Eng2Brl_old & ",0"
                    End If
                Case "*"
                    Eng2Brl_old = Eng2Brl_old & "99"

                Case "/"
                    If P_模式 = 1 And Left(STT, 1) = "/" And Right(STT, 1) = "/" And Len(STT) > 1 Then
                        Eng2Brl_old = Eng2Brl_old & "33"
                    Else
                        Eng2Brl_old = Eng2Brl_old & "/"
                    End If
                Case "'"
                    Eng2Brl_old = Eng2Brl_old & "'"
                Case "_"
                    Eng2Brl_old = Eng2Brl_old & "-"
                Case "="
                    Eng2Brl_old = Eng2Brl_old & " .k "
                Case "$"
                    Eng2Brl_old = Eng2Brl_old & "`s"
                Case "%"
                    Eng2Brl_old = Eng2Brl_old & "`0"
                Case "&"
                    Eng2Brl_old = Eng2Brl_old & "_&"
                Case "{"
                    Eng2Brl_old = Eng2Brl_old & ".("
                Case "}"
                    Eng2Brl_old = Eng2Brl_old & ".)"
                Case "<"
                    Eng2Brl_old = Eng2Brl_old & " " & Chr(34) & "k "

                Case ">"
                    Eng2Brl_old = Eng2Brl_old & " .1 "
                ' Letters, digits, spaces and unlisted characters pass through unchanged.
                Case Else
                    Eng2Brl_old = Eng2Brl_old & C1

            End Select
            ' C2 is stored in lowercase so the "a" to "z" tests above also match uppercase
            ' predecessors.
            C2 = LCase(C1)
        Next
e100:
    End Function

End Module
