' Finds text in the report grid, sets up its print preview and its column context menu, and fills
' the date-range pickers from preset choices. Search walks sibling rows from the active row in the
' direction held in m_searchInfo. MatchText picks which column or columns to test, and Match
' compares one cell string. The shared field iCol ties these together: a right-click on a column
' header sets it, and the Find and sort menu items act on it. A successful match replaces it with
' the matching column so that the found cell can be made active. LoadDataSource binds a reader's
' rows to the grid as a DataTable.
Imports System.Data.SqlClient
Partial Public Class frmSample
    Inherits System.Windows.Forms.Form

    ''Search Stuff
#Region "Variable"
#End Region

#Region "Search Code"

    ''' <summary>
    ''' Exposes the settings object that Search, MatchText and Match read for direction, search
    ''' text, column name, case rule and match mode.
    ''' </summary>
    Public ReadOnly Property SearchInfo() As clsSearchInfo
        Get
            Return m_searchInfo
        End Get
    End Property

#End Region

#Region "Search Procedures"
    Public Sub Search()
#Region "Search Part"
        'stores the active row into the currentRow variable.
        Dim currentRow As Infragistics.Win.UltraWinGrid.UltraGridRow = grdReport.ActiveRow
        ' With no active row the search starts from the grid's first row, so a fresh grid can
        ' still be searched.
        If currentRow Is Nothing Then
            currentRow = grdReport.GetRow(Infragistics.Win.UltraWinGrid.ChildRow.First)
        End If

        ' In Down and Up the row is moved before it is tested, so the starting row itself is never
        ' checked. The loop ends when GetSibling returns Nothing, because MatchText then returns
        ' False and the While condition fails.
        If m_searchInfo.searchDirection = SearchDirectionEnum.Down Then
            While (Not currentRow Is Nothing)
                'go to next sortedChild Row
                currentRow = currentRow.GetSibling(Infragistics.Win.UltraWinGrid.SiblingRow.Next)

                If MatchText(currentRow) = True Then
                    grdReport.ActiveRow = currentRow
                    ' iCol was set by MatchText to the column that matched, so the active cell
                    ' lands on the found text rather than only on the row.
                    If (Not iCol Is Nothing) Then
                        grdReport.ActiveCell = currentRow.Cells(iCol.Key)
                        grdReport.PerformAction(CType(24, Infragistics.Win.UltraWinGrid.UltraGridAction), False, False)
                    End If
                    ' Leaving here skips the not-found message at the end of the method.
                    Exit Sub
                End If

            End While
        ElseIf m_searchInfo.searchDirection = SearchDirectionEnum.Up Then
            While (Not currentRow Is Nothing)
                currentRow = currentRow.GetSibling(Infragistics.Win.UltraWinGrid.SiblingRow.Previous)

                If (MatchText(currentRow) = True) Then
                    grdReport.ActiveRow = currentRow
                    If (Not iCol Is Nothing) Then
                        grdReport.ActiveCell = currentRow.Cells(iCol.Key)
                        grdReport.PerformAction(CType(24, Infragistics.Win.UltraWinGrid.UltraGridAction), False, False)
                    End If
                    Exit Sub
                End If

            End While
        ElseIf m_searchInfo.searchDirection = SearchDirectionEnum.All Then
            ' All mode first searches forward from the current row to the last sibling, then
            ' starts again from the first row. For example, with the active row third of five,
            ' rows 4 and 5 are tried first, then rows 1 to 5.
            While (Not currentRow Is Nothing)
                'go to next sortedChild Row
                currentRow = currentRow.GetSibling(Infragistics.Win.UltraWinGrid.SiblingRow.Next)
                If (MatchText(currentRow) = True) Then
                    grdReport.ActiveRow = currentRow
                    If (Not iCol Is Nothing) Then
                        grdReport.ActiveCell = currentRow.Cells(iCol.Key)
                        grdReport.PerformAction(CType(24, Infragistics.Win.UltraWinGrid.UltraGridAction), False, False)
                    End If

                    Exit Sub
                End If
            End While

            ' The second pass tests before it moves, so the first row is checked too. It covers
            ' the rows above the starting point that the first pass never reached.
            currentRow = grdReport.GetRow(Infragistics.Win.UltraWinGrid.ChildRow.First)
            While (Not currentRow Is Nothing)
                If (MatchText(currentRow) = True) Then
                    grdReport.ActiveRow = currentRow
                    If (Not iCol Is Nothing) Then
                        grdReport.ActiveCell = currentRow.Cells(iCol.Key)
                        grdReport.PerformAction(CType(24, Infragistics.Win.UltraWinGrid.UltraGridAction), False, False)
                    End If
                    Exit Sub
                End If
                'go to next sortedChild Row
                currentRow = currentRow.GetSibling(Infragistics.Win.UltraWinGrid.SiblingRow.Next)
            End While

        End If
#End Region

        ' Reached only when no pass found a match, or when the direction is none of the three
        ' handled values.
        MessageBox.Show("UltraGrid has searched all the records. The search item '" & m_searchInfo.searchString & "' was not found.", "Infragistics UltraGrid")

    End Sub


#End Region
    ''' <summary>
    ''' Returns True only when a cell in oRow matches, and as a side effect it sets iCol to that
    ''' cell's column. The function result defaults to False, so any path that does not assign it
    ''' reports no match.
    ''' </summary>
    Private Function MatchText(ByVal oRow As Infragistics.Win.UltraWinGrid.UltraGridRow) As Boolean
        ' Any runtime error, for example from converting a cell value to String, moves on to the
        ' next statement instead of raising, and the row then usually counts as not matched.
        On Error Resume Next
        If oRow Is Nothing Then Return False

        Dim oCol As Infragistics.Win.UltraWinGrid.UltraGridColumn
        ' lookIn is treated as a column key of band 0. When no such column exists, every column of
        ' that band is searched.
        Dim textToMatch As String = m_searchInfo.lookIn
        Dim cellValue As String = ""

        Dim search_in_all_columns As Boolean = True
        If grdReport.DisplayLayout.Bands(0).Columns.Exists(textToMatch) = True Then
            search_in_all_columns = False
        End If

        If search_in_all_columns = True Then
            Dim nEnumerator As Infragistics.Win.UltraWinGrid.ColumnEnumerator = grdReport.DisplayLayout.Bands(0).Columns.GetEnumerator()
            ' Columns are tried in enumerator order, and the first matching column wins. Cells
            ' with a Nothing value are skipped.
            While nEnumerator.MoveNext()
                oCol = nEnumerator.Current
                If Not oRow.Cells(oCol.Key).Value Is Nothing Then
                    cellValue = oRow.Cells(oCol.Key).Value
                    If Match(m_searchInfo.searchString, cellValue) = True Then
                        MatchText = True
                        iCol = oCol
                        Exit Function
                    End If
                End If
            End While
        Else
            oCol = grdReport.DisplayLayout.Bands(0).Columns(textToMatch)
            If Not oRow.Cells(oCol.Key).Value Is Nothing Then
                cellValue = (oRow.Cells(oCol.Key).Value)
                If Match(m_searchInfo.searchString, cellValue) = True Then
                    MatchText = True
                    iCol = oCol
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' userString is the search text and cellValue is the cell text. When matchCase is off, both
    ''' are upper-cased before comparing. A search mode other than the three handled here leaves the
    ''' result at its default of False.
    ''' </summary>
    Private Function Match(ByVal userString As String, ByVal cellValue As String) As Boolean
        ''Search Patern
        If m_searchInfo.matchCase = False Then
            userString = userString.ToUpper()
            cellValue = cellValue.ToUpper()
        End If

        If m_searchInfo.searchContent = SearchContentEnum.AnyPartOfField Then
            ' A search text longer than the cell can never fit inside it, and equal lengths reduce
            ' to plain equality.
            If userString.Length > cellValue.Length Then
                Match = False
            ElseIf userString.Length = cellValue.Length Then
                If userString = cellValue Then
                    Match = True
                Else
                    Match = False
                End If
            Else
                ' Slides a window the length of the search text across the cell. For "BC" in
                ' "ABCD", i runs from 0 to 2, and Substring(1, 2) = "BC" returns True.
                For i As Integer = 0 To cellValue.Length - userString.Length
                    If userString = cellValue.Substring(i, userString.Length) Then
                        Return True
                    End If
                Next
                Return False
            End If
        ElseIf m_searchInfo.searchContent = SearchContentEnum.WholeField Then
            If userString = cellValue Then
                Match = True
            Else
                Match = False
            End If
        ElseIf m_searchInfo.searchContent = SearchContentEnum.StartOfField Then
            ' When the search text is at least as long as the cell, only a cell equal to it starts
            ' with it. So "ABC" does not match a cell holding "AB", nor does an empty cell.
            If userString.Length >= cellValue.Length Then
                If userString = cellValue Then
                    Match = True
                Else
                    Match = False
                End If
            Else
                ' This is reached only when the cell is longer than the search text, so
                ' Substring(0, userString.Length) stays in range.
                If cellValue.Substring(0, userString.Length) = userString Then
                    Match = True
                Else
                    Match = False
                End If
            End If
        End If
    End Function
   

#Region "Print Preview Events"
    ''' <summary>
    ''' Runs before the print preview opens. It styles a centered, bold, maroon page header from
    ''' m_ReportName and keeps summaries fixed at the bottom with a footer caption. It turns off row
    ''' filtering in the printout and sizes the preview dialog to this form, less 5 pixels each way.
    ''' </summary>
    Private Sub grdReport_InitializePrintPreview(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelablePrintPreviewEventArgs) Handles grdReport.InitializePrintPreview

        e.DefaultLogicalPageLayoutInfo.PageHeaderAppearance.FontData.SizeInPoints = 10
        e.DefaultLogicalPageLayoutInfo.PageHeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Center
        e.DefaultLogicalPageLayoutInfo.PageHeader = m_ReportName
        e.PrintLayout.Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.BottomFixed
        e.PrintLayout.Override.SummaryFooterCaptionVisible = Infragistics.Win.DefaultableBoolean.True
        e.PrintLayout.Bands(0).SummaryFooterCaption = "Evvevo Technologies"
        e.PrintLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False
        e.PrintLayout.Override.ColumnSizingArea = Infragistics.Win.UltraWinGrid.ColumnSizingArea.EntireColumn
        e.PrintLayout.Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.VisibleRows
        e.PrintPreviewSettings.DialogHeight = Me.Height - 5
        e.PrintPreviewSettings.DialogWidth = Me.Width - 5
        e.PrintPreviewSettings.Zoom = 1

        e.DefaultLogicalPageLayoutInfo.PageHeaderAppearance.ForeColor = Color.Maroon
        e.DefaultLogicalPageLayoutInfo.PageHeaderAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True

        e.DefaultLogicalPageLayoutInfo.PageHeaderHeight = 30
        e.DefaultLogicalPageLayoutInfo.PageHeaderAppearance.TextVAlign = Infragistics.Win.VAlign.Middle
        e.DefaultLogicalPageLayoutInfo.PageHeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Center

        e.PrintPreviewSettings.DialogCaption = "Print Preview  -  " & UCase(m_ReportName)
        ' All page margins are zero, so the grid can use the whole page.
        e.PrintDocument.DefaultPageSettings.Margins.Left = 0
        e.PrintDocument.DefaultPageSettings.Margins.Right = 0
        e.PrintDocument.DefaultPageSettings.Margins.Top = 0
        e.PrintDocument.DefaultPageSettings.Margins.Bottom = 0
        e.PrintLayout.RowConnectorColor = Color.White
        e.PrintLayout.Bands(0).Override.HeaderPlacement = Infragistics.Win.UltraWinGrid.HeaderPlacement.FixedOnTop
        e.PrintLayout.Bands(0).Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Default
        e.PrintLayout.Override.RowSelectorNumberStyle = Infragistics.Win.UltraWinGrid.RowSelectorNumberStyle.ListIndex
        e.PrintLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.Default

        ' Column widths are recalculated for the print layout after the auto-size mode is set to
        ' visible rows.
        e.PrintLayout.PerformAutoResizeColumns(False, Infragistics.Win.UltraWinGrid.PerformAutoSizeType.None)
        e.PrintLayout.Override.HeaderAppearance = Nothing
        ' Scales the printout so that its full width fits on one page, however many pages tall it
        ' runs.
        e.DefaultLogicalPageLayoutInfo.FitWidthToPages = 1

    End Sub
#End Region



#Region "Events"


    Private Sub grdReport_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdReport.KeyDown
        If e.KeyCode = Keys.Enter AndAlso Not grdReport.ActiveCell Is Nothing Then
            ' Pressing Enter on a cell passes that cell's displayed text to ReportNavigation.
            ReportNavigation(grdReport.ActiveCell.Text)
        End If
    End Sub

    ''' <summary>
    ''' On a right-click, finds the column header under the pointer, stores its column in iCol and
    ''' shows the context menu there. A click anywhere other than a header leaves without showing
    ''' the menu.
    ''' </summary>
    Private Sub grdReport_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grdReport.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim p As Point = New Point(e.X, e.Y)
            Dim ele As Infragistics.Win.UIElement = grdReport.DisplayLayout.UIElement.ElementFromPoint(p)
            If ele Is Nothing Then
                Exit Sub
            End If

            Dim header_ele As Infragistics.Win.UltraWinGrid.HeaderUIElement
            ' A click can land on a child element of the header, such as its text, so the search
            ' walks up to the enclosing header element.
            ele = ele.GetAncestor(GetType(Infragistics.Win.UltraWinGrid.HeaderUIElement))
            If ele Is Nothing Then
                Exit Sub
            End If
            If (ele.GetType Is GetType(Infragistics.Win.UltraWinGrid.HeaderUIElement)) = False Then
                Exit Sub
            Else
                header_ele = ele
            End If

            Dim ColHead As Infragistics.Win.UltraWinGrid.ColumnHeader = Nothing

            ' iCol is cleared first, so a failed lookup cannot leave the menu items acting on a
            ' column picked earlier.
            iCol = Nothing
            ColHead = header_ele.SelectableItem
            iCol = ColHead.Column
            If iCol Is Nothing Then Exit Sub
            ' Remove Sort is enabled only when this column is already in its band's sort list.
            mnuRemoveSort.Enabled = iCol.Band.SortedColumns.Contains(iCol)
            mnuContext.Show(grdReport, p)

        End If
    End Sub

    Private Sub mnuFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFind.Click
        If iCol Is Nothing Then Exit Sub
        ' The search form is created once and reused on later Find clicks, so its settings carry
        ' over between searches.
        If m_searchForm Is Nothing Then
            m_searchForm = New frmSearchInfo
        End If
        ' Passes the key of the right-clicked column to the search form.
        m_searchForm.ShowMe(Me, iCol.Key)
    End Sub


#End Region

#Region "Sorting,Hiding,Unhiding,Summary Rows"

    Private Sub SortAscendingToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSortAsc.Click
        ' The second argument of SortedColumns.Add is the descending flag, so False sorts
        ' ascending.
        grdReport.DisplayLayout.Bands(0).SortedColumns.Add(iCol, False)
    End Sub

    Private Sub SortDescendingToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSortDesc.Click
        grdReport.DisplayLayout.Bands(0).SortedColumns.Add(iCol, True)
    End Sub

    Private Sub RemoveSortToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRemoveSort.Click
        If Not (iCol Is Nothing) Then
            iCol.Band.SortedColumns.Remove(iCol)
        End If

    End Sub

    ''' <summary>
    ''' When checked, summaries appear only in the group-by row footers. When cleared, they return
    ''' to the fixed area at the bottom of the grid.
    ''' </summary>
    Private Sub ShowOnlyGroupTotalToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowOnlyGroupTotalToolStripMenuItem.Click
        If ShowOnlyGroupTotalToolStripMenuItem.Checked = True Then
            grdReport.DisplayLayout.Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.GroupByRowsFooter
        Else
            grdReport.DisplayLayout.Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.BottomFixed
        End If
    End Sub

#End Region


#Region "Functions"


    ''' <summary>
    ''' Builds a numeric format string with dec digits after the point, only the last of which is
    ''' forced. dec = 3 adds "##" in the loop and gives "##.##0", dec = 1 gives "##.0", and 0 gives
    ''' "0". A negative dec skips the loop and also gives "##.0".
    ''' </summary>
    Public Function DecimalPlaces(ByVal dec As Integer) As String
        Dim k As String = ""
        If dec = 0 Then
            DecimalPlaces = "0"
        Else
            For i As Integer = 1 To dec - 1
                k += "#"
            Next
            k = "##." & k & "0"
            DecimalPlaces = k
        End If
    End Function


    Private Sub chkondt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkondt.CheckedChanged
        ' A checked box means date only, so the pickers are switched to the format without time.
        SetDate(Not chkondt.Checked)
    End Sub
    ''' <summary>
    ''' Date-only mode narrows both pickers to 90 and uses a day/month/year format set to Today.
    ''' Otherwise they widen to 185, take the DspDtTimeFormt format and are set to Now, so that the
    ''' time part shows.
    ''' </summary>
    Private Sub SetDate(ByVal WithTime As Boolean)
        FromDTPicker.Format = DateTimePickerFormat.Custom
        ToDTPicker.Format = DateTimePickerFormat.Custom
        If WithTime = False Then
            ToDTPicker.Width = 90
            FromDTPicker.Width = 90
            FromDTPicker.CustomFormat = "dd/MM/yyyy"
            ToDTPicker.CustomFormat = "dd/MM/yyyy"
            FromDTPicker.Value = Today
            ToDTPicker.Value = Today
        Else
            ToDTPicker.Width = 185
            FromDTPicker.Width = 185
            FromDTPicker.CustomFormat = DspDtTimeFormt
            ToDTPicker.CustomFormat = DspDtTimeFormt
            FromDTPicker.Value = Now
            ToDTPicker.Value = Now
        End If
    End Sub
    Private Sub cmbCustom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbCustom.KeyDown
        If e.KeyCode = Keys.Enter Then FromDTPicker.Focus()
    End Sub
    ''' <summary>
    ''' Every choice resets both pickers to the DspDtFormt format and sets CmbMonth back to its
    ''' first entry before applying a preset range. Choices 9 to 12 change only those settings and
    ''' leave the dates as they were.
    ''' </summary>
    Private Sub cmbCustom_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCustom.SelectedIndexChanged
        FromDTPicker.Format = DateTimePickerFormat.Custom
        ToDTPicker.Format = DateTimePickerFormat.Custom
        FromDTPicker.CustomFormat = DspDtFormt
        ToDTPicker.CustomFormat = DspDtFormt
        CmbMonth.SelectedIndex = 0
        Select Case cmbCustom.SelectedIndex
            Case 0
                FromDTPicker.Value = DateSerial(Today.Year, Month(Today), Today.Day)
                ToDTPicker.Value = DateSerial(Year(Today), Month(Today), Today.Day)
            Case 1
                ' DateSerial rolls a day of 0 back to the last day of the previous month, so
                ' yesterday works on the first of a month.
                FromDTPicker.Value = (DateSerial(Year(Today), Month(Today), Today.Day - 1))
                ToDTPicker.Value = (DateSerial(Year(Today), Month(Today), Today.Day - 1))
            Case 2
                ' Weeks start on Monday, so Sunday is 7. On a Wednesday p is 3, so From is today minus 2
                ' (Monday) and To is today plus 4 (Sunday).
                Dim p = Weekday(Today, FirstDayOfWeek.Monday)
                FromDTPicker.Value = DateAdd(DateInterval.Day, (-(p - 1)), Today)
                ToDTPicker.Value = DateAdd("d", (7 - p), Today)
            Case 3
                ' With Sunday as day 1, From is the Sunday before last and To is the Saturday just
                ' gone. On a Wednesday p is 4, so the range runs from today minus 10 to today
                ' minus 4.
                Dim p = Weekday(Today, FirstDayOfWeek.Sunday)
                FromDTPicker.Value = DateAdd("d", (-(p + 6)), Today)
                ToDTPicker.Value = DateAdd("d", (-p), Today)
            Case 4
                FromDTPicker.Value = (DateSerial(Year(Today), Month(Today), 1))
                ToDTPicker.Value = (DateSerial(Year(Today), Month(Today), NDays(Month(Today), Year(Today))))
            Case 5
                ' In January, month 0 is handed to DateSerial, which rolls it back to December of
                ' the previous year.
                FromDTPicker.Value = (DateSerial(Today.Year, Today.Month - 1, 1))
                ToDTPicker.Value = (DateSerial(Today.Year, Today.Month - 1, NDays(Today.Month - 1, Today.Year)))
            Case 6 'Quarter One
                ' The year used depends on whether today is after March. For example, in February
                ' the range is 1 April to 30 September of the previous year.
                If Month(Today) > 3 Then
                    FromDTPicker.Value = (DateSerial(Year(Today), 4, 1))
                    ToDTPicker.Value = (DateSerial(Year(Today), 9, 30))
                Else
                    FromDTPicker.Value = (DateSerial(Today.Year - 1, 4, 1))
                    ToDTPicker.Value = (DateSerial(Today.Year - 1, 9, 30))
                End If
            Case 7 'Quarter Two
                If Month(Today) > 3 Then
                    FromDTPicker.Value = (DateSerial(Year(Today), 10, 1))
                    ' This range runs from 1 October into the following year and ends on 31 March.
                    ToDTPicker.Value = (DateSerial(Year(Today) + 1, 3, 31))
                Else
                    FromDTPicker.Value = (DateSerial(Year(Today) - 1, 10, 1))
                    ToDTPicker.Value = (DateSerial(Year(Today), 3, 31))
                End If
            Case 8 'Financial Year
                ' The year here runs from April to March. In February, From is 1 April of the
                ' previous year and To is 31 March of this year. In May, the range runs from 1
                ' April this year to 31 March next year.
                If Today.Month > 3 Then
                    FromDTPicker.Value = (DateSerial(Today.Year, 4, 1))
                    ToDTPicker.Value = (DateSerial(Today.Year + 1, 3, 31))
                Else
                    FromDTPicker.Value = (DateSerial(Today.Year - 1, 4, 1))
                    ToDTPicker.Value = (DateSerial(Today.Year, 3, 31))
                End If
            Case 9 'Custom

            Case 10 'All

            Case 11 'Month

            Case 12 'Year
        End Select
    End Sub
    Private Sub FromDTPicker_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FromDTPicker.KeyDown
        ' Enter moves focus from one picker to the next and then to the Apply button, so the range
        ' can be entered from the keyboard.
        If e.KeyCode = Keys.Enter Then ToDTPicker.Focus()
    End Sub
    Private Sub ToDTPicker_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ToDTPicker.KeyDown
        If e.KeyCode = Keys.Enter Then btnApply.Focus()
    End Sub
    Private Sub rbtnApply_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnApply.CheckedChanged
        ' Shows the date group only while the Apply option is selected.
        ' rbtnDontApply_CheckedChanged below sets the same visibility from the opposite button.
        If rbtnApply.Checked Then
            grpDate.Visible = True
        Else
            grpDate.Visible = False
        End If
    End Sub

    Private Sub rbtnDontApply_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnDontApply.CheckedChanged
        If rbtnDontApply.Checked Then
            grpDate.Visible = False
        Else
            grpDate.Visible = True
        End If
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Dispose()
        Me.Close()
    End Sub
    ''' <summary>
    ''' Loads every row from Reader into a new DataTable and binds it to the grid, which replaces
    ''' the grid's previous data source. Any exception is shown in a message box and the grid keeps
    ''' its old data.
    ''' </summary>
    Private Sub LoadDataSource(ByVal Reader As SqlDataReader)
        Try
            Using con As New SqlConnection
                Dim sd As DataTable = Reader.GetSchemaTable()
                Dim Cols(sd.Rows.Count - 1) As DataColumn
                Dim itms(Cols.Count - 1) As Object
                ' The RunInitializeLayout flag is cleared before the new data source is assigned.
                RunInitializeLayout = False

                Dim dt As New DataTable
                ' DataTable.Load reads the reader to its end, so the caller cannot read these rows
                ' from Reader again.
                dt.Load(Reader)
                grdReport.DataSource = dt
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region
End Class
