' Math2Ss turns a math-style expression into display text by replacing its markup with Chinese
' marker characters. These spans get opening and closing markers: "`??…##" spans, "??…##" spans,
' backtick-led identifier runs and underscore-joined identifier runs. Literal underscores inside
' them become 橫. HL_case separately converts full-width characters to half-width ones by matching
' positions in two parallel strings.
Partial Module Module2
    Public Function Math2Ss(ByVal st As String) As String '轉為文字，set prop.html 否則會自動加入eng <wbr>
        '需保留底線 但不可能和原碼搞混!!!!
        On Error GoTo err0
        Dim eng As String
        eng = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ_"
        '-因為^^中可能包含 A-Z 故會誤判，須先處理
        If st = "_" Then Return "橫"
        If st = "??" Then Return "子"
        If st = "##" Then Return "母"
        Dim i, j, k, l As Integer
        Dim s1, s As String
        ' The trailing space means a run ending the input still meets a non-identifier character,
        ' so its closing marker is added. It is stripped again before returning.
        st = st + " "
RESCAN:
        ' "`??" is handled before "??" so the plain "??" search never matches inside it. Each
        ' rewrite consumes its tokens, so RESCAN repeats until none remain.
        k = InStr(st, "`??") 'CHT '`??OR`[[]]
        If k > 0 Then
            l = InStr(k, st, "##") '另一邊 找`?WWW ## 皆為格式標示
            If l = 0 Then GoTo err0
            s = Mid(st, k, l - k + 2)
            s = s.Replace("`??", "帶")
            s = s.Replace("##", "素")
            s = s.Replace("_", "橫")
            st = Mid(st, 1, k - 1) + s + Mid(st, l + 2, st.Length - l - 1)
            GoTo RESCAN
        End If
        k = InStr(st, "??") 'CHT '`??OR`[[]]
        If k > 0 Then
            l = InStr(k, st, "##") '另一邊 找`[[]]
            If l = 0 Then GoTo err0
            s = Mid(st, k, l - k + 2)
            s = s.Replace("??", "子")
            s = s.Replace("##", "母")
            s = s.Replace("_", "橫")
            st = Mid(st, 1, k - 1) + s + Mid(st, l + 2, st.Length - l - 1)
            GoTo RESCAN
        End If
        k = InStr(st, "`") 'CHT '第一個`
        Dim s2 As String
        ' Example: "`ab+c " becomes "帶ab素+c ". 帶 replaces the backtick, the letters are copied,
        ' and 素 is inserted before the first non-identifier character.
        Do While k > 0
            s1 = Mid(st, 1, k - 1) + "帶"
            For i = k + 1 To st.Length
                s = Mid(st, i, 1)
                j = InStr(eng, s)
                If j > 0 Then
                    s2 = s
                    If s = "_" Then s2 = "橫"
                    s1 = s1 + s2
                Else
                    s1 = s1 + "素" + s
                    Exit For
                End If
            Next i
            st = s1 + Mid(st, i + 1, st.Length - i)
            k = InStr(st, "`")
        Loop
        ' Example: "x_1+y " becomes "子x橫1母+y ". The scan walks left to the run start, then copies
        ' the run, turning "_" into 橫.
        k = InStr(st, "_")
        Do While k > 0
            For i = k To 1 Step -1
                s = Mid(st, i, 1)
                j = InStr(eng, s)
                ' If the run reaches the string start, the loop ends with i = 0, so Mid(st, 1, 0)
                ' gives an empty prefix.
                If j = 0 Then Exit For
            Next i
            s1 = Mid(st, 1, i) + "子"
            k = i
            For i = k + 1 To st.Length
                s = Mid(st, i, 1)
                j = InStr(eng, s)
                If j > 0 Then
                    s2 = s
                    If s = "_" Then s2 = "橫"
                    s1 = s1 + s2
                Else
                    s1 = s1 + "母" + s
                    Exit For
                End If
            Next i
            st = s1 + Mid(st, i + 1, st.Length - i)
            k = InStr(st, "_")
        Loop
        st = Mid(st, 1, st.Length - 1)
        Math2Ss = st
        Exit Function
err0:
        ' Any runtime error, or a "??" with no closing "##", returns "xxx" instead of raising.
        Math2Ss = "xxx"
    End Function
    Public Function HL_case(ByVal ST As String) As String
        Dim emp, zmp, big, sma As String
        Dim k As Integer
        zmp = "　＋－＊／＝〔〕｛｝；：，．＜＞？‘～｜＼０１２３４５６７８９ａｂｃｄｅｆｇｈｉｊｋｌｍｎｏｐｑｒｓｔｕｖｗｘｙｚＡＢＣＤＥＦＧＨＩＪＫＬＭＮＯＰＱＲＳＴＵＶＷＸＹＺ！＠＃＄％︿＆＊（）＿"
        emp = " +-*/=[]{};:,.<>?`~|\0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ!@#$%^&*()-"
        ' Replacement works by index. Each character of zmp must sit at the same position as its
        ' half-width counterpart in emp.
        For k = 1 To Len(zmp)
            big = Mid(zmp, k, 1)
            sma = Mid(emp, k, 1)
            ST = ST.Replace(big, sma)
        Next
        Return ST
    End Function
End Module
