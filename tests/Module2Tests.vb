' The conversion routines of Module2, called as the editor calls them, with the tables and
' switches they read set first.
Public Class Module2Tests
    <Fact>
    Public Sub Eng2Brl_old_FillsThePageNumberLine()
        LineLength = 10
        Assert.Equal(New String("-"c, 25) & " #ab", Eng2Brl_old("/p.12"))
        Assert.Equal(New String(""""c, 21) & " #ab #ac", Eng2Brl_old("/p.12--13"))
        LineLength = 40
        Assert.Equal(" " & New String("-"c, 34) & " #ab", Eng2Brl_old("/p.12"))
    End Sub

    <Fact>
    Public Sub Math2Brl_x0425_MarksNestedFractionsAndRoots()
        P_MathS = "子?" & vbCr & "母#" & vbCr & "根>" & vbCr & "束}" & vbCr
        Assert.Equal(",??1/2#,/3,#", Math2Brl_x0425("子子1/2母/3母"))
        Assert.Equal(">.>2.}x}", Math2Brl_x0425("根根2束x束"))
    End Sub
End Class
