Imports Infragistics.Win.UltraWinGrid

''' <summary>
''' The report window (frmSample) on report 201 of TestData.sql, whose orders are dated today: opening
''' it as its menu item does, picking filter values through frmLOV, Apply, Ctrl+F5, closing it, and the
''' rules of the report query (txtQuery shows it).
''' </summary>
Public Class ReportWindowTests
    Inherits DatabaseTest

    ''' <summary>Enter on the filter row; in the lookup it opens, ticks the rows named and returns them; the messages shown.</summary>
    Private Shared Function Pick(ByVal frm As frmSample, ParamArray sNames() As String) As List(Of String)
        ' Modals checks the open forms every 50 ms while Enter's lookup is open modally. It hands
        ' the lookup to Tick with the names given and records and closes any message box. So when
        ' Press returns, the lookup has been ticked and closed.
        Using oModals As New Modals(Sub(f) Tick(f, sNames))
            ' Enter acts on the active row of the filter grid, so the first filter row (PARTY CODE
            ' on report 201) is made active before the key is pressed.
            frm.grdFilter.ActiveRow = frm.grdFilter.Rows(0)
            Press(frm.grdFilter, Keys.Enter)
            ' The list holds every message box shown while the lookup ran. It is still read after
            ' the Using ends, since Dispose only stops the timer.
            Return oModals.Messages
        End Using
    End Function

    ''' <summary>
    ''' Reads back the first filter row as "texts|ids". An untouched or cleared row gives "|", and
    ''' two picks give e.g. "Asha Traders,Crown Mart|'P1','P3'".
    ''' </summary>
    Private Shared Function Filter(ByVal frm As frmSample) As String
        ' The filter grid keeps the chosen names and keys in the SelectedTexts and SelectedIds
        ' cells.
        Dim oRow As UltraGridRow = frm.grdFilter.Rows(0)
        Return oRow.Cells("SelectedTexts").Text & "|" & oRow.Cells("SelectedIds").Text
    End Function

    ''' <summary>The report's data rows as "party:amount", group by group.</summary>
    Private Shared Function Shown(ByVal frm As frmSample) As String
        Dim sRows As New List(Of String)
        ' The top-level rows are cast to group-by rows, which holds only while PARTY is the
        ' group-by column. An ungrouped grid would make the cast throw.
        For Each oGroup As UltraGridGroupByRow In frm.grdReport.Rows
            ' Inside a group the rows are sorted by their text, so the result does not depend on
            ' the order the query returns them. The groups themselves stay in grid order.
            sRows.AddRange(oGroup.Rows.Cast(Of UltraGridRow).Select(Function(r) r.Cells("PARTY").Text & ":" & r.Cells("AMOUNT IN THS").Text).OrderBy(Function(t) t))
        Next
        ' An empty report gives "", because no group rows means nothing is added.
        Return String.Join(",", sRows)
    End Function

    <Fact>
    Public Sub MenuItem_ShowsTitleFiltersDatesAndTheGroupedTotalledRows()
        ' OpenReport goes the menu item's way, through MdiFrm.OnMenuClick with the id as tag, so
        ' the title, filters and layout come from report 201's stored settings.
        Dim frm As frmSample = OpenReport(201)
        Assert.Equal("Order Book", frm.Text)
        ' Only this part of the title label is checked, with the spacing it is built with.
        Assert.Contains("Company :Test Company     Report Title(201) : Order Book", frm.lblTitle.Text)
        Assert.Equal("PARTY CODE", frm.grdFilter.Rows(0).Cells("Title").Text)
        ' "|" means the filter row opens with nothing chosen.
        Assert.Equal("|", Filter(frm))
        Assert.True(frm.grpDate.Visible)
        Dim oBand As UltraGridBand = frm.grdReport.DisplayLayout.Bands(0)
        ' Captions come in stored position order. ORDER NO is the only hidden one, checked on the
        ' next line.
        Assert.Equal({"PARTY", "ORDER DATE", "ORDER NO", "QTY", "AMOUNT IN THS"}, oBand.Columns.Cast(Of UltraGridColumn).Select(Function(c) c.Header.Caption))
        Assert.Equal({False, False, True, False, False}, oBand.Columns.Cast(Of UltraGridColumn).Select(Function(c) c.Hidden))
        Assert.Equal("dd/MM/yyyy", oBand.Columns("ORDER DATE").Format)
        Assert.True(oBand.Columns("PARTY").IsGroupByColumn)
        ' The amount summary shows both in each party's group footer and at the bottom of the
        ' grid.
        Assert.Equal(SummaryDisplayAreas.GroupByRowsFooter Or SummaryDisplayAreas.Bottom, oBand.Summaries("Summary_4").SummaryDisplayArea)
        ' There are two groups: Asha Traders with two rows and Bharat Stores with one.
        Assert.Equal("Asha Traders:12.50,Asha Traders:30.00,Bharat Stores:7.25", Shown(frm))
        ' The status bar counts data rows (3), not the two group rows above them.
        Assert.Equal("Total Records : 3", frm.stsbarRecords.Text)
    End Sub

    <Fact>
    Public Sub FilterRow_EnterPicksFromTheLookup_DeleteClears_EscapeReturnsNothing()
        ' sLookup records each time the handler runs. Its single entry at the end shows the lookup
        ' closed after the first pass, so the timer never handed it over again.
        Dim frm As frmSample = OpenReport(201)
        Dim sLookup As New List(Of String)
        Using New Modals(Sub(f)
                             Dim oGrid As UltraGrid = CType(f, frmLOV).grdLOV
                             sLookup.Add(f.Text & ":" & String.Join(",", oGrid.Rows.Cast(Of UltraGridRow).Select(Function(r) r.Cells("Party").Text & "=" & r.Cells("Code").Text)))
                             oGrid.ActiveRow = oGrid.Rows(0)
                             ' Space ticks the active row, which is row 0 (Asha Traders, P1).
                             Press(oGrid, Keys.Space)
                             oGrid.ActiveRow = oGrid.Rows(2)
                             ' A double-click on the active row 2 (Crown Mart, P3) adds it to the
                             ' picks. This is raised through the protected OnMouseDoubleClick, as
                             ' a real double-click would reach the grid.
                             Raise(oGrid, "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
                             ' Enter returns the ticked rows and closes the lookup.
                             Press(oGrid, Keys.Enter)
                         End Sub)
            Press(frm.grdFilter, Keys.Enter)
        End Using
        ' The lookup is titled after the filter and lists each party with its code.
        Assert.Equal({"Party Code:Asha Traders=P1,Bharat Stores=P2,Crown Mart=P3"}, sLookup)
        ' The ids come back quoted and comma-separated, the form they take inside the query's IN
        ' list.
        Assert.Equal("Asha Traders,Crown Mart|'P1','P3'", Filter(frm))

        ' Delete on the filter grid clears both the names and the keys of the row.
        Press(frm.grdFilter, Keys.Delete)
        Assert.Equal("|", Filter(frm))

        ' An Escape key press (Chr(27)) on the lookup form closes it without returning anything.
        ' The row stays empty.
        Using New Modals(Sub(f) Raise(f, "OnKeyPress", New KeyPressEventArgs(Chr(27))))
            Press(frm.grdFilter, Keys.Enter)
        End Using
        Assert.Equal("|", Filter(frm))
    End Sub

    <Fact>
    Public Sub ApplyAndF2_RunTheReportAgainWithTheChosenKeys()
        Dim frm As frmSample = OpenReport(201)
        ' Bharat Stores is picked but not applied yet. Apply (or F2) reruns the query with the
        ' chosen keys.
        Pick(frm, "Bharat Stores")
        frm.btnApply.PerformClick()
        Assert.Equal("Bharat Stores:7.25", Shown(frm))
        Assert.Equal("Total Records : 1", frm.stsbarRecords.Text)

        ' The previous key is cleared first, so the next pick is Crown Mart alone.
        Press(frm.grdFilter, Keys.Delete)
        Pick(frm, "Crown Mart")
        ' F2 is handled by the form's KeyDown, so it is pressed on the form rather than on a grid.
        Press(frm, Keys.F2)
        ' Crown Mart has no orders today, so with today's date range the grid has no rows, not
        ' even group rows.
        Assert.Equal(0, frm.grdReport.Rows.Count)
        Assert.Equal("Total Records : 0", frm.stsbarRecords.Text)
    End Sub

    <Fact>
    Public Sub Apply_WithFromAfterTo_SaysSoAndLeavesTheReportAsItWas()
        Dim frm As frmSample = OpenReport(201)
        Pick(frm, "Bharat Stores")
        ' From becomes tomorrow while To stays today, so the range is back to front.
        frm.FromDTPicker.Value = Today.AddDays(1)
        Using oModals As New Modals
            frm.btnApply.PerformClick()
            ' Apply only shows this message.
            Assert.Equal({"Please Give Proper Date"}, oModals.Messages)
        End Using
        ' The grid still shows all three of today's rows, not the Bharat Stores row the pending
        ' pick would have given.
        Assert.Equal("Asha Traders:12.50,Asha Traders:30.00,Bharat Stores:7.25", Shown(frm))
    End Sub

    <Fact>
    Public Sub EnterOnARowWithoutAnActiveCell_DoesNothing()
        Dim frm As frmSample = OpenReport(201)
        ' Row 0 of the grouped grid is a group row. Making it active sets no active cell.
        frm.grdReport.ActiveRow = frm.grdReport.Rows(0)
        Press(frm.grdReport, Keys.Enter)
        ' Enter without an active cell must leave the same row active and do nothing else.
        Assert.Same(frm.grdReport.Rows(0), frm.grdReport.ActiveRow)
    End Sub

    <Fact>
    Public Sub DateColumnWithoutLookupFilters_GridAndApplyStayClearOfTheDatePanel()
        ' Modals without a handler records and closes any message box report 501 raises while it
        ' opens.
        Using New Modals
            Dim frm As frmSample = OpenReport(501)
            ' Report 501 has no lookup filters, so its filter grid is hidden and the other
            ' controls are laid out without it.
            Assert.False(frm.grdFilter.Visible)
            ' The upper bound Integer.MaxValue makes this a plain check that the report grid
            ' starts at or below the date panel's bottom.
            Assert.InRange(frm.grdReport.Top, frm.grpDate.Bottom, Integer.MaxValue)
            ' Apply must sit below the title and end at or above the report grid's top.
            ' Subtracting its height keeps the whole button clear of the grid.
            Assert.InRange(frm.btnApply.Top, frm.lblTitle.Bottom, frm.grdReport.Top - frm.btnApply.Height)
        End Using
    End Sub

    <Fact>
    Public Sub CtrlF5_LoadsTheReportAgain()
        Dim frm As frmSample = OpenReport(201)
        Pick(frm, "Bharat Stores")
        frm.btnApply.PerformClick()
        ' Scalar is used only for its side effect here. The new order is dated today so that it
        ' falls inside the date range the reload uses.
        Scalar("INSERT INTO ORDER_BOOK VALUES (6, 'P3', 'Crown Mart', CAST(getdate() AS date), 1, 500.00)")
        Using oModals As New Modals
            ' Ctrl+F5 is pressed on the form, where its KeyDown handler reads it.
            Press(frm, Keys.Control Or Keys.F5)
            Assert.Empty(oModals.Messages)
        End Using
        ' The reload drops the Bharat Stores key, so the row is empty again.
        Assert.Equal("|", Filter(frm))
        ' The count is 4, today's three rows plus the inserted one. That shows both the new data
        ' and the dropped filter.
        Assert.Equal("Total Records : 4", frm.stsbarRecords.Text)
    End Sub

    <Fact>
    Public Sub Escape_ClosesTheReportAndSavesItsLayout()
        Dim frm As frmSample = OpenReport(201)
        Dim oBand As UltraGridBand = frm.grdReport.DisplayLayout.Bands(0)
        ' Width 140 is stored below as 20. Saved widths are not kept in grid pixels.
        oBand.Columns("AMOUNT IN THS").Width = 140
        oBand.Columns("QTY").Hidden = True
        ' The third argument of SortedColumns.Add makes ORDER DATE a group-by column as well as
        ' sorted.
        oBand.SortedColumns.Add(oBand.Columns("ORDER DATE"), False, True)
        ' Escape closes the window, and closing writes the band's layout back to med_report_field.
        Press(frm, Keys.Escape)
        Assert.True(frm.IsDisposed)
        Dim sSaved As New List(Of String)
        For Each sColumn As String In {"O.PARTY_NAME", "O.ORDER_DATE", "O.ORDER_NO", "O.QTY", "O.AMOUNT"}
            ' str() right-aligns each number in a wide field. The spaces are collapsed on the next
            ' line before comparing, giving e.g. "O.QTY 6 1 0".
            sSaved.Add(Scalar("SELECT mrf_column + ' ' + str(mrf_width) + str(mrf_hide) + str(mrf_group) FROM med_report_field WHERE mrf_report_id = 201 AND mrf_column = '" & sColumn & "'"))
        Next
        ' Each entry is column, width, hidden, grouped. ORDER_DATE is now grouped, QTY is now
        ' hidden, and ORDER_NO stays hidden.
        Assert.Equal({"O.PARTY_NAME 20 0 1", "O.ORDER_DATE 14 0 1", "O.ORDER_NO 8 1 0", "O.QTY 6 1 0", "O.AMOUNT 20 0 0"}, sSaved.Select(Function(s) Text.RegularExpressions.Regex.Replace(s, " +", " ")))
    End Sub

    <Fact>
    Public Sub Close_WithNoRowsShown_KeepsTheStoredGrouping()
        Dim frm As frmSample = OpenReport(201)
        ' A from-and-to range of yesterday alone matches none of the orders, which are all dated
        ' today.
        frm.FromDTPicker.Value = Today.AddDays(-1)
        frm.ToDTPicker.Value = Today.AddDays(-1)
        frm.btnApply.PerformClick()
        Assert.Equal("Total Records : 0", frm.stsbarRecords.Text)
        Press(frm, Keys.Escape)
        Assert.True(frm.IsDisposed)
        ' After closing an empty report, PARTY_NAME still reads back as grouped (a bit column, so
        ' Scalar gives True).
        Assert.Equal(True, Scalar("SELECT mrf_group FROM med_report_field WHERE mrf_report_id = 201 AND mrf_column = 'O.PARTY_NAME'"))
    End Sub

    <Fact>
    Public Sub FailedOrEmptyLookup_LeavesTheRowEmpty()
        Dim frm As frmSample = OpenReport(201)
        Pick(frm, "Asha Traders")
        ' The party filter's lookup now points at a table that does not exist, so the next lookup
        ' query fails.
        Scalar("UPDATE med_report_field SET mrf_tabName = 'NO_SUCH_TABLE' WHERE mrf_report_id = 201 AND mrf_filter = 1")
        ' The reload clears the Asha Traders key picked before, so the failed lookup is tried on
        ' an empty row.
        Press(frm, Keys.Control Or Keys.F5)
        ' Pick with no names ticks nothing. Exactly one message box, the lookup error, is shown,
        ' and its text is not checked.
        Assert.Single(Pick(frm))
        Assert.Equal("|", Filter(frm))

        ' The doubled quotes put a WHERE clause on the real PARTY table that matches no row, so
        ' the lookup runs but is empty.
        Scalar("UPDATE med_report_field SET mrf_tabName = 'PARTY', mrf_wherekeyfield = 'WHERE PARTY_CODE = ''none''' WHERE mrf_report_id = 201 AND mrf_filter = 1")
        Press(frm, Keys.Control Or Keys.F5)
        ' An empty lookup only says so, and nothing is chosen.
        Assert.Equal({"No Records available"}, Pick(frm))
        Assert.Equal("|", Filter(frm))
    End Sub

    <Fact>
    Public Sub ReportQuery_FieldList_TakesSelectedFieldsInPositionOrderWithDenominationAliases()
        ' Each selected field is written as column, space, bracketed title, joined by " , ". The
        ' "IN THS" denomination divides AMOUNT by 1000, and two spaces come before FROM.
        Assert.StartsWith("SELECT O.PARTY_NAME [PARTY] , O.ORDER_DATE [ORDER DATE] , O.ORDER_NO [ORDER NO] , O.QTY [QTY] , O.AMOUNT/1000 [AMOUNT IN THS]  FROM ORDER_BOOK O ", OpenReport(201).txtQuery.Text)
        ' The positions become 7 minus themselves, which reverses the stored order. The default
        ' titles are emptied to show the aliases do not depend on them.
        Scalar("UPDATE med_report_field SET mrf_position = 7 - mrf_position, mrf_title_default = '' WHERE mrf_report_id = 201 " &
               "UPDATE med_report_field SET mrf_selected_field = 0 WHERE mrf_column = 'O.QTY' " &
               "UPDATE med_report_field SET mrf_column_removed = 1 WHERE mrf_column = 'O.ORDER_NO'")
        ' The three fields left come in the reversed position order.
        Assert.StartsWith("SELECT O.AMOUNT/1000 [AMOUNT IN THS] , O.ORDER_DATE [ORDER DATE] , O.PARTY_NAME [PARTY]  FROM ORDER_BOOK O ", OpenReport(201).txtQuery.Text)
    End Sub

    <Fact>
    Public Sub ReportQuery_Filter_JoinsChosenKeysReportWhereAndDates()
        Dim frm As frmSample = OpenReport(201)
        ' Dates go into the query as upper-cased dd-MMM-yyyy text, e.g. "05-JAN-2026".
        Dim sToday As String = UCase(Format(Today, "dd-MMM-yyyy"))
        ' The report's own condition O.QTY > 0 comes before the date range, and both bounds are
        ' today.
        Assert.Contains(" FROM ORDER_BOOK O  WHERE O.QTY > 0 AND O.ORDER_DATE BETWEEN '" & sToday & "' AND '" & sToday & "' ", frm.txtQuery.Text)
        Pick(frm, "Asha Traders", "Crown Mart")
        ' Choosing not to apply the dates drops the BETWEEN condition from the next run.
        frm.rbtnDontApply.Checked = True
        frm.btnApply.PerformClick()
        ' The chosen keys come first as an IN list, then the report's condition, with no date
        ' range.
        Assert.Contains(" FROM ORDER_BOOK O  WHERE O.PARTY_CODE IN ('P1','P3') AND O.QTY > 0   ORDER BY ", frm.txtQuery.Text)
        ' Three rows match once the date range is dropped.
        Assert.Equal("Total Records : 3", frm.stsbarRecords.Text)
    End Sub

    <Fact>
    Public Sub ReportQuery_GroupAndOrder_FollowTheFieldsGroupByAndOrderBy()
        ' A summed field makes the query group by the plain fields and order by them.
        Assert.Equal("SELECT S.ITEM_NAME [ITEM] , SUM(S.AMOUNT) [AMOUNT]  FROM SALES S  GROUP BY S.ITEM_NAME  ORDER BY S.ITEM_NAME", OpenReport(103).txtQuery.Text)
        ' mrb_Asc_desc = 1 makes the ordering descending.
        Scalar("UPDATE med_report_base SET mrb_Asc_desc = 1 WHERE mrb_id = 201 " &
               "UPDATE med_report_field SET mrf_orderby = 2 WHERE mrf_column = 'O.PARTY_NAME' " &
               "UPDATE med_report_field SET mrf_orderby = 1, mrf_selected_field = 0 WHERE mrf_column = 'O.QTY'")
        ' ORDER_DATE comes first and PARTY_NAME second, and DESC is written once, after the last
        ' key.
        Assert.EndsWith(" ORDER BY O.ORDER_DATE, O.PARTY_NAME DESC", OpenReport(201).txtQuery.Text)
    End Sub

    <Fact>
    Public Sub ProcedureArguments_TakeBothBoundsOfABetweenFilter_OtherReportsKeepTheirRanges()
        OpenReport(501)
        Dim frm As frmSample = OpenReport(201)
        ' QTY becomes a procedure argument with a Between filter whose value holds both bounds.
        Scalar("UPDATE med_report_field SET mrf_procedure_arg = 1 WHERE mrf_report_id = 201 AND mrf_column = 'O.QTY' " &
               "INSERT INTO med_report_field_filter (mrff_report_id, mrff_column, mrff_operator, mrff_value) VALUES (201, 'O.QTY', 'Between', '5 And 100')")
        ' Para1 takes the lower bound and Para1A the upper one. The text comes back upper-cased:
        ' "Exec Order_Summary Para1, Para1A" becomes "EXEC ORDER_SUMMARY 5, 100".
        Assert.Equal("EXEC ORDER_SUMMARY 5, 100", frm.PassArgument("Exec Order_Summary Para1, Para1A"))
        Assert.Equal(1, Scalar("SELECT count(*) FROM med_report_field_filter WHERE mrff_report_id = 501"))
    End Sub

    ''' <summary>Report 301's fields after it is opened, as "title width position".</summary>
    Private Shared Function CategoryFields() As String
        Using oCon As New SqlClient.SqlConnection(ConStr)
            oCon.Open()
            ' ltrim removes the padding str() puts before the numbers. Rows come by position, then
            ' title, so fields sharing a position are listed alphabetically.
            Using oCmd As New SqlClient.SqlCommand("SELECT mrf_title + ' ' + ltrim(str(mrf_width)) + ' ' + ltrim(str(mrf_position)) FROM med_report_field WHERE mrf_report_id = 301 ORDER BY mrf_position, mrf_title", oCon)
                Using oRdr As SqlClient.SqlDataReader = oCmd.ExecuteReader()
                    Dim sFields As New List(Of String)
                    While oRdr.Read()
                        ' The first and only column is read. A null title or number would make the
                        ' concatenation null and GetString would throw.
                        sFields.Add(oRdr.GetString(0))
                    End While
                    Return String.Join(",", sFields)
                End Using
            End Using
        End Using
    End Function

    <Fact>
    Public Sub CategoryReport_NameWithAQuote_AddsItsFields()
        ' The doubled quote stores a display name containing an apostrophe. The report must still
        ' add its fields without any message box.
        Scalar("UPDATE med_category_hdr SET mch_cat_display_name = 'Maker''s Brand'")
        Using oModals As New Modals
            OpenReport(301)
            Assert.Empty(oModals.Messages)
        End Using
        ' The category adds three fields, the name plus its Code and LOV, all at position 1
        ' (widths 20, 10, 10), and Item moves to position 2.
        Assert.Equal("Maker's Brand 20 1,Maker's Brand Code 10 1,Maker's Brand LOV 10 1,Item 20 2", CategoryFields())
    End Sub

    <Fact>
    Public Sub CategoryReport_StoredWidthAndPositionWithoutGroup_AreTaken()
        ' The stored category code carries width 25 and position 3. All three category fields take
        ' them, while Item keeps 20 and 2.
        Scalar("UPDATE med_report_base SET mrb_category_code = '1#25#3' WHERE mrb_id = 301")
        Using oModals As New Modals
            Dim frm As frmSample = OpenReport(301)
            Assert.Empty(oModals.Messages)
            ' Both checks sit inside the Using, so any message box raised while the report runs is
            ' counted too.
            Assert.Equal("Item 20 2,Brand 25 3,Brand Code 25 3,Brand LOV 25 3", CategoryFields())
            Assert.Equal("Total Records : 3", frm.stsbarRecords.Text)
        End Using
    End Sub

    <Fact>
    Public Sub CategoryReport_CompanyFieldWithoutDivision_RunsTheReport()
        ' A Company field reads med_company with no division field given. Opening must still run
        ' the report without any message.
        Scalar("INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_selected_field, mrf_tabname, mrf_fldnames) " &
               "VALUES (301, 'MIH_ITEM_CODE', 'Company', 'Company', 'T', 2, 10, 1, 'med_company', 'mc_name')")
        Using oModals As New Modals
            Dim frm As frmSample = OpenReport(301)
            Assert.Empty(oModals.Messages)
            Assert.Equal("Total Records : 3", frm.stsbarRecords.Text)
        End Using
    End Sub

End Class
