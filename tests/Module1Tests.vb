<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The conversion routines of Module1, called as the editor calls them, with the tables and
' switches they read set first.
Public Class Module1Tests
    <Fact>
    Public Sub STautoTEST_LaysOutQuestionsWithTheirOptions()
        P_other = ""
        Dim txt = "1.Which is red?" & vbLf & "(A)apple" & vbLf & "(B)sky" & vbLf & "2.Which is blue?" & vbLf & "(A)apple (B)sky"
        Assert.Equal("1.Which is red?" & vbLf & "  (A) apple" & vbLf & "  (B) sky" & vbLf & vbLf &
                     "  2. Which is blue?" & vbLf & "  (A) apple" & vbLf & "  (B) sky", STautoTEST(txt))
    End Sub
End Class
