' Rewrites input strings character by character into ASCII code strings by table lookup. Key2Math1
' maps each symbol, digit and capital letter to a fixed replacement, sometimes depending on the
' neighbouring character. ZhuyinToBraille and ZhuyinToBrailleUnspaced turn Zhuyin phonetic text
' into codes through parallel lookup strings, merging a medial with the final after it and
' emitting a code for each tone mark. The two Zhuyin functions share identical logic except for
' one padding step. No state is kept between calls.
Partial Module Module2

    Public Function Key2Math1(ST As String) As String
        Dim STC As String = ""
        Dim CH As String
        Dim I As Integer
        Dim L As Short
        Dim SM1 As String = "abcdefghijklmnopqrstuvwxyz"
        Dim SM2 As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Key2Math1 = ""

        ' L is a Short, so input longer than 32767 characters overflows on this assignment.
        L = Len(ST)
        For I = 1 To L
            CH = Mid(ST, I, 1)

            Select Case CH
                Case "1", "2", "3", "4", "5", "6", "7", "8", "9", "0"
                    ' A digit gets "#" only at the start of a number run: "x12" stays "x12", while
                    ' "12" becomes "#12" because the second digit sees "#1" before it.
                    If I = 1 Or Right(STC, 1) = " " Then
                        STC = STC & "#" & CH
                    ElseIf Mid(ST, I - 1, 1) = ")" Then
                        STC = STC & ";" & CH
                    Else
                        STC = STC & CH
                    End If
                Case "["
                    STC = STC & "$<"
                Case "]"
                    STC = STC & "$%"
                Case ">"
                    If I < L Then
                        If Mid(ST, I + 1, 1) = "<" Then
                            STC = STC & " $3o${3 "
                            I = I + 1

                        Else
                            STC = STC & " $o "

                        End If
                    Else
                        STC = STC & " $o "
                    End If

                Case "<"
                    STC = STC & " $< "
                Case "←"
                    STC = STC & " ${ "
                Case "→"
                    STC = STC & " $o "
                Case "↑"
                    STC = STC & " $< "
                Case "↓"
                    STC = STC & " $% "
                Case "-"
                    STC = STC & "_-"
                Case "="
                    STC = STC & " .k "
                Case "%"
                    STC = STC & "`0"
                Case "*"
                    STC = STC & "~-" & """"
                Case "/"
                    STC = STC & "./"
                Case "?"
                    STC = STC & "="
                Case "{"
                    STC = STC & ".("
                Case "}"
                    STC = STC & ".)"
                Case "!"
                    STC = STC & "&"
                Case "^"
                    STC = STC & "~+" & """"

                ' A capital letter becomes "," plus its lowercase form. Lowercase letters reach
                ' Case Else and are copied unchanged.
                Case "A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"
                    STC = STC & "," & LCase(CH)

                Case ":"
                    STC = STC & " " & """1 "

                Case "："
                    STC = STC & "_3"

                ' The full-width space and full-width plus sign are normalised to their ASCII
                ' forms.
                Case "　"
                    STC = STC & " "
                Case "＋"
                    STC = STC & "+"
                Case Else
                    STC = STC & CH
            End Select
        Next


        Key2Math1 = STC
    End Function

    Function ZhuyinToBraille(ByRef PH As String) As String
        On Error GoTo err_
        Dim C, A As Integer
        Dim Z, R1 As String
        ' PHA and PHB are parallel. The Zhuyin symbol at position n of PHB yields the character at
        ' position n of PHA. Positions 1–21 are initials, 22–24 are ㄧㄨㄩ, and 25–37 are finals.
        Dim PHA As String = "opmqdfncklrkjeabighje*/|><!5w0%(vuxz:"
        Dim PHB As String = "ㄅㄆㄇㄈㄉㄊㄋㄌㄍㄎㄏㄐㄑㄒㄓㄔㄕㄖㄗㄘㄙㄧㄨㄩㄚㄛㄜㄝㄞㄟㄠㄡㄢㄣㄤㄥㄦ"
        Dim PHC As String = "'1`""a"
        Dim PHM As String = " ˊˇˋ˙"
        ' Each Vowel1x list pairs by position with the Vowel2x list of the same row. They give the
        ' merged code for ㄧ, ㄨ or ㄩ followed by that final.
        Dim Vowel11 As String = "ㄚㄛㄝㄞㄠㄡㄢㄣㄤㄥ"
        Dim Vowel13 As String = "ㄚㄛㄞㄟㄢㄣㄤㄥ"
        Dim Vowel14 As String = "ㄝㄢㄣㄥ"
        Dim Vowel21 As String = ")0+5{st?.y"
        Dim Vowel22 As String = "937$}=_&"
        Dim Vowel23 As String = "8~46"
        R1 = "" : ZhuyinToBraille = ""

        For C = 1 To Len(PH)
            Z = Mid(PH, C, 1)

            ' On the last character R1 is not cleared and keeps the previous lookahead.
            If C < Len(PH) Then R1 = Mid(PH, C + 1, 1)

            A = InStr(PHB, Z)
            If A > 0 And A < 22 Then
                ZhuyinToBraille = ZhuyinToBraille & Mid(PHA, A, 1)
                ' Initials ㄓ through ㄙ (positions 15–21) get an extra ":" when a tone mark,
                ' including the space, follows them directly.
                If InStr(PHM, R1) > 0 And A > 14 Then ZhuyinToBraille = ZhuyinToBraille & ":"
            End If
            If A > 21 And A < 25 Then
                ' Example: for "ㄧㄢ", ㄢ sits at position 33 of PHB, which is above 24. It is 7th in
                ' Vowel11, so the 7th character of Vowel21, "t", is emitted and ㄢ is skipped. A
                ' final missing from the matching Vowel1x list gives Mid a start of 0, which
                ' raises an error.
                If InStr(PHB, R1) > 24 Then
                    If A = 22 Then ZhuyinToBraille = ZhuyinToBraille & Mid(Vowel21, InStr(Vowel11, R1), 1)
                    If A = 23 Then ZhuyinToBraille = ZhuyinToBraille & Mid(Vowel22, InStr(Vowel13, R1), 1)
                    If A = 24 Then ZhuyinToBraille = ZhuyinToBraille & Mid(Vowel23, InStr(Vowel14, R1), 1)
                    C = C + 1
                Else
                    ZhuyinToBraille = ZhuyinToBraille & Mid(PHA, A, 1)
                End If
            End If
            If A > 24 Then
                ZhuyinToBraille = ZhuyinToBraille & Mid(PHA, A, 1)
            End If
            ' A tone mark maps by position in PHM to PHC. Only one space is added, whenever the
            ' output length is not a multiple of three. A non-space tone also skips the character
            ' after it.
            If InStr(PHM, Z) > 0 Then
                ZhuyinToBraille = ZhuyinToBraille & Mid(PHC, InStr(PHM, Z), 1)
                If Len(ZhuyinToBraille) Mod 3 > 0 Then ZhuyinToBraille = ZhuyinToBraille & " "
                If Z > " " Then C = C + 1
            End If
        Next

' Any runtime error jumps here and returns whatever output was built up to that point.
err_:
    End Function
    ''' <summary>
    ''' Same conversion as ZhuyinToBraille, but no space is appended after a tone code, so output
    ''' length follows the input alone.
    ''' </summary>
    Function ZhuyinToBrailleUnspaced(ByRef PH As String) As String
        On Error GoTo err_
        Dim C, A As Integer
        Dim Z, R1 As String
        Dim PHA As String = "opmqdfncklrkjeabighje*/|><!5w0%(vuxz:"
        Dim PHB As String = "ㄅㄆㄇㄈㄉㄊㄋㄌㄍㄎㄏㄐㄑㄒㄓㄔㄕㄖㄗㄘㄙㄧㄨㄩㄚㄛㄜㄝㄞㄟㄠㄡㄢㄣㄤㄥㄦ"
        Dim PHC As String = "'1`""a"
        Dim PHM As String = " ˊˇˋ˙"
        Dim Vowel11 As String = "ㄚㄛㄝㄞㄠㄡㄢㄣㄤㄥ"
        Dim Vowel13 As String = "ㄚㄛㄞㄟㄢㄣㄤㄥ"
        Dim Vowel14 As String = "ㄝㄢㄣㄥ"
        Dim Vowel21 As String = ")0+5{st?.y"
        Dim Vowel22 As String = "937$}=_&"
        Dim Vowel23 As String = "8~46"
        R1 = "" : ZhuyinToBrailleUnspaced = ""

        For C = 1 To Len(PH)
            Z = Mid(PH, C, 1)

            If C < Len(PH) Then R1 = Mid(PH, C + 1, 1)

            A = InStr(PHB, Z)
            If A > 0 And A < 22 Then
                ZhuyinToBrailleUnspaced = ZhuyinToBrailleUnspaced & Mid(PHA, A, 1)
                If InStr(PHM, R1) > 0 And A > 14 Then ZhuyinToBrailleUnspaced = ZhuyinToBrailleUnspaced & ":"
            End If
            If A > 21 And A < 25 Then
                If InStr(PHB, R1) > 24 Then
                    If A = 22 Then ZhuyinToBrailleUnspaced = ZhuyinToBrailleUnspaced & Mid(Vowel21, InStr(Vowel11, R1), 1)
                    If A = 23 Then ZhuyinToBrailleUnspaced = ZhuyinToBrailleUnspaced & Mid(Vowel22, InStr(Vowel13, R1), 1)
                    If A = 24 Then ZhuyinToBrailleUnspaced = ZhuyinToBrailleUnspaced & Mid(Vowel23, InStr(Vowel14, R1), 1)
                    C = C + 1
                Else
                    ZhuyinToBrailleUnspaced = ZhuyinToBrailleUnspaced & Mid(PHA, A, 1)
                End If
            End If
            If A > 24 Then
                ZhuyinToBrailleUnspaced = ZhuyinToBrailleUnspaced & Mid(PHA, A, 1)
            End If
            If InStr(PHM, Z) > 0 Then
                ZhuyinToBrailleUnspaced = ZhuyinToBrailleUnspaced & Mid(PHC, InStr(PHM, Z), 1)

                ' Because ˊ, ˇ, ˋ and ˙ all sort above the space character, only the first-tone
                ' space skips nothing.
                If Z > " " Then C = C + 1
            End If
        Next

err_:
    End Function


End Module
