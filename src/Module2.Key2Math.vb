' Rewrites a string one character at a time into another notation, appending a mapped token for
' each character to an output buffer. It pads the input with a space at each end, tracks whether
' the scan is inside brackets, and reads one character ahead for ">=", "<=" and "@". Any runtime
' error returns the text built so far.
Partial Module Module2
    '半型轉全型
    Public Function Key2Math(ST As String) As String
        ' Any error jumps to Final1, so the caller gets a partial result rather than an exception.
        On Error GoTo Final1
        Dim T1 As String = "" 'temp
        Dim A1 As String
        Dim x As Integer
        Dim J As Boolean = False
        ' Because of the padding, the loop from 2 to Len - 1 visits exactly the original
        ' characters, and Mid(XST, x + 1, 1) never reads past the end.
        Dim XST As String = " " & ST & " "
        For x = 2 To Len(XST) - 1
            A1 = Mid(XST, x, 1)
            ' J stays True from an opening bracket until any closing bracket, and nesting is not
            ' counted.
            If InStr("([{", A1) > 0 Then J = True
            If InStr(")]}", A1) > 0 Then J = False
            Select Case A1
                Case "," ' ,
                    T1 = T1 & ", "
                Case "1", "2", "3", "4", "5", "6", "7", "8", "9", "0" '數字
                    ' And binds tighter than Or, so Not J only limits the "-" tests. For "12", the
                    ' "1" at x = 2 becomes "#1" and the "2" is appended plainly, giving "#12".
                    If x = 2 Or Right(T1, 1) = " " Or (Right(T1, 2) = " -" Or Right(T1, 2) = "-") And Not J Then
                        T1 = T1 & "#" & A1
                    Else
                        T1 = T1 & A1
                    End If
                Case "_" ' 下劃線符'空白符
                    T1 = T1 & "?"
                Case "\" ' 運算符'負正符
                    T1 = T1 & "/"
                Case "=" ' 關係符'連結號
                    T1 = T1 & " .k "
                Case ">" ' 大於符
                    If Mid(XST, x + 1, 1) = "=" Then
                        T1 = T1 & " .1: "
                        ' Skips the "=" so it is not translated again as " .k ".
                        x = x + 1
                    Else
                        T1 = T1 & " .1 "
                    End If
                Case "<" ' 小於符
                    If Mid(XST, x + 1, 1) = "=" Then
                        T1 = T1 & " " & ChrW(34) & "k: "
                        x = x + 1
                    Else
                        T1 = T1 & " " & ChrW(34) & "k "
                    End If
                Case "%" ' (%) ' PercentageSign ' Prozentzeichen
                    T1 = T1 & "`0"
                Case "*" ' (*) ' AsteriskOperator
                    T1 = T1 & "`*"
                Case "/" ' (/) ' topDivide
                    T1 = T1 & "./"
                Case "?" ' (?) ' Question Mark == not Equal
                    T1 = T1 & "="
                Case "[" ' (起始括弧)
                    T1 = T1 & "`("
                Case "]" ' (結束括弧)
                    T1 = T1 & "`)"
                Case "{" ' (起始括弧)
                    T1 = T1 & ".("
                Case "}" ' (結束括弧)
                    T1 = T1 & ".)"
                Case "!" '輸入相對文字
                    T1 = T1 & "&"
                Case "^" '輸入顏色符
                    T1 = T1 & "$"
                Case "A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M" _
               , "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"
                    T1 = T1 + "," & A1
                Case "@"
                    T1 = T1 & "~2"
                    ' A real character follows only when x < Len - 1, since the last position is
                    ' the padding space.
                    If x < Len(XST) - 1 Then
                        If InStr(" =<>", Mid(XST, x + 1, 1)) > 0 Then 'ST Number
                            T1 = T1 + ChrW(&HFF02)
                        Else
                            T1 = T1 + ChrW(&HFF02) & """"
                        End If
                    Else
                        T1 = T1 + ChrW(&HFF02)
                    End If
                Case "：" ' (...)
                    T1 = T1 & " ""1 "
                Case ":"
                    T1 = T1 + ChrW(&HFF1A)
                Case "？"
                    T1 = T1 & "_3"
                ' Unlisted characters, including lowercase letters, pass through unchanged.
                Case Else
                    T1 = T1 + A1
            End Select
        Next x
Final1:
        Return T1
    End Function

End Module
