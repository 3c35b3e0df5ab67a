''' <summary>
''' The routines nothing in the program calls yet: RepMod's text report written from a recordset of
''' the sales table (read back from the file), modCommon.GetFieldFilter and frmSample's helpers on
''' report 1001.
''' </summary>
Public Class TextReportTests
    Inherits DatabaseTest

    Private Function NewReport(ByVal sFile As String) As RepMod
        Dim rep As New RepMod
        ' The text file is started before anything is written. The settings below only shape the
        ' later output.
        rep.Generate_Textfilename(sFile)
        rep.FontReset()
        rep.CompanyName = "Test Company"
        rep.CompanyAddress1 = "1 Main Street"
        rep.RptTitle = "Sales Register"
        ' Headings are title_width pairs separated by semicolons: Item 20, Sale Date 10, Qty 13,
        ' Amount 12, the widths that Row pads to.
        rep.ColHeadings = "Item_20;Sale Date_10;Qty_13;Amount_12"
        ' Page totals cover AMOUNT alone, while the grand total covers QTY and AMOUNT, as the
        ' total lines in the 80-column test show.
        rep.TotPagewise = "AMOUNT"
        rep.TotGrand = "QTY;AMOUNT"
        rep.TotalAnalysis()
        ' The column widths are taken from ColHeadings here. Tests that set narrower headings
        ' afterwards only change the heading text.
        rep.MultiHeadingColWidth(rep.ColHeadings)
        Return rep
    End Function

    ''' <summary>
    ''' The default query orders by item and then by id, so each item's rows are consecutive, as the
    ''' grouped routines need.
    ''' </summary>
    Private Function Sales(Optional ByVal sSql As String = "SELECT ITEM_NAME, SALE_DATE, QTY, AMOUNT FROM SALES ORDER BY ITEM_NAME, SALE_ID") As ADODB.Recordset
        Sales = New ADODB.Recordset
        ' The recordset runs on the program's own connection, which DatabaseTest has already
        ' connected.
        Sales.Open(sSql, Con)
    End Function

    Private Function Lines(ByVal rep As RepMod) As String()
        ' ClosePrint comes first so the file is complete before it is read.
        rep.ClosePrint()
        ' TextFileName is resolved against the folder of the program's assembly.
        Return File.ReadAllLines(Path.Combine(Path.GetDirectoryName(GetType(RepMod).Assembly.Location), rep.TextFileName))
    End Function

    ''' <summary>A line of the report: the serial slot, then the four columns and their gaps.</summary>
    Private Function Row(ByVal sNo As String, ByVal sItem As String, ByVal sDate As String, ByVal sQty As String, ByVal sAmount As String) As String
        ' Four spaces, the serial padded to 6, then each column padded to its width with two-space
        ' gaps and a trailing gap. Qty and amount come in already padded, because the routines
        ' differ in aligning them left or right.
        Return Space(4) & sNo.PadRight(6) & Space(2) & sItem.PadRight(20) & Space(2) & sDate.PadRight(10) & Space(2) & sQty & Space(2) & sAmount & Space(2)
    End Function

    <Fact>
    Public Sub Generate_Textfilename_StartsTheFileAfresh()
        Dim rep As New RepMod
        rep.Generate_Textfilename("afresh.txt")
        rep.SkipLine()
        rep.ClosePrint()
        ' Starting the same file again truncates it and sets lineNo back to 0, so the earlier
        ' SkipLine leaves no blank line.
        rep.Generate_Textfilename("afresh.txt")
        Assert.Equal(0, rep.lineNo)
        rep.PrintStr("Sales")
        ' Only the centred text and a rule of 129 dashes remain.
        Assert.Equal({Space(66) & "Sales", Space(4) & StrDup(129, "-")}, Lines(rep))
    End Sub

    <Fact>
    Public Sub Fontset_WrapsTheCompanyNameInPrinterCodes()
        Dim rep As RepMod = NewReport("codes.txt")
        Dim esc As Char = Chr(27)
        ' Fontset makes the next page head wrap the company name in printer codes. FontReset makes
        ' the one after it plain.
        rep.Fontset()
        rep.RepPageHead80Col()
        rep.FontReset()
        rep.RepPageHead80Col()
        Dim sLines() As String = Lines(rep)
        Assert.Equal(esc & "M" & esc & "@" & Space(59) & esc & "E" & "Test Company" & esc & "F", sLines(0))
        Assert.Equal(Space(63) & "Test Company", sLines(5))
    End Sub

    <Fact>
    Public Sub ReportHeader132Col_CentresTheBlockAboveTheHeadings()
        Dim rep As RepMod = NewReport("head132.txt")
        rep.ReportHeader132Col()
        ' At 132 columns the block is indented by 103 rather than 63, with no blank lines, and the
        ' rules are 200 dashes.
        Assert.Equal({Space(103) & "Test Company", Space(103) & "1 Main Street", Space(102) & "Sales Register", Space(4) & StrDup(200, "-"),
                      Row("Sno.", "Item", "Sale Date", "Qty".PadRight(13), "Amount".PadRight(12)), Space(4) & StrDup(200, "-")}, Lines(rep))
        ' After the six lines written, lineNo reads 7.
        Assert.Equal(7, rep.lineNo)
    End Sub

    <Fact>
    Public Sub TextReport80Col_HoldsRowsSerialsAndTotalsInTheirColumns()
        Dim rep As RepMod = NewReport("report80.txt")
        rep.ReportHeader80Col()
        rep.PrintDetail80Col(Sales)
        rep.PageTotPrint80col()
        rep.GrandTotPrint80col()
        rep.ReportFooter80Col()
        Dim sLines() As String = Lines(rep)
        ' Rows come out in item-then-id order. Dates are dd/MM/yyyy, and both numbers are
        ' right-aligned.
        Assert.Equal({Space(63) & "Test Company", Space(63) & "1 Main Street", "", Space(62) & "Sales Register", "", Space(4) & StrDup(130, "-"),
                      Row("Sno.", "Item", "Sale Date", "Qty".PadRight(13), "Amount".PadRight(12)), Space(4) & StrDup(130, "-"),
                      Row("1", "Apple", "20/12/2025", "2".PadLeft(13), "100.00".PadLeft(12)),
                      Row("2", "Apple", "05/01/2026", "3".PadLeft(13), "150.00".PadLeft(12)),
                      Row("3", "Banana", "31/12/2025", "1".PadLeft(13), "40.50".PadLeft(12)),
                      Row("4", "Banana", "02/02/2026", "4".PadLeft(13), "60.00".PadLeft(12)),
                      Row("5", "Cherry", "20/01/2026", "5".PadLeft(13), "75.25".PadLeft(12)),
                      Space(4) & StrDup(130, "-"),
                      Space(4) & "Page Total :" & Space(45) & "425.75".PadLeft(13) & Space(2),
                      Space(4) & StrDup(130, "-"),
                      Space(4) & "Grand Total :" & Space(29) & "15.00".PadLeft(13) & Space(2) & "425.75".PadLeft(13) & Space(2),
                      Space(4) & StrDup(130, "-")}, sLines.Take(18))
        ' The footer pads after the date so "Page No" starts at a fixed column whatever the date's
        ' length.
        Assert.Equal(Space(9) & "Report run on :" & Today & Space(45 - Len(CStr(Today))) & "Page No : 1", sLines.Last)
        ' The file runs to 62 lines, past the 18 checked, ending in the footer line.
        Assert.Equal(62, sLines.Length)
    End Sub

    <Fact>
    Public Sub PrintDetail80Col_PrintsANullDateBlankAndANullAmountAsZero()
        Dim rep As RepMod = NewReport("null80.txt")
        ' SALE_ID 2, the Banana row, gets a null date and a null amount.
        rep.PrintDetail80Col(Sales("SELECT ITEM_NAME, CASE WHEN SALE_ID = 2 THEN NULL ELSE SALE_DATE END, QTY, CASE WHEN SALE_ID = 2 THEN NULL ELSE AMOUNT END AS AMOUNT FROM SALES ORDER BY SALE_ID"))
        rep.GrandTotPrint80col()
        Dim sLines() As String = Lines(rep)
        ' There is no header, so this is the second detail line. The null date prints blank and
        ' the null amount as 0.00.
        Assert.Equal(Row("2", "Banana", "", "1".PadLeft(13), "0.00".PadLeft(12)), sLines(1))
        ' The missing 40.50 lowers the amount total to 385.25. The quantity total stays 15.
        Assert.Equal(Space(4) & "Grand Total :" & Space(29) & "15.00".PadLeft(13) & Space(2) & "385.25".PadLeft(13) & Space(2), sLines(6))
    End Sub

    <Fact>
    Public Sub PrintDetailSupp132Col_NumbersEachGroupAcrossAPageBreak()
        Dim rep As RepMod = NewReport("supp132.txt")
        ' ColSupress = 1 prints the item and its serial only on the first row of each item.
        rep.ColSupress = 1
        rep.ReportHeader132Col()
        rep.lineNo = 52
        rep.PrintDetailSupp132Col(Sales)
        rep.GrandTotPrint132col()
        Dim sLines() As String = Lines(rep)
        ' A group's later rows have an empty serial and item. Here the amounts are left-aligned
        ' (PadRight).
        Assert.Equal({Row("1", "Apple", "20/12/2025", "2".PadLeft(13), "100.00".PadRight(12)),
                      Row("", "", "05/01/2026", "3".PadLeft(13), "150.00".PadRight(12))}, sLines.Skip(6).Take(2))
        Assert.EndsWith("Page No : 1", sLines(11))
        ' The new page begins with a form feed, Chr(12), before the repeated header.
        Assert.Equal(Chr(12) & Space(102) & "Test Company", sLines(12))
        ' Banana continues with serial 2 on the new page, so group numbering carries across the
        ' break.
        Assert.Equal({Row("2", "Banana", "31/12/2025", "1".PadLeft(13), "40.50".PadRight(12)),
                      Row("", "", "02/02/2026", "4".PadLeft(13), "60.00".PadRight(12)),
                      Row("3", "Cherry", "20/01/2026", "5".PadLeft(13), "75.25".PadRight(12))}, sLines.Skip(18).Take(3))
        Assert.Equal(Space(4) & "Grand Total :" & Space(29) & "15.00".PadLeft(13) & Space(2) & "425.75".PadLeft(13) & Space(2), sLines(22))
        Assert.Equal(2, rep.pageNo)
    End Sub

    <Fact>
    Public Sub PrintDetail132Col_PageTotalsCoverTheRowsOfTheirPageAndWrappedRowsKeepTheHeading()
        ' Items of one, two and three words wrap to as many lines in a column of 8.
        Dim rep As RepMod = NewReport("pages132.txt")
        ' With Item 8 wide, one-, two- and three-word items wrap to one, two and three lines.
        rep.ColHeadings = "Item_8;Sale Date_10;Qty_13;Amount_12"
        rep.ReportHeader132Col()
        ' The cross join gives 5 × 5 × 3 = 75 rows. c.SALE_ID picks how many item names are
        ' joined.
        rep.PrintDetail132Col(Sales("SELECT CASE c.SALE_ID WHEN 1 THEN a.ITEM_NAME WHEN 2 THEN a.ITEM_NAME + ' ' + b.ITEM_NAME " &
                                    "ELSE a.ITEM_NAME + ' ' + b.ITEM_NAME + ' ' + c.ITEM_NAME END AS ITEM, a.SALE_DATE, a.QTY, a.AMOUNT " &
                                    "FROM SALES a, SALES b, SALES c WHERE c.SALE_ID <= 3 ORDER BY a.SALE_ID, b.SALE_ID, c.SALE_ID"))
        rep.PageTotPrint132col()
        rep.GrandTotPrint132col()
        rep.ReportFooter132Col()
        ' The lines are rejoined and split at each form feed, giving one string per page.
        Dim sPages() As String = String.Join(vbLf, Lines(rep)).Split(Chr(12))
        Dim sSerials As New List(Of Integer)
        Dim dPageTotals As Double = 0
        For Each sPage As String In sPages
            Dim dRows As Double = 0
            ' Only a detail line's first line starts with four spaces and a serial and ends with a
            ' two-decimal amount. Wrapped lines are not counted.
            For Each oRow As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(sPage, "^ {4}(\d+) .* (\d+\.\d\d) *$", Text.RegularExpressions.RegexOptions.Multiline)
                sSerials.Add(CInt(oRow.Groups(1).Value))
                dRows += CDbl(oRow.Groups(2).Value)
            Next
            ' Every page, including those after a break, repeats the headings.
            Assert.Matches("(?m)^ {4}Sno\. {4}Item", sPage)
            Dim dPageTotal As Double = CDbl(Text.RegularExpressions.Regex.Match(sPage, "Page Total : +([\d.]+)").Groups(1).Value)
            ' Each page total equals the sum of that page's row amounts, to two decimals.
            Assert.Equal(dRows, dPageTotal, 2)
            dPageTotals += dPageTotal
        Next
        Assert.True(sPages.Length >= 3)
        ' The serials run 1 to 75 without gaps or repeats across all pages.
        Assert.Equal(Enumerable.Range(1, 75), sSerials)
        ' The grand amount in the last page equals the sum of the page totals.
        Assert.Equal(CDbl(Text.RegularExpressions.Regex.Match(sPages.Last, "Grand Total : .* ([\d.]+) *$", Text.RegularExpressions.RegexOptions.Multiline).Groups(1).Value), dPageTotals, 2)
    End Sub

    <Fact>
    Public Sub PrintDetail80Col_KeepsTheRestOfARowWrappedAtAPageBreak()
        Dim rep As RepMod = NewReport("wrap80.txt")
        rep.ColHeadings = "Item_8;Sale Date_10;Qty_13;Amount_12"
        rep.ReportHeader80Col()
        rep.lineNo = 56
        rep.PrintDetail80Col(Sales("SELECT ITEM_NAME + ' ' + ITEM_CODE + ' ' + ITEM_NAME AS ITEM, SALE_DATE, QTY, AMOUNT FROM SALES WHERE SALE_ID = 1"))
        Dim sLines() As String = Lines(rep)
        Assert.Equal(2, rep.pageNo)
        ' The row starts on page 2 and its wrapped rest, "A1 Apple", follows on the same page,
        ' indented 12 spaces (4 + 6 + 2) to the item column.
        Assert.Equal({Space(4) & "1".PadRight(6) & Space(2) & "Apple".PadRight(8) & Space(2) & "20/12/2025" & Space(2) & "2".PadLeft(13) & Space(2) & "100.00".PadLeft(12) & Space(2),
                      Space(12) & "A1 Apple" & Space(43)}, sLines.Skip(sLines.Length - 2))
    End Sub

    <Fact>
    Public Sub PrintDetailSupp80Col_GivesTheNextSerialToEachNewGroup()
        Dim rep As RepMod = NewReport("supp80.txt")
        ' In SALE_ID order the items alternate, so every change of item starts a new group with
        ' the next serial.
        rep.PrintDetailSupp80Col(Sales("SELECT ITEM_NAME, SALE_DATE, QTY, AMOUNT FROM SALES ORDER BY SALE_ID"))
        ' Substring(4, 2) takes the serial and a space, and Substring(12, 6) the item column.
        Assert.Equal({"1 Apple", "2 Banana", "3 Apple", "4 Cherry", "5 Banana"}, Lines(rep).Select(Function(s) s.Substring(4, 2) & s.Substring(12, 6).Trim))
    End Sub

    <Fact>
    Public Sub PrintGroup80Col_ShowsEachGroupOnceAndAlignsItsNumbers()
        Dim rep As RepMod = NewReport("group80.txt")
        rep.PrintGroup80Col(Sales)
        ' The group's item and serial appear once, and later rows get a single space. Dates use
        ' the current culture's short form, while amounts are left-aligned.
        Assert.Equal({Row("1", "Apple", CStr(#12/20/2025#), "2".PadLeft(13), "100.00".PadRight(12)),
                      Row(" ", " ", CStr(#1/5/2026#), "3".PadLeft(13), "150.00".PadRight(12)),
                      Row("2", "Banana", CStr(#12/31/2025#), "1".PadLeft(13), "40.50".PadRight(12))}, Lines(rep).Take(3))
    End Sub

    <Fact>
    Public Sub PrintGroup132Col_PrintsEveryRowAndAWholeNumberAsStored()
        Dim rep As RepMod = NewReport("group132.txt")
        ' The quantity arrives as a decimal with no fractional part.
        rep.PrintGroup132Col(Sales("SELECT ITEM_NAME, SALE_DATE, CAST(QTY AS decimal(10,0)) AS QTY, AMOUNT FROM SALES ORDER BY ITEM_NAME, SALE_ID"))
        ' Each of the five rows is printed. The quantity shows as stored ("2"), left-aligned like
        ' the amount.
        Assert.Equal({Row("1", "Apple", CStr(#12/20/2025#), "2".PadRight(13), "100.00".PadRight(12)),
                      Row(" ", " ", CStr(#1/5/2026#), "3".PadRight(13), "150.00".PadRight(12)),
                      Row("2", "Banana", CStr(#12/31/2025#), "1".PadRight(13), "40.50".PadRight(12)),
                      Row(" ", " ", CStr(#2/2/2026#), "4".PadRight(13), "60.00".PadRight(12)),
                      Row("3", "Cherry", CStr(#1/20/2026#), "5".PadRight(13), "75.25".PadRight(12))}, Lines(rep))
    End Sub

    <Fact>
    Public Sub GetFieldFilter_TellsWhetherAReportHasAQuickDateFlag()
        ' Report 1001 has the quick date flag set and report 101 does not.
        Assert.True(GetFieldFilter(1001))
        Assert.False(GetFieldFilter(101))
    End Sub

    <Fact>
    Public Sub CheckFor_DefaultTitles_ResetsRepeatedDefaultTitles()
        Dim frm As New frmSample With {.ReportID = 1001}
        frm.CheckFor_DefaultTitles()
        ' After the reset, two of report 1001's fields still have their title equal to the default
        ' title.
        Assert.Equal(2, Scalar("select count(*) from med_report_field where mrf_report_id = 1001 and mrf_title_default = mrf_title"))
    End Sub

    <Fact>
    Public Sub InitializeDates_SetsThePickersToTodayInADayFirstCulture()
        Dim frm As New frmSample
        Dim oCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' A day-first culture is set for the call and restored in Finally, so later tests keep the
        ' thread's own culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        Try
            frm.InitializeDates()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = oCulture
        End Try
        Assert.Equal(Today, frm.FromDTPicker.Value)
        Assert.Equal(Today, frm.ToDTPicker.Value)
        ' The To picker's upper limit is 31 December 9998.
        Assert.Equal(#12/31/9998#, frm.ToDTPicker.MaxDate)
        Assert.Equal("Custom Date", frm.CmbMonth.Text)
    End Sub

    <Fact>
    Public Sub GetSkip_ClearsTheSkipsWithoutTheSettingsFile()
        Dim frm As New frmSample With {.ReportID = 1001, .SkipForward = 5, .ReverseSkip = 3}
        Using oModals As New Modals
            ' With no settings file the skips are cleared without any message box.
            frm.GetSkip()
            Assert.Empty(oModals.Messages)
        End Using
        Assert.Equal(0, frm.SkipForward)
        Assert.Equal(0, frm.ReverseSkip)
    End Sub

    <Fact>
    Public Sub AsyncFetch_OpensTheReportRows()
        Dim frm As New frmSample With {.py_ReportID = 1001}
        frm.Show()
        ' AsyncFetch opens report 1001's rows into the private ReportViewRs recordset, which is
        ' read below through reflection.
        frm.AsyncFetch()
        Dim rs As ADODB.Recordset = GetType(frmSample).GetField("ReportViewRs", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm)
        Assert.Equal(5, rs.RecordCount)
        ' The first field of the first row is Apple.
        Assert.Equal("Apple", rs(0).Value)
    End Sub

    <Fact>
    Public Sub AssignRptTitle_ReadsTheReportName()
        Dim frm As New frmSample With {.ReportID = 1001}
        frm.AssignRptTitle()
        ' The report name comes from the report's own record.
        Assert.Equal("Sales Text", frm.ReptTitle)
    End Sub

End Class
