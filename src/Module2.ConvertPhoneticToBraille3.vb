' Maps a string of Bopomofo phonetic symbols to a string of ASCII characters, reading one
' character at a time and choosing each output with a Select Case. Consonants, the full-width
' space and tone marks each add a fixed character, and the initials ㄓ to ㄙ also add ":" when a
' space or tone mark follows them. Vowels, finals, punctuation and any unlisted character add
' nothing.
Partial Module Module2
    'ovbA(3047)文字轉點字函式
    Function ConvertPhoneticToBraille3(ByVal PH As String) As String
        'PH:注音符號
        Dim i As Integer
        ' Next_Pho is not cleared between passes, so on the last character it still holds that
        ' same character, and it stays empty for a one-character input.
        Dim tmPH, BR, Next_Pho As String
        Next_Pho = ""
        BR = ""
        tmPH = ""

        ' Mid$ is 1-based, so the loop runs from 1 to Len(PH), and an empty input skips the loop
        ' and returns an empty string.
        For i = 1 To Len(PH)

            tmPH = Mid$(PH, i, 1)
            If i < Len(PH) Then Next_Pho = Mid$(PH, i + 1, 1)

            Select Case tmPH
                Case "ㄅ"
                    BR += "o"
                Case "ㄆ"
                    BR += "p"
                Case "ㄇ"
                    BR += "m"
                Case "ㄈ"
                    BR += "q"
                Case "ㄉ"
                    BR += "d"
                Case "ㄊ"
                    BR += "f"
                Case "ㄋ"
                    BR += "n"
                Case "ㄌ"
                    BR += "c"
                ' ㄍ and ㄐ both give "k", ㄑ and ㄘ both give "j", and ㄒ and ㄙ both give "e", so the
                ' output cannot be mapped back one to one.
                Case "ㄍ"
                    BR += "k"
                Case "ㄎ"
                    BR += "l"
                Case "ㄏ"
                    BR += "r"
                Case "ㄐ"
                    BR += "k"
                Case "ㄑ"
                    BR += "j"
                Case "ㄒ"
                    BR += "e"
                Case "ㄓ"
                    BR += "a"
                    ' The ":" is added only when this initial is followed by a space or tone mark
                    ' and so has no vowel after it; for example "ㄓˋ" gives "a", then ":", then
                    ' Chr(34), which is a:".
                    If InStr("　ˊˇˋ˙", Next_Pho) > 0 Then BR += ":"
                Case "ㄔ"
                    BR += "b"
                    If InStr("　ˊˇˋ˙", Next_Pho) > 0 Then BR += ":"
                Case "ㄕ"
                    BR += "i"
                    If InStr("　ˊˇˋ˙", Next_Pho) > 0 Then BR += ":"
                Case "ㄖ"
                    BR += "g"
                    If InStr("　ˊˇˋ˙", Next_Pho) > 0 Then BR += ":"
                Case "ㄗ"
                    BR += "h"
                    If InStr("　ˊˇˋ˙", Next_Pho) > 0 Then BR += ":"
                Case "ㄘ"
                    BR += "j"
                    If InStr("　ˊˇˋ˙", Next_Pho) > 0 Then BR += ":"
                Case "ㄙ"
                    BR += "e"
                    If InStr("　ˊˇˋ˙", Next_Pho) > 0 Then BR += ":"
                ' Both branches leave BR unchanged, so ㄧ adds nothing whatever follows it.
                Case "ㄧ"
                    If Mid$(PH, i + 1, 1) = "" Then
                    Else
                        BR = BR
                    End If
                ' Medials and finals from here to ㄦ add nothing; for example "ㄅㄚˇ" gives "o`".
                Case "ㄨ"
                    BR = BR
                Case "ㄩ"
                    BR = BR
                Case "ㄚ"
                    BR = BR
                Case "ㄛ"
                    BR = BR
                Case "ㄜ"
                    BR = BR
                Case "ㄝ"
                    BR = BR
                Case "ㄞ"
                    BR = BR
                Case "ㄟ"
                    BR = BR
                Case "ㄠ"
                    BR = BR
                Case "ㄡ"
                    BR = BR
                Case "ㄢ"
                    BR = BR
                Case "ㄣ"
                    BR = BR
                Case "ㄤ"
                    BR = BR
                Case "ㄥ"
                    BR = BR
                Case "ㄦ"
                    BR = BR
                ' This full-width space is the same character as the first one in the look-ahead
                ' lists above.
                Case "　"
                    BR += "'"
                Case "ˊ"
                    BR += "1"
                Case "ˇ"
                    BR += "`"
                Case "ˋ"
                    BR += Chr(34)
                ' The neutral-tone dot gives "a", the same character that ㄓ gives.
                Case "˙"
                    BR += "a"
                ' Full-width punctuation is matched but adds nothing, the same result as an
                ' unlisted character.
                Case "，"
                    BR = BR
                Case "；"
                    BR = BR
                Case "、"
                    BR = BR
                Case "「" '方向符號(開始)
                    BR = BR
                Case "」" '方向符號(結尾)
                    BR = BR
                Case "『" '方向符號(開始)
                    BR = BR
                Case "』" '方向符號(結尾)
                    BR = BR
                Case "。"
                    BR = BR
                Case "："
                    BR = BR
                Case "！"
                    BR = BR
                Case "﹖"
                    BR = BR
            End Select

        Next i

        ' The result has one character per consonant, space or tone mark, plus one for each ":"
        ' added.
        ConvertPhoneticToBraille3 = BR

    End Function

End Module
