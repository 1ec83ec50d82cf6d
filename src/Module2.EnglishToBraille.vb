' Converts English text into a string of ASCII braille cell characters, one input character at a
' time. Both functions first pad the text with a space at each end so that checks on the previous
' or next character see a space rather than nothing, then loop over the original characters only.
' Each character is either copied through or replaced by a code sequence. EnglishToBraille also
' treats whole-token slash forms and "/p." lines specially, and it uses the module-level values
' P_模式 and LineLength.
Partial Module Module2
    ''' <summary>
    ''' The only state carried between characters is C_2, which tracks whether a double quote is
    ''' currently open, and the partial result itself, which the number-sign rule reads back.
    ''' </summary>
    Public Function ToBrailleCode(ByVal ST As String) As String
        Dim CC1 As String
        Dim i As Integer
        Dim C_2 As Boolean
        Const ORG_NUM_SYMBOL_C = "0123456789" '前方特殊符號 
        '------------------------------------------------------------------
        ST = " " & ST & " " '頭尾各加一空白
        C_2 = False
        ToBrailleCode = ""
        For i = 2 To Len(ST) - 1
            CC1 = Mid(ST, i, 1)
            ' A capital gets a single "," before it, even inside a run of capitals, and is then
            ' handled as its lowercase letter.
            If CC1 >= "A" And CC1 <= "Z" Then
                ToBrailleCode = ToBrailleCode & ","
                CC1 = LCase$(CC1)  '將大寫英文字轉小寫
            End If
            ' A digit gets "#" only at the start of the text or right after output ending in a
            ' space. For example, "5 6" gives "#5 #6", while "56" gives "#56".
            If InStr(ORG_NUM_SYMBOL_C, CC1) > 0 Then
                If i = 2 Or Right(ToBrailleCode, 1) = " " Then ToBrailleCode = ToBrailleCode & "#"
            End If
            Select Case CC1
                Case ":"
                    ToBrailleCode = ToBrailleCode & "_3" & "#"    ':
                Case """"
                    ' Quotes alternate: the first gives "8#", the next "_0", the third "8#" again,
                    ' with no regard to spacing.
                    If C_2 = False Then
                        C_2 = True
                        ToBrailleCode = ToBrailleCode & "8" & "#"  '"  
                    Else
                        C_2 = False
                        ToBrailleCode = ToBrailleCode & "_0" 'para
                    End If
                Case "$"
                    ' The trailing space matters, because a following digit then meets the
                    ' number-sign rule above: "$5" becomes "`s #5".
                    ToBrailleCode = ToBrailleCode & "`s" & " "    '$ 
                Case "%"
                    ToBrailleCode = ToBrailleCode & "`0"   '%   
                Case "&"
                    ToBrailleCode = ToBrailleCode & "$" & "&"   '&   
                Case "{"
                    ToBrailleCode = ToBrailleCode & "." & "("   '{   
                Case "}"
                    ToBrailleCode = ToBrailleCode & "." & ")"   '}   
                Case "<"
                    ToBrailleCode = ToBrailleCode & " " & """" & "k" & " " '<    
                Case ">"
                    ToBrailleCode = ToBrailleCode & " " & "." & "1" & " "  '>
                Case "="
                    ToBrailleCode = ToBrailleCode & " " & "." & "k" & " " ' =
                Case Else
                    ToBrailleCode = ToBrailleCode & CC1  'ELSE            
            End Select
        Next
    End Function

    ''' <summary>
    ''' Reads the previous converted character (CC2) and the next raw character (CC) to pick the
    ''' mark for punctuation, capitals and brackets. It returns the accumulated string.
    ''' </summary>
    Function EnglishToBraille(STT As String) As String
        ' Any runtime error jumps to the end, so the caller receives whatever had been built up to
        ' that point.
        On Error GoTo OUT_EDL
        Dim CC1, CC2, CC As String
        Dim i As Integer
        Dim P_A, K01 As Integer
        Dim C_11 As Boolean
        Const SIGN_SYMBOL_C = "jabcdefghi"  '後方特殊符號 
        Const NUM_SYMBOL_C = "０１２３４５６７８９" '前方特殊符號 
        Const ORG_NUM_SYMBOL_C = "0123456789" '前方特殊符號 
        '----------------------------------------------------------------------
        EnglishToBraille = ""
        ' A token wrapped in slashes keeps its inner text unchanged between "33" marks: "/ab/"
        ' gives "33ab33". "///" and "/pp/" fall through to the normal loop.
        If Left(STT, 1) = "/" And Right(STT, 1) = "/" And Len(STT) > 2 And STT <> "///" And STT <> "/pp/" Then
            EnglishToBraille = "33" & Mid(STT, 2, Len(STT) - 2) & "33"
            GoTo OUT_EDL
        End If
        ' A "/p." line becomes a run of fill characters followed by the converted text after the
        ' prefix. The fill is quote characters when the line contains "--" and dashes otherwise.
        If Left(STT, 3) = "/p." Then
            P_A = Len(ConvertNumeralsToBraille(Right(STT, Len(STT) - 3)))
            If InStr(STT, "--") = 0 Then
                ' For example, with P_A = 3 and LineLength = 10, 10 < 35, so 37-3-10+1 = 25 fill
                ' characters are added, then a space, then the 3 converted characters. In this
                ' branch the count is always at least 1.
                If LineLength < (38 - P_A) Then
                    EnglishToBraille = EnglishToBraille & New String("-"c, 37 - P_A - LineLength + 1) & " "
                Else
                    ' If P_A exceeds 37, this count is negative and New String raises an error, so
                    ' the handler returns "".
                    EnglishToBraille = EnglishToBraille & " " & New String("-"c, 37 - P_A) & " "
                End If
                EnglishToBraille = EnglishToBraille & ConvertNumeralsToBraille(Right(STT, Len(STT) - 3))
            Else
                If LineLength < (38 - P_A) Then
                    EnglishToBraille = EnglishToBraille & New String(""""c, 37 - P_A - LineLength + 1) & " "
                Else
                    EnglishToBraille = EnglishToBraille & " " & New String(""""c, 37 - P_A) & " "
                End If
                EnglishToBraille = EnglishToBraille & ConvertNumeralsToBraille(Right(STT, Len(STT) - 3))
            End If
            GoTo OUT_EDL
        End If
        ' CC2 starts as "", which the comma and period tests below treat as "no previous
        ' character".
        STT = " " & STT & " "  '頭尾各加一空白
        CC2 = ""
        EnglishToBraille = ""
        For i = 2 To Len(STT) - 1
            CC1 = Mid(STT, i, 1)
            CC = Mid(STT, i + 1, 1)
            If CC1 >= "A" And CC1 <= "Z" Then  '處理大寫英文字 
                ' Two capitals in a row emit ",," and lowercase the rest of STT. Every later
                ' capital in the input therefore loses its marker: "ABc Def" yields ",,abc def".
                If CC >= "A" And CC <= "Z" Then
                    CC1 = LCase$(CC1)
                    EnglishToBraille = EnglishToBraille & ",,"
                    STT = LCase$(STT)
                    CC = LCase$(CC)
                Else
                    CC1 = LCase$(CC1)
                    EnglishToBraille = EnglishToBraille & ","
                End If
            End If
            ' Digits 1 to 9 clear the flag set at an opening parenthesis, so "(a1b)" closes with
            ' ")" instead of "7".
            If CC1 > "0" And CC1 <= "9" Then C_11 = False    '數字
            ' An ellipsis emits "'''" and the character after it is handled in this same pass.
            ' When the ellipsis ends the text, CC1 is set to "" so the padding space is not
            ' output: "go..." gives "go'''".
            If Mid(STT, i, 3) = "..." Then
                EnglishToBraille = EnglishToBraille & "'''"
                CC1 = Mid(STT, i + 3, 1)
                If i + 3 = Len(STT) Then CC1 = ""
                If CC1 >= "A" And CC1 <= "Z" Then EnglishToBraille = EnglishToBraille & "," : CC1 = LCase$(CC1)
                i = i + 3
            End If
            ' Three underscores become "---" and the following character is handled in this pass.
            ' There is no end-of-text check here, so "a___" gives "a--- " with the padding space
            ' included.
            If Mid(STT, i, 3) = "___" Then
                EnglishToBraille = EnglishToBraille & "---"
                CC1 = Mid(STT, i + 3, 1)
                i = i + 3
            End If
            Select Case (CC1)
                Case ","                ','                   
                    ' CC2 must be non-empty, because InStr finds an empty search string at
                    ' position 1. A comma after a digit stays ",", so "1,000" keeps its comma;
                    ' otherwise it becomes "1".
                    If CC2 <> "" And InStr("0123456789", CC2) > 0 Then
                        EnglishToBraille = EnglishToBraille & ","
                    Else
                        EnglishToBraille = EnglishToBraille & "1"
                    End If
                Case ";", "﹔"               ';                   
                    ' This tests the raw preceding character in STT, not CC2, so a semicolon right
                    ' after a digit gets the "_" prefix.
                    If InStr("0123456789", Mid(STT, i - 1, 1)) > 0 Then
                        EnglishToBraille = EnglishToBraille & "_2"
                    Else
                        EnglishToBraille = EnglishToBraille & "2"
                    End If
                Case ":", "﹕"                ':
                    If InStr("0123456789", Mid(STT, i - 1, 1)) > 0 Then
                        EnglishToBraille = EnglishToBraille & "_3"
                    Else
                        EnglishToBraille = EnglishToBraille & "3"
                    End If
                ' A leading period gets "#" when a digit follows, so ".5" becomes "#.5". Later,
                ' "_4" is used only after a digit or "+": "3.5" gives "3_45".
                Case "."                '.                   
                    If i = 2 Then
                        If InStr("0123456789", Mid(STT, i + 1, 1)) > 0 Then
                            EnglishToBraille = EnglishToBraille & "#."
                        Else
                            EnglishToBraille = EnglishToBraille & "."
                        End If
                    Else
                        If (CC2 >= "a" And CC2 <= "z") Or (CC2 >= "A" And CC2 <= "Z") Or CC2 = "-" Or CC2 = "" Then
                            EnglishToBraille = EnglishToBraille & "4"
                        Else
                            If InStr("0123456789+", CC2) > 0 Then
                                EnglishToBraille = EnglishToBraille & "_4"
                            Else
                                EnglishToBraille = EnglishToBraille & "4"
                            End If
                        End If
                    End If
                Case "!"                '!
                    If InStr("0123456789", Mid(STT, i - 1, 1)) > 0 Then
                        EnglishToBraille = EnglishToBraille & "_6"
                    Else
                        EnglishToBraille = EnglishToBraille & "6"
                    End If
                Case "("                '(
                    ' K01 is the first ")" at or after this position. The K01 > 2 test skips the
                    ' Mid call when none is found, because InStr then returns 0. C_11 is set when
                    ' the character before that ")" sorts at or above "A".
                    K01 = InStr(i, STT, ")")
                    C_11 = False
                    If K01 > 2 Then If Mid(STT, K01 - 1, 1) >= "A" Then C_11 = True
                    ' P_模式 picks the bracket rule: 0 uses letter context plus C_11, 1 uses "("
                    ' only before a digit, and 2 always copies "(". Any other value appends
                    ' nothing.
                    If P_模式 = 0 Then
                        If ((CC >= "a" And CC <= "z") Or (CC >= "A" And CC <= "Z")) And C_11 = True Then
                            EnglishToBraille = EnglishToBraille & "7"
                        Else
                            EnglishToBraille = EnglishToBraille & "("
                        End If
                    End If
                    If P_模式 = 1 Then
                        If CC <= "9" And CC >= "0" Then
                            EnglishToBraille = EnglishToBraille & "("
                        Else
                            EnglishToBraille = EnglishToBraille & "7"
                        End If
                    End If
                    If P_模式 = 2 Then EnglishToBraille = EnglishToBraille & "("
                Case ")"                ')
                    ' C_11 still holds what the last "(" set, unless a digit from 1 to 9 cleared
                    ' it in between.
                    If P_模式 = 0 Then
                        If (CC2 >= "a" And CC2 <= "z") And C_11 = True Then
                            EnglishToBraille = EnglishToBraille & "7"
                        Else
                            EnglishToBraille = EnglishToBraille & ")"
                        End If
                    End If
                    If P_模式 = 1 Then
                        If CC2 <= "9" And CC2 >= "0" Then
                            EnglishToBraille = EnglishToBraille & ")"
                        Else
                            EnglishToBraille = EnglishToBraille & "7"
                        End If
                    End If
                    If P_模式 = 2 Then EnglishToBraille = EnglishToBraille & ")"
                Case "["                '[
                    ' Square brackets always carry a "," prefix. They become ",7" next to a
                    ' lowercase letter, or next to any letter for "]".
                    If CC >= "a" And CC <= "z" Then
                        EnglishToBraille = EnglishToBraille & ",7"
                    Else
                        EnglishToBraille = EnglishToBraille & ",("
                    End If
                Case "]"                ']
                    If (CC2 >= "a" And CC2 <= "z") Or (CC2 >= "A" And CC2 <= "Z") Then
                        EnglishToBraille = EnglishToBraille & ",7"
                    Else
                        EnglishToBraille = EnglishToBraille & ",)"
                    End If
                Case "?"                '?
                    If InStr("0123456789", Mid(STT, i - 1, 1)) > 0 Then
                        EnglishToBraille = EnglishToBraille & "_8"
                    Else
                        EnglishToBraille = EnglishToBraille & "8"
                    End If
                Case """"               '""
                    ' A quote after a space or at the start opens, becoming "8", or "8#" before a
                    ' digit. Otherwise it closes as "0", or "_0" after a digit.
                    If CC2 <= " " Then
                        If InStr("0123456789", Mid(STT, i + 1, 1)) > 0 Then
                            EnglishToBraille = EnglishToBraille & "8#"
                        Else
                            EnglishToBraille = EnglishToBraille & "8"
                        End If
                    Else
                        If InStr("0123456789", Mid(STT, i - 1, 1)) > 0 Then
                            EnglishToBraille = EnglishToBraille & "_0"
                        Else
                            EnglishToBraille = EnglishToBraille & "0"
                        End If
                    End If
                Case "`"              '`
                    If CC2 <= " " Then
                        EnglishToBraille = EnglishToBraille & ",8"
                    Else
                        EnglishToBraille = EnglishToBraille & ",0"
                    End If
                Case "*"                '*
                    EnglishToBraille = EnglishToBraille & "99"
                Case "/"                '/
                    If P_模式 = 1 And Left(STT, 1) = "/" And Right(STT, 1) = "/" And Len(STT) > 1 Then
                        EnglishToBraille = EnglishToBraille & "33"
                    Else
                        EnglishToBraille = EnglishToBraille & "/"
                    End If
                Case "\"                '\
                    EnglishToBraille = EnglishToBraille & "l"
                Case "'"                ''   
                    EnglishToBraille = EnglishToBraille & "'"
                Case "_"                '_
                    EnglishToBraille = EnglishToBraille & "-"
                Case "="                '=
                    EnglishToBraille = EnglishToBraille & " .k "
                Case "$"                ' $                   
                    EnglishToBraille = EnglishToBraille & "`s"
                Case "%"                '%
                    EnglishToBraille = EnglishToBraille & "`0"
                Case "&"                '&
                    EnglishToBraille = EnglishToBraille & "_&"
                Case "{"                '{
                    EnglishToBraille = EnglishToBraille & ".("
                Case "}"                '}
                    EnglishToBraille = EnglishToBraille & ".)"
                Case "<"                '<
                    EnglishToBraille = EnglishToBraille & " " & """" & "k" & " " '<    
                Case ">"                '>
                    EnglishToBraille = EnglishToBraille & " .1" & " " '>
                Case Else
                    EnglishToBraille = EnglishToBraille & CC1
            End Select
            ' Storing the lowercased character lets the next iteration test letters with a single
            ' range. After an ellipsis or underscore jump, this is the character that followed
            ' them.
            CC2 = LCase$(CC1)
        Next
        '-------------------------------------------------	
OUT_EDL:
    End Function

End Module
