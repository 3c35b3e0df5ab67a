''' <summary>
''' Rules the jobs rest on that need no database: modCommon's helpers and RepMod's text layout.
''' </summary>
Public Class RulesTests

    <Fact>
    Public Sub NDays_GivesDaysOfTheMonth()
        Assert.Equal(31, NDays(1, 2023))
        Assert.Equal(30, NDays(4, 2023))
        Assert.Equal(29, NDays(2, 2024))
        Assert.Equal(28, NDays(2, 2023))
        Assert.Equal(31, NDays(0, 2023))
        Assert.Equal(0, NDays(13, 2023))
    End Sub

    <Fact>
    Public Sub Fnrepeat_GivesOneDashLessThanAsked()
        Assert.Equal("----", fnrepeat(5))
        Assert.Null(fnrepeat(1))
    End Sub

    <Fact>
    Public Sub Checknull_ReplacesOnlyDBNull()
        Assert.Equal("x", checknull(DBNull.Value, "x"))
        Assert.Equal(0, checknull(0, "x"))
    End Sub

    <Fact>
    Public Sub Heading_SplitsTitlesAndWidths()
        Dim rep As New RepMod
        Dim sFile As String = "heading_test.txt"
        rep.Generate_Textfilename(sFile)
        rep.Heading("Party Name_30;Amount_12")
        rep.ClosePrint()
        Assert.Equal(2, rep.Ncols)
        Dim sLine As String = File.ReadAllLines(Path.Combine(Path.GetDirectoryName(GetType(RepMod).Assembly.Location), sFile))(0)
        Assert.Equal(Space(4) & "Sno.  " & Space(2) & "Party Name" & Space(22) & "Amount" & Space(8), sLine)
    End Sub

    <Fact>
    Public Sub FormatText_PadsDecimalsWithoutGrouping()
        Dim rep As New RepMod
        Assert.Equal("1234.50", rep.FormatText(1234.5, 11, 2))
        Assert.Equal("0.00", rep.FormatText("0", 11, 2))
        Assert.Null(rep.FormatText("", 11, 2))
    End Sub

    <Fact>
    Public Sub StrFormat_TurnsLineBreaksIntoSpaces()
        Dim rep As New RepMod
        Assert.Equal("a  b c", rep.StrFormat("a" & vbCrLf & "b" & vbLf & "c"))
    End Sub

End Class
