Imports Infragistics.Win.UltraWinGrid

''' <summary>
''' The Report Settings drop-down of a report window (report 601 of TestData.sql): the grid
''' switches, and the frmCommon editors that write med_report_field and apply to the open grid.
''' </summary>
Public Class ReportSettingsTests
    Inherits DatabaseTest

    ''' <summary>
    ''' Closing and opening report 601 again makes the new window read its settings from the
    ''' database, not from the grid just edited.
    ''' </summary>
    Private Function Reopen(ByVal frm As frmSample) As frmSample
        frm.Close()
        Return OpenReport(601)
    End Function

    ''' <summary>Opens the editor of a menu item, sets each field's cell as the user does, presses Ok.</summary>
    Private Sub Edit(ByVal oItem As ToolStripMenuItem, ByVal sColumn As String, ByVal ParamArray aFieldValues() As Object)
        Dim frm As frmCommon = Opened(Of frmCommon)(oItem)
        ' The values come in pairs of field title and value, hence Step 2: ("Qty", 1) sets the
        ' cell in sColumn of the row whose Fields text is "Qty" to 1; a title with no row sets
        ' nothing.
        For i As Integer = 0 To aFieldValues.Length - 1 Step 2
            For Each oRow As UltraGridRow In frm.grdRemove.Rows
                If oRow.Cells("Fields").Text = aFieldValues(i) Then
                    ' The cell is activated and passed through edit mode as a user would, so the
                    ' value goes through the grid's editing before Ok is pressed.
                    oRow.Cells(sColumn).Activate()
                    frm.grdRemove.PerformAction(UltraGridAction.EnterEditMode)
                    oRow.Cells(sColumn).Value = aFieldValues(i + 1)
                    frm.grdRemove.PerformAction(UltraGridAction.ExitEditMode)
                End If
            Next
        Next
        ' Ok applies the change to the open report and must close the editor.
        frm.cmdRemoveApply.PerformClick()
        Assert.True(frm.IsDisposed)
    End Sub

    Private Function Saved(ByVal sColumn As String, ByVal sTitle As String) As Object
        ' Reads one stored column of report 601's field with the given title.
        Return Scalar("select " & sColumn & " from med_report_field where mrf_report_id = 601 and mrf_title = '" & sTitle & "'")
    End Function

    ''' <summary>The texts of a column in the rows the grid shows, walked as the arrow keys do.</summary>
    Private Function Shown(ByVal frm As frmSample, ByVal sKey As String) As List(Of String)
        Dim sTexts As New List(Of String)
        ' The walk starts at the grid's first row and moves down with BelowRow, as the Down key
        ' does, until that action returns False at the last row.
        frm.grdReport.ActiveRow = frm.grdReport.GetRow(ChildRow.First)
        Do
            ' Group-by rows carry no field cells and are skipped; rows a filter hides are not
            ' reached, which is how the filter tests see which rows remain.
            If Not frm.grdReport.ActiveRow.IsGroupByRow Then sTexts.Add(frm.grdReport.ActiveRow.Cells(sKey).Text)
        Loop While frm.grdReport.PerformAction(UltraGridAction.BelowRow)
        Return sTexts
    End Function

    Private Function FilterAmountOver50() As Modals
        ' The callback fills the custom filter dialog: the first combo box takes the column, the
        ' second the operator and the first text box the value, then the dialog's accept button is
        ' pressed. The caller disposes the Modals with Using.
        Return New Modals(Sub(oForm)
                              Dim oBoxes = oForm.Controls.OfType(Of ComboBox)().ToList()
                              oBoxes(0).SelectedItem = "AMOUNT"
                              oBoxes(1).SelectedItem = "Greater than"
                              oForm.Controls.OfType(Of TextBox)().First().Text = "50"
                              oForm.AcceptButton.PerformClick()
                          End Sub)
    End Function

    <Fact>
    Public Sub AllowColumnFilters_ShowsHeaderIcons()
        Dim frm As frmSample = OpenReport(601)
        frm.mnuColumnFilter.PerformClick()
        Dim oOverride As UltraGridOverride = frm.grdReport.DisplayLayout.Override
        Assert.Equal(Infragistics.Win.DefaultableBoolean.True, oOverride.AllowRowFiltering)
        Assert.Equal(FilterUIType.HeaderIcons, oOverride.FilterUIType)
        ' A second click turns row filtering off again.
        frm.mnuColumnFilter.PerformClick()
        Assert.Equal(Infragistics.Win.DefaultableBoolean.False, oOverride.AllowRowFiltering)
    End Sub

    <Fact>
    Public Sub AllowRowFilters_HidesRowsLeftOut_AndClearsColumnFilters()
        Dim frm As frmSample = OpenReport(601)
        frm.mnuColumnFilter.PerformClick()
        frm.mnuRowFilter.PerformClick()
        ' Allowing row filters unticks the column filter option.
        Assert.False(frm.mnuColumnFilter.Checked)
        Assert.Equal(FilterUIType.FilterRow, frm.grdReport.DisplayLayout.Override.FilterUIType)
        Using FilterAmountOver50()
            frm.CustomFilterToolStripMenuItem.PerformClick()
        End Using
        Assert.Equal({"100.00", "150.00", "60.00", "75.25"}, Shown(frm, "AMOUNT"))
    End Sub

    <Fact>
    Public Sub CustomFilter_FiltersTheGrid_OnlyColouringRowsUntilRowFiltersAreAllowed()
        Dim frm As frmSample = OpenReport(601)
        Using FilterAmountOver50()
            frm.CustomFilterToolStripMenuItem.PerformClick()
        End Using
        ' With row filters not allowed, the AMOUNT filter is stored as one condition yet all five
        ' rows are still shown; once they are allowed, 40.50 is hidden.
        Assert.Equal(5, Shown(frm, "AMOUNT").Count)
        Assert.Equal(1, frm.grdReport.Rows.ColumnFilters("AMOUNT").FilterConditions.Cast(Of FilterCondition)().Count())
        frm.mnuRowFilter.PerformClick()
        Assert.DoesNotContain("40.50", Shown(frm, "AMOUNT"))
    End Sub

    <Fact>
    Public Sub HideGroups_ShowsAndHidesTheGroupByBox()
        Dim frm As frmSample = OpenReport(601)
        ' When the report opens, the ticked option means the group-by box is hidden; one click
        ' shows it.
        Assert.True(frm.mnuGroupby.Checked)
        Assert.True(frm.grdReport.DisplayLayout.GroupByBox.Hidden)
        frm.mnuGroupby.PerformClick()
        Assert.False(frm.grdReport.DisplayLayout.GroupByBox.Hidden)
    End Sub

    <Fact>
    Public Sub HideSerialNo_TickedHidesTheNumbers()
        Dim frm As frmSample = OpenReport(601)
        Assert.False(frm.HideSerialNoToolStripMenuItem.Checked)
        ' The serial numbers are the grid's row selectors.
        Assert.Equal(Infragistics.Win.DefaultableBoolean.True, frm.grdReport.DisplayLayout.Override.RowSelectors)
        frm.HideSerialNoToolStripMenuItem.PerformClick()
        Assert.True(frm.HideSerialNoToolStripMenuItem.Checked)
        Assert.Equal(Infragistics.Win.DefaultableBoolean.False, frm.grdReport.DisplayLayout.Override.RowSelectors)
    End Sub

    <Fact>
    Public Sub FreezeOptions_FixesTheHeaders()
        Dim frm As frmSample = OpenReport(601)
        frm.FreezeOptionsToolStripMenuItem.PerformClick()
        Assert.True(frm.grdReport.DisplayLayout.UseFixedHeaders)
    End Sub

    <Fact>
    Public Sub EnableFullScreen_FitsColumns_AndItsTickFollowsTheReport()
        ' The full-screen flag is set in the database before opening, so the menu tick and the
        ' column fit follow the report's stored setting.
        Scalar("update med_report_base set Mrb_Report_FullScreenRpt = 1 where mrb_id = 601")
        Dim frm As frmSample = OpenReport(601)
        Assert.True(frm.mnuEnableFullScreen.Checked)
        Assert.Equal(AutoFitStyle.ResizeAllColumns, frm.grdReport.DisplayLayout.AutoFitStyle)
        frm.mnuEnableFullScreen.PerformClick()
        Assert.Equal(AutoFitStyle.None, frm.grdReport.DisplayLayout.AutoFitStyle)
    End Sub

    <Fact>
    Public Sub ShowOnlyGroupTotal_MovesTotalsBetweenGroupFootersAndTheBottom()
        Dim frm As frmSample = OpenReport(601)
        Assert.True(frm.ShowOnlyGroupTotalToolStripMenuItem.Checked)
        ' Ticked, totals sit in the group footers; unticked, they move to a fixed area at the
        ' bottom.
        Assert.Equal(SummaryDisplayAreas.GroupByRowsFooter, frm.grdReport.DisplayLayout.Override.SummaryDisplayArea)
        frm.ShowOnlyGroupTotalToolStripMenuItem.PerformClick()
        Assert.Equal(SummaryDisplayAreas.BottomFixed, frm.grdReport.DisplayLayout.Override.SummaryDisplayArea)
    End Sub

    <Fact>
    Public Sub ShowReportQuery_ShowsTheSql_EscHidesIt()
        Dim frm As frmSample = OpenReport(601)
        frm.ShowReportQueryToolStripMenuItem.PerformClick()
        Assert.True(frm.grpQuery.Visible)
        Assert.Contains("FROM SALES S", frm.txtQuery.Text)
        ' Escape hides the query panel without closing the report window.
        Press(frm, Keys.Escape)
        Assert.False(frm.grpQuery.Visible)
        Assert.False(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub FieldFormatters_FormatDatesAndDecimals()
        Dim frm As frmSample = OpenReport(601)
        ' Sale Date gets the format MMM(yy) and Qty one decimal, so a first row shown as
        ' 20/12/2025 and 2 becomes "Dec(25)" and "2.0".
        Edit(frm.FieldFormattersToolStripMenuItem, "Formats", "Sale Date", "MMM(yy)", "Qty", 1)
        Assert.Equal("Dec(25)", Shown(frm, "SALE DATE")(0))
        Assert.Equal("2.0", Shown(frm, "QTY")(0))
        Assert.Equal("MMM(yy)", Saved("mrf_date_format", "Sale Date"))
        Assert.Equal(1, Saved("mrf_numeric_field", "Qty"))
        Assert.Equal("Dec(25)", Shown(Reopen(frm), "SALE DATE")(0))
    End Sub

    <Fact>
    Public Sub FieldFormatters_WithNoDateFormatChosen_KeepTheDateFormat()
        Dim frm As frmSample = OpenReport(601)
        ' With no pairs, the editor is only opened and confirmed, so the date keeps its dd/MM/yyyy
        ' look.
        Edit(frm.FieldFormattersToolStripMenuItem, "Formats")
        Assert.Equal("20/12/2025", Shown(frm, "SALE DATE")(0))
    End Sub

    <Fact>
    Public Sub AverageColumns_AddAnAverage()
        Dim frm As frmSample = OpenReport(601)
        Edit(frm.AverageColumnsToolStripMenuItem, "Need Avg", "Qty", True)
        ' Qty's average is keyed "Avg_2", with the same suffix as its sum "Summary_2".
        Assert.Equal("Avg : {0:}", frm.grdReport.DisplayLayout.Bands(0).Summaries("Avg_2").DisplayFormat)
        Assert.Equal(1, Saved("mrf_average", "Qty"))
        Assert.True(Reopen(frm).grdReport.DisplayLayout.Bands(0).Summaries.Exists("Avg_2"))
    End Sub

    <Fact>
    Public Sub CashDenominations_DivideTheChosenColumn_AndLeaveTheOthers()
        Dim frm As frmSample = OpenReport(601)
        ' Only Amount gets a denomination of 10; Qty stays null, and Value keeps the 1000 it
        ' already had.
        Edit(frm.CashDenominationsToolStripMenuItem, "Denoms", "Amount", 10)
        Assert.Equal("10.00", Shown(frm, "AMOUNT")(0))
        Assert.Equal("2", Shown(frm, "QTY")(0))
        Assert.Equal(10, Saved("mrf_num_deno", "Amount"))
        Assert.Equal(DBNull.Value, Saved("mrf_num_deno", "Qty"))
        Assert.Equal(1000, Saved("mrf_num_deno", "Value"))
        ' After reopening, the denominated column is keyed "AMOUNT IN TS".
        Assert.Equal("10.00", Shown(Reopen(frm), "AMOUNT IN TS")(0))
    End Sub

    <Fact>
    Public Sub ShowTotal_AddsAndRemovesSums_OfDenominatedFieldsToo_PassingOverFieldsNotInTheGrid()
        Dim frm As frmSample = OpenReport(601)
        Using oModals As New Modals
            ' Qty is turned on, "Value in Ths" (stored under the title Value) off, and Sale No on;
            ' Sale No is not in the grid and is passed over with no message.
            Edit(frm.ShowTotalToolStripMenuItem, "Total", "Qty", True, "Value in Ths", False, "Sale No", True)
            Assert.Empty(oModals.Messages)
        End Using
        Dim oSummaries As SummarySettingsCollection = frm.grdReport.DisplayLayout.Bands(0).Summaries
        Assert.True(oSummaries.Exists("Summary_2"))
        Assert.False(oSummaries.Exists("Summary_4"))
        Assert.Equal(True, Saved("mrf_total", "Qty"))
        Assert.Equal(False, Saved("mrf_total", "Value"))
        oSummaries = Reopen(frm).grdReport.DisplayLayout.Bands(0).Summaries
        Assert.True(oSummaries.Exists("Summary_2"))
        Assert.False(oSummaries.Exists("Summary_4"))
    End Sub

    <Fact>
    Public Sub ShowGroupTotal_AddsTheGrandTotal_PassingOverFieldsWithoutASum()
        Dim frm As frmSample = OpenReport(601)
        Edit(frm.ShowGroupTotalToolStripMenuItem, "Group Total", "Amount", True)
        ' The grand total is added to the group footers, so the sum shows in both areas.
        Dim eBoth As SummaryDisplayAreas = SummaryDisplayAreas.Bottom Or SummaryDisplayAreas.GroupByRowsFooter
        Assert.Equal(eBoth, frm.grdReport.DisplayLayout.Bands(0).Summaries("Summary_3").SummaryDisplayArea)
        Assert.Equal(True, Saved("mrf_grouptotalall", "Amount"))
        Assert.Equal(eBoth, Reopen(frm).grdReport.DisplayLayout.Bands(0).Summaries("Summary_3").SummaryDisplayArea)
    End Sub

    <Fact>
    Public Sub ChangeColumnName_RenamesTheHeader()
        Dim frm As frmSample = OpenReport(601)
        Edit(frm.ChangeColumnNameToolStripMenuItem, "Change Caption", "Qty", "Units")
        ' The header shows the new name upper-cased, while the open grid keeps the key QTY; only
        ' after reopening is the column keyed UNITS.
        Assert.Equal("UNITS", frm.grdReport.DisplayLayout.Bands(0).Columns("QTY").Header.Caption)
        Assert.Equal("Units", Saved("mrf_title_default", "Qty"))
        Assert.Equal("UNITS", Reopen(frm).grdReport.DisplayLayout.Bands(0).Columns("UNITS").Header.Caption)
    End Sub

    <Fact>
    Public Sub HideGroupTotal_KeepsTotalsOutOfGroupFooters()
        Dim frm As frmSample = OpenReport(601)
        ' Hiding the total for the Item group leaves totals only at the bottom.
        Edit(frm.HideGroupTotalToolStripMenuItem, "Hide", "Item", True)
        Assert.Equal(SummaryDisplayAreas.Bottom, frm.grdReport.DisplayLayout.Override.SummaryDisplayArea)
        Assert.Equal(1, Saved("mrf_grptot_not", "Item"))
        Assert.Equal(SummaryDisplayAreas.Bottom, Reopen(frm).grdReport.DisplayLayout.Override.SummaryDisplayArea)
    End Sub

    <Fact>
    Public Sub HideGroupTotal_TickedForAGroupBeforeAnother_KeepsTotalsOutOfGroupFooters()
        ' Making Sale Date a group field gives the editor two groups to list.
        Scalar("update med_report_field set mrf_group = 1 where mrf_report_id = 601 and mrf_title = 'Sale Date'")
        Dim frm As frmSample = OpenReport(601)
        ' The editor lists the two groups in the database's order; the first one listed is ticked.
        Dim sFirst As String
        ' The editor is opened once only to read its first field, disposed, then opened again by
        ' Edit.
        Using oEditor As frmCommon = Opened(Of frmCommon)(frm.HideGroupTotalToolStripMenuItem)
            sFirst = oEditor.grdRemove.Rows(0).Cells("Fields").Text
        End Using
        Edit(frm.HideGroupTotalToolStripMenuItem, "Hide", sFirst, True)
        Assert.Equal(SummaryDisplayAreas.Bottom, frm.grdReport.DisplayLayout.Override.SummaryDisplayArea)
    End Sub

    <Fact>
    Public Sub Editor_WithNoFieldsToList_SaysSo_AndEnterGoesToOk()
        Dim frm As frmCommon
        Using oModals As New Modals
            ' Report 1101 has no fields for this editor; the message is shown, yet the editor
            ' still opens and is returned.
            frm = Opened(Of frmCommon)(OpenReport(1101).HideGroupTotalToolStripMenuItem)
            Assert.Equal({"No fields to Hide Group Total"}, oModals.Messages)
        End Using
        ' Enter on the empty grid moves focus to Ok.
        Press(frm.grdRemove, Keys.Enter)
        Assert.True(frm.cmdRemoveApply.Focused)
    End Sub

    <Fact>
    Public Sub LovCustomizer_ReloadsTheFilterGrid()
        Dim frm As frmSample = OpenReport(601)
        ' At opening the filter grid has one row for the Item Code list of values; turning its
        ' loading off empties it, and after reopening the filter grid is hidden.
        Assert.Equal(1, frm.grdFilter.Rows.Count)
        Edit(frm.LOVCustomizerToolStripMenuItem, "Load Lov", "Item Code", False)
        Assert.Equal(0, frm.grdFilter.Rows.Count)
        Assert.Equal(0, Saved("mrf_load_currentlov", "Item Code"))
        Assert.False(Reopen(frm).grdFilter.Visible)
    End Sub

    <Fact>
    Public Sub ContributionPercentage_AddsAShareColumn_AndTakesItAway()
        Dim frm As frmSample = OpenReport(601)
        Edit(frm.ContributionPercentageToolStripMenuItem, "Contribution", "Amount", True)
        ' The share column is named after its field; its first value rounds to 23.49, and after
        ' reopening it is shown as the text "23.49".
        Assert.Equal(23.49, Math.Round(CDbl(Shown(frm, "AMOUNT_Cont %")(0)), 2))
        Assert.Equal(1, Saved("mrf_cont_perc", "Amount"))
        frm = Reopen(frm)
        Assert.Equal("23.49", Shown(frm, "AMOUNT_Cont %")(0))
        ' Unticking removes the share column from the open grid at once.
        Edit(frm.ContributionPercentageToolStripMenuItem, "Contribution", "Amount", False)
        Assert.False(frm.grdReport.DisplayLayout.Bands(0).Columns.Exists("AMOUNT_Cont %"))
    End Sub

End Class
