''' <summary>
''' The date panel of a report window and its stored date filter, on report 501 (SALES by date, rows
''' 2025-12-20 .. 2026-02-02) and 502 (the same with a time filter). Expected ranges are worked out
''' from Date.Today.
''' </summary>
Public Class DateRangeTests
    Inherits DatabaseTest

    ''' <summary>The From and To pickers as "yyyy-MM-dd .. yyyy-MM-dd".</summary>
    Private Function Range(ByVal frm As frmSample) As String
        ' Only the date parts of the two pickers are compared, so a time left on a picker never
        ' makes two ranges differ.
        Return Range(frm.FromDTPicker.Value, frm.ToDTPicker.Value)
    End Function

    Private Function Range(ByVal dFrom As Date, ByVal dTo As Date) As String
        Return dFrom.ToString("yyyy-MM-dd") & " .. " & dTo.ToString("yyyy-MM-dd")
    End Function

    ''' <summary>The sale ids the report shows (in id order), then the status bar.</summary>
    Private Function Shown(ByVal frm As frmSample) As String
        ' The ids come from the first grid column and are sorted, so the grid's own order never
        ' matters: rows 4, 2, 3 with a status bar of "Total Records : 3" give "2,3,4 / Total
        ' Records : 3".
        Return String.Join(",", frm.grdReport.Rows.Cast(Of Object)().Select(Function(r) CInt(r.Cells(0).Value)).OrderBy(Function(i) i)) & " / " & frm.stsbarRecords.Text
    End Function

    <Fact>
    Public Sub NumberOfDays_RunsFromThatManyDaysAgoToToday()
        Using oModals As New Modals
            Dim frm As frmSample = OpenReport(501)
            frm.txtNumbDays.Text = "7"
            ' Typing a day count must move both pickers at once, without Apply: 7 sets From to a
            ' week before today and To to today.
            Assert.Equal(Range(Date.Today.AddDays(-7), Date.Today), Range(frm))
            ' The day count from 25 Dec 2025 makes the range start on that day. Applied, it keeps
            ' rows 2 to 5 and leaves out row 1, which test ApplyDate shows lies before that day.
            frm.txtNumbDays.Text = CStr((Date.Today - #12/25/2025#).Days)
            frm.btnApply.PerformClick()
            Assert.Equal("2,3,4,5 / Total Records : 4", Shown(frm))
            Assert.Empty(oModals.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Month_SetsThatMonthOfTheFinancialYear()
        ' The financial year runs from 1 April; January to March are those of its second year.
        Dim iStart As Integer = If(Date.Today.Month > 3, Date.Today.Year, Date.Today.Year - 1)
        Using oModals As New Modals
            Dim frm As frmSample = OpenReport(501)
            For iMonth As Integer = 1 To 12
                ' After another quick choice, picking a month puts that list back on Today first.
                frm.cmbCustom.SelectedIndex = 2
                ' The month list's index equals the month number, so entry 0 is not a month and
                ' January is index 1.
                frm.CmbMonth.SelectedIndex = iMonth
                ' With today in February, iStart is last year, so April to December fall in last
                ' year and January to March in this one. With today in May, April to December fall
                ' in this year.
                Dim dFrom As New Date(If(iMonth > 3, iStart, iStart + 1), iMonth, 1)
                ' The expected end is the last day of the month, taken as the first of the next
                ' month less one day; for example, February of a non-leap year ends on the 28th.
                Assert.Equal(Range(dFrom, dFrom.AddMonths(1).AddDays(-1)), Range(frm))
            Next
            Assert.Empty(oModals.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub QuickChoices_SetTheirRanges()
        Dim dToday As Date = Date.Today
        ' (DayOfWeek + 6) Mod 7 counts the days since Monday: Wednesday (3) gives 2 and Sunday (0)
        ' gives 6, so on a Sunday "this week" runs from the Monday six days earlier to that
        ' Sunday.
        Dim dMonday As Date = dToday.AddDays(-((dToday.DayOfWeek + 6) Mod 7))
        ' DayOfWeek + 1 steps back to the last Saturday before today: Saturday (6) goes back 7
        ' days and Sunday (0) goes back 1. "Last week" then runs from the Sunday before that
        ' Saturday to the Saturday itself.
        Dim dSaturday As Date = dToday.AddDays(-(dToday.DayOfWeek + 1))
        Dim dMonth As New Date(dToday.Year, dToday.Month, 1)
        ' The financial year starts on 1 April of this year from April on, and of last year before
        ' April. Its halves run from April to September and from October to March.
        Dim dApril As New Date(If(dToday.Month > 3, dToday.Year, dToday.Year - 1), 4, 1)
        ' The entries follow the order of the list: today, yesterday, this week, last week, this
        ' month, last month, the two halves and the whole financial year.
        Dim sExpected() As String = {
            Range(dToday, dToday),
            Range(dToday.AddDays(-1), dToday.AddDays(-1)),
            Range(dMonday, dMonday.AddDays(6)),
            Range(dSaturday.AddDays(-6), dSaturday),
            Range(dMonth, dMonth.AddMonths(1).AddDays(-1)),
            Range(dMonth.AddMonths(-1), dMonth.AddDays(-1)),
            Range(dApril, dApril.AddMonths(6).AddDays(-1)),
            Range(dApril.AddMonths(6), dApril.AddYears(1).AddDays(-1)),
            Range(dApril, dApril.AddYears(1).AddDays(-1))}
        Using oModals As New Modals
            Dim frm As frmSample = OpenReport(501)
            ' The count check keeps this array lined up with the list, since each range is matched
            ' to the item at the same index.
            Assert.Equal(sExpected.Length, frm.cmbCustom.Items.Count)
            ' Backwards, so that each choice changes the selection (the list opens on Today).
            For i As Integer = sExpected.Length - 1 To 0 Step -1
                frm.cmbCustom.SelectedIndex = i
                ' Both sides start with the item's text, so a failing assertion names the choice
                ' whose range was wrong.
                Assert.Equal(frm.cmbCustom.Text & " " & sExpected(i), frm.cmbCustom.Text & " " & Range(frm))
            Next
            Assert.Empty(oModals.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub OnlyDate_IsForTimeFilteredReportsAndDropsTheTime()
        Using New Modals
            ' Report 501 has no time filter, so its only-date box stays disabled.
            Assert.False(OpenReport(501).chkondt.Enabled)
            Dim frm As frmSample = OpenReport(502)
            Assert.True(frm.chkondt.Enabled)
            Assert.Equal("dd/MM/yyyy h:mm:ss tt", frm.FromDTPicker.CustomFormat)
            frm.chkondt.Checked = True
            Assert.Equal("dd/MM/yyyy", frm.FromDTPicker.CustomFormat)
            Assert.Equal(Range(Date.Today, Date.Today), Range(frm))
            ' Checking the box also drops the time from the pickers, so To is today at midnight.
            Assert.Equal(Date.Today, frm.ToDTPicker.Value)
        End Using
    End Sub

    <Fact>
    Public Sub ApplyDate_ShowsTheRowsInTheRange_DontApplyDate_ShowsAll()
        Using oModals As New Modals
            Dim frm As frmSample = OpenReport(501)
            frm.FromDTPicker.Value = #12/25/2025#
            frm.ToDTPicker.Value = #1/31/2026#
            frm.btnApply.PerformClick()
            ' The range from 25 Dec 2025 to 31 Jan 2026 keeps rows 2 to 4, which leaves out row 1
            ' before it and row 5 after it.
            Assert.Equal("2,3,4 / Total Records : 3", Shown(frm))
            frm.FromDTPicker.Value = #2/1/2026#
            frm.btnApply.PerformClick()
            ' A From date after To gives this one message, and no other dialog has come up during
            ' the test.
            Assert.Equal({"Please Give Proper Date"}, oModals.Messages)
            frm.rbtnDontApply.Checked = True
            ' Choosing not to apply a date hides the date group, and Apply then lists all five
            ' rows.
            Assert.False(frm.grpDate.Visible)
            frm.btnApply.PerformClick()
            Assert.Equal("1,2,3,4,5 / Total Records : 5", Shown(frm))
            frm.rbtnApply.Checked = True
            Assert.True(frm.grpDate.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub CtrlD_GoesToTheFromDate()
        Using New Modals
            Dim frm As frmSample = OpenReport(501)
            frm.grdReport.Focus()
            Press(frm, Keys.Control Or Keys.D)
            Assert.Same(frm.FromDTPicker, frm.ActiveControl)
        End Using
    End Sub

    <Fact>
    Public Sub AppliedRange_IsStoredAndComesBackWhenTheReportIsOpenedAgain()
        Using oModals As New Modals
            Dim frm As frmSample = OpenReport(501)
            frm.FromDTPicker.Value = #12/25/2025#
            frm.ToDTPicker.Value = #1/31/2026#
            frm.btnApply.PerformClick()
            ' Applying the range once leaves exactly one BETWEEN in the query text.
            Assert.Single(Text.RegularExpressions.Regex.Matches(frm.txtQuery.Text, "BETWEEN"))
            frm.Close()
            ' The applied range is stored for report 501 as two quoted dates in yyyy-MMM-dd form,
            ' with the month as its English abbreviation, joined by And.
            Assert.Equal("'2025-Dec-25' And '2026-Jan-31'", Scalar("select mrff_value from med_report_field_filter where mrff_report_id = 501"))
            frm = OpenReport(501)
            ' Opening the report again reads the stored filter back into both pickers and filters
            ' the grid to the same three rows.
            Assert.Equal(Range(#12/25/2025#, #1/31/2026#), Range(frm))
            Assert.Equal("2,3,4 / Total Records : 3", Shown(frm))
            Assert.Empty(oModals.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub AppliedRange_StaysWhenAnotherReportStoresItsRange()
        Using oModals As New Modals
            Dim frm As frmSample = OpenReport(501)
            frm.FromDTPicker.Value = #12/25/2025#
            frm.ToDTPicker.Value = #1/31/2026#
            frm.btnApply.PerformClick()
            ' Opening report 502 must leave the filter stored for report 501 unchanged.
            OpenReport(502)
            Assert.Equal("'2025-Dec-25' And '2026-Jan-31'", Scalar("select mrff_value from med_report_field_filter where mrff_report_id = 501"))
            Assert.Empty(oModals.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub TimeRange_IsStoredDayMonthYear()
        Using oModals As New Modals
            Dim frm As frmSample = OpenReport(502)
            ' The stored value comes out day first with a 24-hour clock, so 6:00 PM is stored as
            ' 18:00:00 and 9:30 AM as 9:30:00.
            frm.FunDtinsFltr(CStr(#12/25/2025 9:30:00 AM#), CStr(#1/31/2026 6:00:00 PM#), 502, True)
            Assert.Equal("'25/12/2025 9:30:00' And '31/01/2026 18:00:00'", Scalar("select mrff_value from med_report_field_filter where mrff_report_id = 502"))
            Assert.Empty(oModals.Messages)
        End Using
    End Sub

    ''' <summary>Stored "this week" and "last week" filters of report 601 (its sale date is shown) run Sunday to Saturday.</summary>
    <Fact>
    Public Sub StoredWeekFilters_RunFromSundayToSaturday()
        ' Subtracting DayOfWeek gives this week's Sunday, which is today itself on a Sunday.
        Dim dSunday As Date = Date.Today.AddDays(-Date.Today.DayOfWeek)
        ' Each pass adds a filter row for report 601: "1, 0" sets mrff_thisweek and "0, 1" sets
        ' mrff_lastweek. Both rows have mrff_and 1 and every other flag 0.
        For Each sWeek As String In {"1, 0", "0, 1"}
            Scalar("INSERT INTO med_report_field_filter (mrff_report_id, mrff_column, mrff_operator, mrff_and, mrff_or, mrff_not, mrff_today, mrff_yesterday, " &
                   "mrff_thisweek, mrff_lastweek, mrff_thismonth, mrff_lastmonth, mrff_thisyear, mrff_custom, mrff_time) VALUES (601, 'S.SALE_DATE', 'Between', 1, 0, 0, 0, 0, " & sWeek & ", 0, 0, 0, 0, 0)")
        Next
        Using oModals As New Modals
            Dim frm As frmSample = OpenReport(601)
            ' The expected start is in yyyy-MM-dd and the end in MM/dd/yyyy, matching the text
            ' that ReportFilter holds for this week.
            Assert.Contains("S.SALE_DATE Between '" & dSunday.ToString("yyyy-MM-dd") & "' And '" & dSunday.AddDays(6).ToString("MM/dd/yyyy") & "'", frm.ReportFilter)
            ' Last week is the seven days ending on the Saturday before dSunday, with both ends in
            ' MM/dd/yyyy.
            Assert.Contains("S.SALE_DATE Between '" & dSunday.AddDays(-7).ToString("MM/dd/yyyy") & "' And '" & dSunday.AddDays(-1).ToString("MM/dd/yyyy") & "'", frm.ReportFilter)
            Assert.Empty(oModals.Messages)
        End Using
    End Sub

End Class
