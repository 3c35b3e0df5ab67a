Imports Infragistics.Win.UltraWinGrid

''' <summary>
''' Drill-down: a click on a link cell of Item Totals (901) opens Sales Lines (902) filtered by the
''' row's item, and by the report's dates when the link carries FROMDATE/TODATE.
''' </summary>
Public Class DrillDownTests
    Inherits DatabaseTest

    ''' <summary>Opens Item Totals from a menu item and applies December 2025, or no dates.</summary>
    Private Function ItemTotals(ByVal bDates As Boolean) As frmSample
        Dim frm As frmSample = OpenReport(901)
        frm.FromDTPicker.Value = #12/1/2025#
        frm.ToDTPicker.Value = #12/31/2025#
        frm.rbtnDontApply.Checked = Not bDates
        frm.btnApply.PerformClick()
        Return frm
    End Function

    ''' <summary>A left click on the cell of sColumn in the row of sItem; returns the window it opened, or Nothing.</summary>
    Private Function ClickCell(ByVal frm As frmSample, ByVal sItem As String, ByVal sColumn As String) As frmSample
        Dim oGrid As UltraGrid = frm.grdReport
        Dim oRow As UltraGridRow = oGrid.Rows.Cast(Of UltraGridRow)().First(Function(r) r.Cells("ITEM").Text = sItem)
        oGrid.Refresh()
        Dim rCell As Rectangle = GetType(UltraGrid).GetMethod("CellBounds", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oGrid, {oRow, oGrid.DisplayLayout.Bands(0).Columns(sColumn)})
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, rCell.X + 2, rCell.Y + 2, 0)
        Raise(oGrid, "OnMouseDown", e)
        Raise(oGrid, "OnMouseUp", e)
        Dim oLast As frmSample = frm.MdiParent.MdiChildren.Last()
        Return If(oLast Is frm, Nothing, oLast)
    End Function

    Private Function Sales(ByVal frm As frmSample) As String()
        Return frm.grdReport.Rows.Cast(Of UltraGridRow)().Select(Function(r) r.Cells("SALE").Text).OrderBy(Function(s) s).ToArray()
    End Function

    <Fact>
    Public Sub ClickOnALinkCell_OpensTheLinkedReportForThatValue()
        Dim oLinked As frmSample = ClickCell(ItemTotals(True), "Apple", "ITEM")
        Assert.Equal(902, oLinked.ReportID)
        Assert.Equal({"1", "3"}, Sales(oLinked))
    End Sub

    <Fact>
    Public Sub DateRangeLink_TakesTheDatesOfTheReport()
        Assert.Equal({"1"}, Sales(ClickCell(ItemTotals(True), "Apple", "AMOUNT")))
    End Sub

    <Fact>
    Public Sub DateRangeLink_WithoutDates_TakesTheFinancialYear()
        Dim iYear As Integer = If(Today.Month > 3, Today.Year, Today.Year - 1)
        Using oModals As New Modals
            Dim oLinked As frmSample = ClickCell(ItemTotals(False), "Apple", "AMOUNT")
            Assert.Empty(oModals.Messages)
            Assert.Contains(String.Format("BETWEEN '{0:yyyy/MMM/dd}' AND '{1:yyyy/MMM/dd}'", New Date(iYear, 4, 1), New Date(iYear + 1, 3, 31)).ToUpper, oLinked.txtQuery.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DateRangeLink_WithoutDates_TakesTheStoredRangeOfTheDateColumn()
        Using oModals As New Modals
            Dim frm As frmSample = ItemTotals(True)
            frm.rbtnDontApply.Checked = True
            frm.btnApply.PerformClick()
            frm.ReportDate = "S.SALE_DATE"
            Assert.Equal({"1"}, Sales(ClickCell(frm, "Apple", "AMOUNT")))
            Assert.Empty(oModals.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub LinkWithSections_OpensTheSectionOfTheRowsValue()
        ' "Apple" is also in the Cherry section's report name.
        Scalar("UPDATE med_report_field SET mrf_link = '$(S.ITEM_NAME)==""Cherry""=902&Apple and Cherry Lines&ITEM=$(S.ITEM_NAME)#$(S.ITEM_NAME)==""Apple""=902&Sales Lines&ITEM=$(S.ITEM_NAME)' WHERE mrf_report_id = 901 AND mrf_title = 'Item'")
        Dim frm As frmSample = ItemTotals(False)
        Assert.Null(ClickCell(frm, "Banana", "ITEM"))
        Using New Modals
            Assert.Equal({"1", "3"}, Sales(ClickCell(frm, "Apple", "ITEM")))
        End Using
    End Sub

    <Fact>
    Public Sub LinkParameters_TakeTheLastGroupWhoseNamesAllMatch()
        ' A later group of three names of which only the first two are the link's is passed over.
        Scalar("UPDATE med_report_base SET Mrb_Param_List = Mrb_Param_List + '#ITEM,FROMDATE,UPTO', " &
               "Mrb_Param_Condition = Mrb_Param_Condition + '#S.ITEM_NAME = ''$ITEM'' AND S.SALE_DATE BETWEEN ''$FROMDATE'' AND ''$UPTO''' WHERE mrb_id = 902")
        Using oModals As New Modals
            Assert.Equal({"1"}, Sales(ClickCell(ItemTotals(True), "Apple", "AMOUNT")))
            Assert.Empty(oModals.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub ErrorInALink_ShowsTheMessage()
        Scalar("UPDATE med_report_field SET mrf_link = 'ReportId=x&Sales Lines&ITEM=$(S.ITEM_NAME)' WHERE mrf_report_id = 901 AND mrf_title = 'Item'")
        Using oModals As New Modals
            Assert.Null(ClickCell(ItemTotals(True), "Apple", "ITEM"))
            Assert.Equal({"Value you Typed is not Proper"}, oModals.Messages)
        End Using
    End Sub

End Class
