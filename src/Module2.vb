' Finds a Braille code in Module1.BraillePages by binary search and returns the text stored after
' it, and repeats strings.
Partial Module Module2
    Public LargeValue As Short


    Public Function BrailleToPhonetic(ByVal txt As String) As String
        Dim middle As Integer, First As Integer, Last As Integer
        Dim found As Integer = 0
        Last = Module1.P_bpMax
        First = 1
        Do
            middle = (First + Last) \ 2
            ' Keys are three characters wide, so a two-character code is padded, e.g. "ab" becomes
            ' "ab ".
            If Len(txt) = 2 Then txt = txt & " "
            If Left(Module1.BraillePages(middle), 3) = txt Then
                found = middle
                Exit Do
            ElseIf Left(Module1.BraillePages(middle), 3) > txt Then
                Last = middle - 1
            Else
                First = middle + 1
            End If
        Loop Until First > Last

        ' Index 0 is never searched, so zero marks a miss, which returns a single space.
        If found = 0 Then
            BrailleToPhonetic = " "
        Else
            BrailleToPhonetic = Right(Module1.BraillePages(found), Len(Module1.BraillePages(found)) - 3)
        End If
    End Function

    ''' <summary>
    ''' Returns TXT repeated N times; zero or a negative N gives an empty string.
    ''' </summary>
    Function CopyString(ByVal TXT As String, ByVal N As Integer) As String
        CopyString = ""
        For i = 1 To N
            CopyString = CopyString + TXT
        Next
    End Function

End Module
