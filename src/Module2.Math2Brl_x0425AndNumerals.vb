' Converts text into braille ASCII. One function rewrites a linear math expression, and the other
' two rewrite numerals and a few punctuation marks. Each pads its input with a space on both
' sides, walks the original characters in order and appends to a result string, so what a
' character emits can depend on what has already been written. The math converter also keeps
' nesting counters for fraction and root groups across the walk, and it looks up non-ASCII symbols
' in the shared string P_MathS.
Partial Module Module2
    ''' <summary>
    ''' Emits each character's code in a single pass, adding markers around the text near each "_"
    ''' and depth marks inside fraction and root groups, then closes any group still open after the
    ''' loop.
    ''' </summary>
    Function Math2Brl_x0425(ByVal ST As String) As String
        ' Any runtime error jumps to FINISH and returns whatever RT holds so far.
        On Error GoTo FINISH

        Dim I, J, LL, U, K, P, N, pre1, A As Integer
        Dim flag_surd, flag_m3, flag_root, flag_bracket As Boolean
        Dim RT, CH1, PreCH, STP, Q, P_str As String
        Dim L As Integer
        Dim M As Integer
        Dim a_z As String = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"

        N = 1
        pre1 = 1
        M = 0
        L = 0
        P_str = ""

        ' The padding makes A run over exactly the original characters, and it keeps Mid(ST, A +
        ' 1, 1) valid for the last one.
        ST = " " & ST & " "
        ' U follows the current "_"; it moves to the next one after each close, and 0 turns the
        ' surd checks off.
        U = InStr(ST, "_")
        flag_surd = False
        flag_m3 = False
        RT = ""
        CH1 = ""
        STP = ""

        For A = 2 To Len(ST) - 1
            PreCH = Mid(ST, A, 1)
            ' Its own Select case is empty, so the backtick emits nothing itself; it only turns
            ' the opener into "_?" and the closer into "_#".
            If PreCH = "`" Then
                flag_m3 = True
                RT = RT & "_?"
            End If


            ' Only the two characters before the "_" are checked, and the opener goes before the
            ' first alphanumeric one. flag_surd is set even if neither is alphanumeric.
            If U > 0 And A >= U - 2 And A < U And flag_surd = False Then
                If InStr(a_z, PreCH) > 0 Then

                    If flag_m3 = False Then
                        RT = RT & "?"
                    End If
                End If
                If InStr(a_z, PreCH) > 0 Or A = U - 1 Then flag_surd = True
            End If


            ' The first non-alphanumeric within three characters after the "_" closes the group,
            ' e.g. "x_2+" gives "?x/2#+".
            If A > U And A <= U + 3 And flag_surd = True Then
                If InStr(a_z, PreCH) <= 0 Then

                    If flag_m3 = True Then
                        RT = RT & "_#"
                    Else
                        RT = RT & "#"
                    End If

                    flag_surd = False
                    flag_m3 = False
                    U = InStr(U + 1, ST, "_")
                End If
            End If

            ' Nesting is not counted, so the first closing bracket ends the number-sign
            ' suppression.
            If InStr("([{", PreCH) > 0 Then
                flag_bracket = True
            End If

            If InStr(")]}", PreCH) > 0 Then
                flag_bracket = False
            End If


            ' At an outermost "子", the code scans ahead to its balancing "母" and puts in P the
            ' number of "子" the group holds. J then stays at that "母", so inner "子" fail J < A and
            ' P keeps the outer count; "子子a母b母" gives P = 2.
            M = 0
            L = 0
            If PreCH = "子" And J < A Then
                P = 0

                For J = A To Len(ST) - 1
                    P_str = Mid(ST, J, 1)
                    If P_str = "子" Then
                        M = M + 1
                        P = P + 1
                    End If
                    If P_str = "母" Then
                        L = L + 1
                    End If
                    If M = L Then Exit For

                Next
            End If

            If PreCH = "子" Then
                N = N + 1
            End If
            ' pre1 starts at 1, and each "根" raises it until a "束" lowers it; "指" raises it here
            ' and lowers it again after its output. Depths beyond the first level emit pre1 - 2
            ' dots before the symbol.
            If PreCH = "根" Then
                pre1 = pre1 + 1
            End If
            If PreCH = "指" Then
                pre1 = pre1 + 1
            End If

            If PreCH <= "~" Then
                Select Case PreCH
                    Case "1", "2", "3", "4", "5", "6", "7", "8", "9", "0"
                        ' The number sign is written only at the start, after a space or after "
                        ' -", and never inside a bracket or surd group.
                        If ((A = 2) Or Right(RT, 1) = " " Or Right(RT, 2) = " -" Or Right(RT, 2) = "-") And flag_bracket = False And flag_surd = False Then
                            RT = RT & "#" & PreCH
                        Else
                            RT = RT & PreCH
                        End If
                    Case "_"
                        RT = RT & "/"
                    Case ","
                        RT = RT & ", "
                    Case "\"
                        RT = RT & "/"
                    Case "="
                        RT = RT & " .k "
                    Case ">"
                        RT = RT & " .1 "
                    Case "<"
                        RT = RT & " ""k "
                    Case "%"
                        RT = RT & "`0"
                    Case "*"
                        RT = RT & "`*"
                    ' Outside fractions, "/" becomes "./". Inside, commas show depth: with P = 2,
                    ' the outer level (N = 2) writes ",/" and the inner level (N = 3) writes "/".
                    Case "/"
                        If N = 1 Then
                            RT = RT & "./"
                        Else
                            If (P - N + 1) > 0 Then
                                RT = RT & CopyString(",", (P - N + 1)) & "/"
                            Else
                                RT = RT & "/"
                            End If
                        End If
                    Case "?"
                        RT = RT & "="
                    Case "["
                        RT = RT & "`("
                    Case "]"
                        RT = RT & "`)"
                    Case "{"
                        RT = RT & ".("
                    Case "}"
                        RT = RT & ".)"
                    Case "!"
                        RT = RT & "&"
                    Case "^"
                        RT = RT & "~"
                    Case "A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"
                        RT = RT & "," & LCase(PreCH)
                    Case "@"
                        If A < Len(ST) Then

                            If InStr(" =<>", Mid(ST, A + 1, 1)) > 0 Then
                                RT = RT & "~2"
                            Else
                                RT = RT & "~2"""
                            End If
                        Else
                            RT = RT & "~2"
                        End If

                    Case Chr(13)
                        RT = RT & Chr(13)
                    Case Chr(10)
                        RT = RT & Chr(10)
                    Case ":"
                        RT = RT & " ""1 "
                    Case "`"
                    Case Else
                        RT = RT & PreCH
                End Select
            End If

            If PreCH > "~" Then

                ' Each symbol in P_MathS is followed by its code up to a carriage return, and at
                ' most 20 characters are copied; a symbol that isn't found emits nothing.
                I = InStr(P_MathS, PreCH)
                Q = ""
                For LL = I + 1 To I + 20
                    STP = Mid(P_MathS, LL, 1)
                    If STP = Chr(13) Then Exit For
                    Q = Q & STP
                Next
                If I > 0 Then

                    If pre1 > 2 Then
                        If PreCH = "根" And flag_root = False Then
                            RT = RT & CopyString(".", (pre1 - 2))
                        End If
                        If PreCH = "束" Then
                            RT = RT & CopyString(".", (pre1 - 2))
                        End If
                        If PreCH = "指" Then
                            RT = RT & CopyString(".", (pre1 - 2))
                            flag_root = True
                        End If
                        If PreCH = "根" Then
                            flag_root = False
                        End If
                    End If


                    ' N is already raised for "子" and not yet lowered for "母", so both ends of a
                    ' group get the same comma count as "/".
                    If (PreCH = "子" Or PreCH = "母") And (P - N + 1) > 0 Then
                        RT = RT & CopyString(",", (P - N + 1))
                    End If

                    ' A fraction right after a digit is wrapped in "_". K remembers its level so
                    ' that only the matching "母" writes the closing one.
                    If PreCH = "子" And CH1 >= "0" And CH1 <= "9" Then
                        RT = RT & "_"
                        K = N
                    End If

                    If PreCH = "母" And N = K Then
                        RT = RT & "_"
                        K = 0
                    End If
                    RT = RT & Q

                End If
                If PreCH = "母" Then N = N - 1
                If PreCH = "束" Then pre1 = pre1 - 1
                If PreCH = "指" Then pre1 = pre1 - 1

                If PreCH = "　" Then RT = RT & " "
            End If
            CH1 = PreCH
        Next
        If flag_m3 Then RT = RT & "_#"
        If flag_surd Then RT = RT & "#"

FINISH:
        Return RT
    End Function
    ''' <summary>
    ''' Keeps only characters found in STP_nu and writes the character at the same position in
    ''' STP_alph, so full-width 1-9 and 0 become a-i and j and everything else is dropped. "#" is
    ''' added only when the first character is mapped, e.g. "１２" gives "#ab".
    ''' </summary>
    Function ConvertFullWidthNumerals(ByVal ST As String) As String
        On Error GoTo -1
        Dim STP, STP_alph, STP_nu, RT As String, J As Integer
        RT = ""
        STP_alph = "---jabcdefghi44 #"
        STP_nu = "＿－／０１２３４５６７８９‧．　　"
        ST = " " & ST & " "
        For J = 2 To Len(ST) - 1
            STP = Mid(ST, J, 1)
            If InStr(STP_nu, STP) > 0 Then
                If J = 2 Then RT = RT & "#"
                RT = RT & Mid(STP_alph, InStr(STP_nu, STP), 1)
            End If
        Next

        Return RT

    End Function
    ''' <summary>
    ''' Writes digits as a-j with "#" at the start or after a space, marks capitals with a comma and
    ''' rewrites a few punctuation marks. Other characters pass through unchanged, e.g. "Ab 12"
    ''' gives ",ab #ab".
    ''' </summary>
    Function ConvertNumeralsToBraille(ByVal ST As String) As String

        Dim STP, STP_alph, RT As String, J, P As Integer

        STP_alph = "jabcdefghi"
        Dim STP_nu2 As String = "0123456789"
        RT = ""
        ' Only the first "--" is replaced, and the Select later writes that "#" as " #".
        P = InStr(ST, "--")
        If P > 0 Then ST = Left(ST, P - 1) & "#" & Right(ST, Len(ST) - P - 1)
        ST = " " & ST & " "
        For J = 2 To Len(ST) - 1
            STP = Mid(ST, J, 1)
            If STP >= "A" And STP <= "Z" Then
                RT = RT & ","
                STP = LCase(STP)
            End If
            ' The jump skips the Select so Case Else does not also append the digit itself.
            If InStr(STP_nu2, STP) > 0 Then
                If J = 2 Or Right(RT, 1) = " " Then RT = RT & "#"
                RT = RT & Mid(STP_alph, InStr(STP_nu2, STP), 1)
                GoTo jump1
            End If
            Select Case STP
                Case "#"
                    RT = RT & " #"
                Case "."
                    RT = RT & "4"
                Case "~"
                    RT = RT & "-"
                Case ":"
                    RT = RT & "3"
                Case "/"
                    RT = RT & "-"
                Case "$"
                    RT = RT & "4#"
                Case ","
                    RT = RT & "1 "
                Case Else
                    RT = RT & STP
            End Select
jump1:
        Next

        Return RT


    End Function

End Module
