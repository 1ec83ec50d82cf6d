' Converts Bopomofo text into a braille character string, and splits a space-separated string into
' up to three parts with capital letters marked. ConvertBopomofoToBraille reads each character and
' finds its position in a lookup string, then appends the character at the same position in a
' parallel output string; a medial followed by a final is merged into one output character.
' SetAbcParts fills SavedObject1, SavedObject2 and SavedString through MarkCapitalsWithComma.
Partial Module Module2
    Function ConvertBopomofoToBraille(ByVal PH As String) As String
        ' Any runtime error jumps to FINISH4, which returns the braille built so far.
        On Error GoTo FINISH4
        Dim I As Integer, J As Integer

        Dim ZhuYin, Ph1, Ph2, Ph3, NN, Brl As String
        ZhuYin = "opmqdfncklrkjeabighje*/|><!5w0%(vuxz:"
        Ph1 = "ㄅㄆㄇㄈㄉㄊㄋㄌㄍㄎㄏㄐㄑㄒㄓㄔㄕㄖㄗㄘㄙㄧㄨㄩㄚㄛㄜㄝㄞㄟㄠㄡㄢㄣㄤㄥㄦ"
        Ph2 = "'1`" & Chr(34) & "a"
        NN = "　ˊˇˋ˙"
        ' Ph3 holds two characters for each P4 punctuation mark, and a trailing space is trimmed
        ' on output.
        Ph3 = "2 ; , ;--28800{ 33o - l o "
        Dim P4 As String = "，；、「」『』（：）。！﹖"
        Dim Phx2 As String = "ㄚㄛㄝㄞㄠㄡㄢㄣㄤㄥ"
        Dim Phx1 As String = "ㄚㄛㄞㄟㄢㄣㄤㄥ"
        Dim Phx3 As String = "ㄝㄢㄣㄥ"
        ' Phx21, Phx22 and Phx23 are parallel to Phx2, Phx1 and Phx3, one pair for each medial.
        Dim Phx21 As String = ")0+5{st?.y"
        Dim Phx22 As String = "937$}=_&"
        Dim Phx23 As String = "8~46"
        Dim X As String
        Dim XX As String = ""
        Brl = ""


        For I = 1 To Len(PH)
            X = Mid(PH, I, 1)
            ' XX is the one-character lookahead used for tone and medial checks.
            If I < Len(PH) Then
                XX = Mid(PH, I + 1, 1)
            End If
            J = InStr(Ph1, X)

            ' Ph1 positions 1 to 21 are initials; from position 15 on, a following tone mark adds
            ' ":".
            If J > 0 And J < 22 Then
                Brl = Brl & Mid(ZhuYin, J, 1)
                If InStr(NN, XX) > 0 And J > 14 Then
                    Brl = Brl & ":"
                End If
            End If

            If J > 21 And J < 25 Then
                If InStr(Ph1, XX) > 24 Then
                    If J = 22 Then Brl = Brl & Mid(Phx21, InStr(Phx2, XX), 1)
                    If J = 23 Then Brl = Brl & Mid(Phx22, InStr(Phx1, XX), 1)
                    If J = 24 Then Brl = Brl & Mid(Phx23, InStr(Phx3, XX), 1)
                    I = I + 1
                Else
                    Brl = Brl & Mid(ZhuYin, J, 1)
                End If
            End If
            If J > 24 Then
                Brl = Brl & Mid(ZhuYin, J, 1)
            End If

            If InStr(NN, X) > 0 Then
                Brl = Brl & Mid(Ph2, InStr(NN, X), 1)
            End If
            If InStr(P4, X) > 0 Then
                Brl = Brl & RTrim(Mid(Ph3, InStr(P4, X) * 2 - 1, 2))
                ' The marks from position 10 on, "。！﹖", get a trailing space unless more
                ' punctuation follows.
                If InStr(P4, X) > 9 And InStr(P4, XX) = 0 Then
                    Brl = Brl & " "
                End If
            End If

            ' Spaces and control characters pass through unchanged.
            If X <= " " Then
                Brl = Brl & X
            End If
        Next
FINISH4:
        ConvertBopomofoToBraille = Brl
    End Function
    ''' <summary>
    ''' Puts a comma before each uppercase ASCII letter and lowercases it, so "Ab" becomes ",ab".
    ''' </summary>
    Function MarkCapitalsWithComma(ByVal ST As String) As String
        Dim S3 As String, A3 As String = ""
        For f = 1 To Len(ST)
            S3 = Mid(ST, f, 1)
            If S3 >= "A" And S3 <= "Z" Then
                A3 = A3 & "," & LCase(S3)
            Else
                A3 = A3 & S3
            End If
        Next
        Return A3
    End Function
    Sub SetAbcParts(ByVal ST As String)
        ' Resets all three to " ", which stays the result when ST contains no space.
        SavedObject1 = " " : SavedObject2 = " " : SavedString = " "
        On Error GoTo FINISH_ABC
        Dim A1 As Integer = InStr(ST, " ")
        Dim A2 As Integer = InStr(A1 + 1, ST, " ")
        If A1 > 0 And A2 > 0 Then
            SavedObject1 = MarkCapitalsWithComma(Mid(ST, 1, A1 - 1))
            SavedObject2 = MarkCapitalsWithComma(Mid(ST, A1 + 1, A2 - A1 - 1))
            ' The third part keeps all remaining text, so "Ab cd Ef gh" gives ",ab", "cd" and ",ef
            ' gh".
            SavedString = MarkCapitalsWithComma(Mid(ST, A2 + 1, Len(ST) - A2))
        End If
        If A1 > 0 And A2 = 0 Then
            SavedObject1 = MarkCapitalsWithComma(Mid(ST, 1, A1 - 1))
            SavedObject2 = MarkCapitalsWithComma(Mid(ST, A1 + 1, Len(ST) - A1))
        End If
FINISH_ABC:
    End Sub
    Function ISabc(ByVal ST As String) As Boolean
        If (ST >= "a" And ST <= "z") Or (ST >= "A" And ST <= "Z") Then ISabc = True Else ISabc = False
    End Function
End Module
