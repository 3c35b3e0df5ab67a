''' <summary>
''' Rules the jobs rest on that need no database: modCommon's helpers and RepMod's text layout.
''' </summary>
Public Class RulesTests

    <Fact>
    Public Sub NDays_GivesDaysOfTheMonth_InGregorianLeapYears()
        ' Months 1 to 12 give their lengths. Month 0 or 13 gives 0 rather than an error.
        Assert.Equal({31, 30, 31, 0}, {NDays(1, 2023), NDays(4, 2023), NDays(0, 2023), NDays(13, 2023)})
        ' 2000 and 2024 are leap years. 1900 and 2100 are not, being divisible by 100 but not by
        ' 400.
        Assert.Equal({29, 28, 29, 28}, {NDays(2, 2000), NDays(2, 1900), NDays(2, 2024), NDays(2, 2100)})
    End Sub

    <Fact>
    Public Sub Checknull_ReplacesOnlyDBNull()
        Assert.Equal("x", checknull(DBNull.Value, "x"))
        ' Any value that is not DBNull, even 0, comes back unchanged.
        Assert.Equal(0, checknull(0, "x"))
    End Sub

    <Fact>
    Public Sub FormatText_PadsDecimalsWithoutGrouping()
        Dim rep As New RepMod
        ' Two decimals with no thousands separator, even at a width of 11.
        Assert.Equal("1234.50", rep.FormatText(1234.5, 11, 2))
        Assert.Equal("0.00", rep.FormatText("0", 11, 2))
        ' An empty string gives Nothing, not "0.00".
        Assert.Null(rep.FormatText("", 11, 2))
    End Sub

    <Fact>
    Public Sub StrFormat_TurnsLineBreaksIntoSpaces()
        Dim rep As New RepMod
        ' A CR+LF pair becomes two spaces and a lone LF one space.
        Assert.Equal("a  b c", rep.StrFormat("a" & vbCrLf & "b" & vbLf & "c"))
    End Sub

End Class
