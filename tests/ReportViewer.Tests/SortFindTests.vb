Imports Infragistics.Win.UltraWinGrid

''' <summary>
''' The report grid's column header menu (sort, remove sort, find) and switching between report
''' windows from the main window's menu strip. Report 1101 lists the sales rows as they are:
''' Apple 2, Banana 1, Apple 3, Cherry 5, Banana 4.
''' </summary>
Public Class SortFindTests
    Inherits DatabaseTest

    ''' <summary>Right-clicks the header of a column of the report grid, as the user does.</summary>
    Private Sub RightClickHeader(ByVal oReport As frmSample, ByVal sKey As String)
        ' The header is found by scanning the top 60 pixels of the grid in steps of 4 across and 3
        ' down, so the right-click lands on the header the user would hit.
        Dim oGrid = oReport.grdReport
        For x As Integer = 1 To oGrid.Width - 1 Step 4
            For y As Integer = 1 To 60 Step 3
                Dim oHeader = TryCast(oGrid.DisplayLayout.UIElement.ElementFromPoint(New Point(x, y)), HeaderUIElement)
                ' SelectableItem.Column.Key matches the column key, not its caption.
                If oHeader IsNot Nothing AndAlso oHeader.SelectableItem.Column.Key = sKey Then
                    ' The right button down is raised through the protected OnMouseDown, which
                    ' opens the header menu for that column.
                    Raise(oGrid, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, x, y, 0))
                    Return
                End If
            Next
        Next
        ' The scan fails if the column is hidden or its header lies outside the scanned strip.
        Throw New Exception("no header " & sKey)
    End Sub

    Private Function Column(ByVal oReport As frmSample, ByVal sKey As String) As String()
        ' The cells are read as displayed text, in the grid's current row order, so the result
        ' reflects any sort.
        Return oReport.grdReport.Rows.Cast(Of UltraGridRow)().Select(Function(r) CStr(r.Cells(sKey).Text)).ToArray()
    End Function

    <Fact>
    Public Sub HeaderMenu_SortsAndRemovesTheSort()
        Dim oReport As frmSample = OpenReport(1101)
        RightClickHeader(oReport, "QTY")
        ' Remove Sort stays disabled until the column has a sort.
        Assert.False(oReport.mnuRemoveSort.Enabled)
        oReport.mnuSortAsc.PerformClick()
        ' The QTY values sort as 1 to 5, and Sort Descending then reverses them.
        Assert.Equal({"1", "2", "3", "4", "5"}, Column(oReport, "QTY"))
        oReport.mnuSortDesc.PerformClick()
        Assert.Equal({"5", "4", "3", "2", "1"}, Column(oReport, "QTY"))
        RightClickHeader(oReport, "QTY")
        Assert.True(oReport.mnuRemoveSort.Enabled)
        oReport.mnuRemoveSort.PerformClick()
        ' Removing the sort restores the data order: Apple 2, Banana 1, Apple 3, Cherry 5, Banana
        ' 4.
        Assert.Equal({"2", "1", "3", "5", "4"}, Column(oReport, "QTY"))
    End Sub

    ''' <summary>Find over the right-clicked ITEM column; the index of the row it made active.</summary>
    Private Function Find(ByVal oReport As frmSample, ByVal sText As String, ByVal iDirection As Integer, ByVal iContent As Integer, Optional ByVal bMatchCase As Boolean = False) As Integer
        ' Find searches the column last right-clicked, so ITEM is right-clicked first.
        RightClickHeader(oReport, "ITEM")
        ' Opened clicks Find and returns the newest search window.
        Dim oFind As frmSearchInfo = Opened(Of frmSearchInfo)(oReport.mnuFind)
        Assert.Equal("ITEM", oFind.cmbLookIn.Text)
        oFind.txtSearch.Text = sText
        oFind.cmbDirection.SelectedIndex = iDirection
        oFind.cmbContent.SelectedIndex = iContent
        oFind.chkMatchCase.Checked = bMatchCase
        oFind.btnFind.PerformClick()
        ' -1 stands for no active row.
        Return If(oReport.grdReport.ActiveRow Is Nothing, -1, oReport.grdReport.ActiveRow.Index)
    End Function

    <Fact>
    Public Sub Find_MakesTheFoundRowActive()
        Dim oReport As frmSample = OpenReport(1101)
        ' The searches start from row 0 and each one continues from the row the previous one made
        ' active.
        oReport.grdReport.ActiveRow = oReport.grdReport.Rows(0)
        ' Modals closes any message box a search raises, so a failed search cannot block the test.
        Using New Modals
            ' The rows are 0 Apple, 1 Banana, 2 Apple, 3 Cherry, 4 Banana. Down from row 0, "nan"
            ' in any part matches row 1.
            Assert.Equal(1, Find(oReport, "nan", frmSample.SearchDirectionEnum.Down, frmSample.SearchContentEnum.AnyPartOfField))
            ' From row 1, "banana" as a whole field, case ignored, skips the current row and finds
            ' row 4.
            Assert.Equal(4, Find(oReport, "banana", frmSample.SearchDirectionEnum.Down, frmSample.SearchContentEnum.WholeField))
            ' Up from row 4, "app" at the start of the field finds row 2.
            Assert.Equal(2, Find(oReport, "app", frmSample.SearchDirectionEnum.Up, frmSample.SearchContentEnum.StartOfField))
            ' All from row 2 finds "err" in Cherry, row 3.
            Assert.Equal(3, Find(oReport, "err", frmSample.SearchDirectionEnum.All, frmSample.SearchContentEnum.AnyPartOfField))
            ' All from row 3 with case matched wraps round to Apple in row 0.
            Assert.Equal(0, Find(oReport, "Apple", frmSample.SearchDirectionEnum.All, frmSample.SearchContentEnum.WholeField, True))
        End Using
    End Sub

    <Fact>
    Public Sub Find_SaysWhenNothingMatches()
        Dim oReport As frmSample = OpenReport(1101)
        Using oModals As New Modals
            ' "an" is only part of Banana, so a whole-field search finds nothing. This first
            ' message's text is not checked.
            Find(oReport, "an", frmSample.SearchDirectionEnum.Down, frmSample.SearchContentEnum.WholeField)
            ' With case matched, "apple" differs from every "Apple".
            Find(oReport, "apple", frmSample.SearchDirectionEnum.All, frmSample.SearchContentEnum.WholeField, True)
            ' No cell starts with a text longer than the cell.
            Find(oReport, "Bananas", frmSample.SearchDirectionEnum.All, frmSample.SearchContentEnum.StartOfField)
            Assert.Equal(3, oModals.Messages.Count)
            Assert.Contains("The search item 'apple' was not found", oModals.Messages(1))
            Assert.Contains("The search item 'Bananas' was not found", oModals.Messages(2))
        End Using
    End Sub

    <Fact>
    Public Sub MenuStrip_ListsTheReportWindowsAndBringsOneToTheFront()
        ' The menu is built only while the main window is the active window, which takes a window
        ' manager; Xvfb has none of its own.
        Using oWm As Process = Process.Start(New ProcessStartInfo("matchbox-window-manager", "-use_titlebar no") With {.UseShellExecute = False})
            Try
                Dim oFirst As frmSample = OpenReport(1101)
                Dim oSecond As frmSample = OpenReport(103)
                Dim oMdi As MdiFrm = oFirst.MdiParent
                Dim dUntil As Date = Now.AddSeconds(10)
                ' Activation is retried for up to 10 seconds until some form is active, since the
                ' menu strip builds its menu only then.
                While Form.ActiveForm Is Nothing AndAlso Now < dUntil
                    oMdi.Activate()
                    Application.DoEvents()
                    Threading.Thread.Sleep(50)
                End While
                ' A left press on the menu strip builds the main window's context menu, listing
                ' the report windows in the order they were opened.
                Raise(oMdi.mnuStrip, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
                Dim oItems = oMdi.ContextMenu.MenuItems.Cast(Of MenuItem)().ToList()
                Assert.Equal({oFirst.Text, oSecond.Text}, oItems.Select(Function(m) m.Text))
                ' Clicking an entry brings that report window to the front as the active MDI
                ' child.
                oItems(0).PerformClick()
                Assert.Same(oFirst, oMdi.ActiveMdiChild)
                oItems(1).PerformClick()
                Assert.Same(oSecond, oMdi.ActiveMdiChild)
            Finally
                oWm.Kill()
            End Try
        End Using
    End Sub

End Class
