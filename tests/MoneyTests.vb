''' <summary>
''' CONVERT_TOWORD spells an amount using the slash-separated strCurr: with N as the third part
''' whole amounts group into lakhs and crores, and with M into millions. The last part names the
''' fraction, so 12.75 ends in Seventy Five Paise, and zero gives an empty string. CONVERT_TOWORDnEW
''' spells 500000 as five hundred thousand. CalROffDiff returns the rounding difference, 6 − 5.55 =
''' 0.45, and passes the rounded value back by reference. putCommas1 groups digits in twos above the
''' thousands.
''' </summary>
Public Class MoneyTests
    <Fact>
    Public Sub AmountInWordsTakesTheCurrencyString()
        strCurr = "Rs/Rupees/N/Paise"
        Assert.Equal(" Twelve Lakhs Thirty Four Thousand Five Hundred And Sixty Seven  Only.", CONVERT_TOWORD(1234567))
        Assert.Equal(" One Crore Five  Only.", CONVERT_TOWORD(10000005))
        Assert.Equal(" Twelve  And Seventy Five  Paise Only.", CONVERT_TOWORD(12.75))
        Assert.Equal(" Twelve Lakhs Thirty Four Thousand Five Hundred And Sixty Seven  Only.", CONVERT_TOWORDnEW(1234567))
        Assert.Equal("", CONVERT_TOWORD(0))
        Assert.Equal(" Eight Hundred Fourteen  And Five  Paise Only.", CONVERT_TOWORD(814.05))
        Assert.Equal(" Fourteen  Only.", CONVERT_TOWORDnEW(14))
        Assert.Equal(" Five Hundred Thousand Only.", CONVERT_TOWORDnEW(500000))
        strCurr = "$/Dollars/M/Cents"
        Assert.Equal(" Twelve Millions Thirty Four Thousand Five Hundred Sixty Seven  And Twenty Five  Cents Only.", CONVERT_TOWORD(1234567.25))
    End Sub

    <Fact>
    Public Sub RoundOffGoesBothWays()
        Assert.Equal(6.0, CalcROff(5.55))
        Assert.Equal(5.0, CalcROff(5.45))
        Dim rounded As Double
        Assert.Equal(0.45, CalROffDiff(5.55, rounded))
        Assert.Equal(6.0, rounded)
        Assert.Equal(-0.45, CalROffDiff(5.45, rounded))
        Assert.Equal(5.0, rounded)
    End Sub

    <Fact>
    Public Sub AmountsAreGroupedAndAligned()
        Assert.Equal("12,34,567.50", putCommas1(1234567.5))
        Assert.Equal("    12", NumAlign(6, "12"))
        Assert.Equal("12    ", NumAlign2(6, "12"))
        Assert.Equal({"", ""}, {fmDis(2, "0"), fmDis(2, "")})
    End Sub
End Class
