' Builds and styles a report grid from SQL data and per-report settings stored in the
' med_report_base and med_report_field tables. DesignQueries runs StrQry into dsRep and binds the
' first table's view to grdReport, and FetchingRecords appends further pages read through an ADODB
' recordset. When the grid lays out its columns, grdReport_InitializeLayout matches each column
' key against the field settings to apply formats, summaries, sorting, grouping, saved filters,
' links and optional percentage columns. Shared appearance defaults are set first by the small
' appearance helpers, so the per-column settings applied afterwards take precedence over them.
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Shared
Imports System.Data.OleDb
Imports System.Drawing
Imports Infragistics.Win.UltraWinCalcManager
Imports Infragistics.Win.CalcEngine
Imports Infragistics.Win
Imports ADODB
Imports Infragistics.Win.UltraWinGrid.ExcelExport
Partial Public Class frmSample
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs StrQry on a new connection and shows the result in grdReport. Constraints stay off
    ''' while the adapter fills the DataSet and are turned back on afterwards, so the loaded rows
    ''' are not checked against schema rules until the fill is done. Any failure, including a query
    ''' that returns no table so that Tables(0) fails, is shown in a message box. The Finally block
    ''' clears the adapter on both paths.
    ''' </summary>
    Private Sub DesignQueries(Optional ByVal FilterCond As String = "")
        Try
            Dim strAllfields As String = ""
            Dim strFields As String = ""
            Dim strTables As String = ""
            Dim strWhere As String = ""
            Dim strGroupByFields As String = ""
            Dim strOrderFields As String = ""

            Using Con1 As New SqlClient.SqlConnection(ConStr)
                Me.myPageSize = 50
                Con1.Open()
                txtQuery.Text = StrQry
                Cmd = New SqlClient.SqlCommand(StrQry, Con1)
                Cmd.CommandType = CommandType.Text
                ' CommandTimeout is in seconds, so 120000 allows a very long-running query before
                ' it times out.
                Cmd.CommandTimeout = 120000
                da = New SqlClient.SqlDataAdapter(Cmd)
                dsRep = New DataSet
                dsRep.EnforceConstraints = False
                da.Fill(dsRep)
                dvMain = dsRep.Tables(0).DefaultView()
                ' The grid is unbound first. An empty result leaves it unbound.
                grdReport.DataSource = Nothing
                If dvMain.Table.Rows.Count > 0 Then
                    grdReport.DataSource = dvMain
                End If
                ' The count still goes to the status bar when nothing is bound, so an empty result
                ' shows 0.
                Call SetStatusbar(dvMain.Table.Rows.Count)
                dsRep.EnforceConstraints = True
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            da = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Appends the next page of StrQry's rows to dtTable and rebinds the grid. Under On Error
    ''' Resume Next a failing statement is skipped and the following one runs, so a bad field value
    ''' leaves that cell unset and the loop continues.
    ''' </summary>
    Private Sub FetchingRecords()
        On Error Resume Next
        Dim col As DataColumn
        Dim iPageRow As Long
        Dim NR As DataRow
        Dim rs As New ADODB.Recordset
        Dim iCount As Integer
        Dim enumeratorColumn As System.Collections.IEnumerator

        'Modify the DataTable columns.
        enumeratorColumn = dtTable.Columns.GetEnumerator
        While enumeratorColumn.MoveNext
            col = CType(enumeratorColumn.Current, DataColumn)
            If col.DataType Is GetType(System.String) Then col.MaxLength = 8000
            col.AllowDBNull = True
        End While
        If TypeOf enumeratorColumn Is IDisposable Then
            TryCast(enumeratorColumn, IDisposable).Dispose()
        End If

        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open(StrQry, Con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdText)
        ' The start index moves forward one page before positioning. For example, with a page size
        ' of 50 and a start of 0, the index becomes 50, AbsolutePosition is set to 50, and the
        ' loop then copies up to 50 records from that position.
        m_myStartingIndex += m_myPageSize
        rs.PageSize = m_myPageSize
        rs.AbsolutePosition = m_myStartingIndex
        iPageRow = 1
        Application.DoEvents()
        ' This reads one page of rows, or fewer when EOF comes first.
        Do Until rs.EOF Or iPageRow > m_myPageSize
            NR = dtTable.Rows.Add()
            For iCount = 0 To rs.Fields.Count - 1
                ' Fields are copied by ordinal, so the recordset's column order must match
                ' dtTable's column order.
                NR.Item(iCount) = rs.Fields.Item(iCount).Value
            Next
            rs.MoveNext()
            iPageRow = iPageRow + 1
        Loop

        grdReport.DataBind()
        RunInitializeLayout = False
        ' The total counts every row in dtTable, which includes all pages loaded so far and not
        ' just the current one.
        stsbarRecords.Text = "Total Records : " & dtTable.Rows.Count

    End Sub

    ''' <summary>
    ''' Returns its input unchanged. Filter text from the grid is therefore used exactly as the
    ''' filter condition's ToString produces it.
    ''' </summary>
    Private Function PerformTranslation(ByVal InfraCondition As String) As String
        PerformTranslation = InfraCondition
    End Function


    ''' <summary>
    ''' Walks every column filter and each of its conditions and joins their text with " AND ". For
    ''' example, two conditions A and B give "A AND B ". Errors are ignored.
    ''' </summary>
    Private Sub grdReport_AfterRowFilterChanged(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterRowFilterChangedEventArgs) Handles grdReport.AfterRowFilterChanged
        Dim strCriteria As String = ""
        Try
            Dim colFilter As ColumnFilter
            Dim fc As FilterCondition
            For Each colFilter In grdReport.Rows.ColumnFilters
                For Each fc In colFilter.FilterConditions
                    If strCriteria <> "" Then
                        strCriteria += " AND " & Me.PerformTranslation(fc.ToString) & " "
                    Else
                        strCriteria = Me.PerformTranslation(fc.ToString()) & " "
                    End If
                Next
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Opens the column chooser at the mouse position with a fixed 160x250 size. Columns are listed
    ''' in the grid's own order, and the chooser uses its own light-yellow look instead of copying
    ''' the grid's appearance.
    ''' </summary>
    Private Sub grdReport_BeforeColumnChooserDisplayed(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeColumnChooserDisplayedEventArgs) Handles grdReport.BeforeColumnChooserDisplayed
        Dim columnChooserDialog1 As Infragistics.Win.UltraWinGrid.ColumnChooserDialog = e.Dialog
        Dim columnChooserControl1 As Infragistics.Win.UltraWinGrid.UltraGridColumnChooser = columnChooserDialog1.ColumnChooserControl
        columnChooserDialog1.DesktopLocation = Control.MousePosition
        columnChooserDialog1.Size = New Size(160, 250)
        columnChooserDialog1.ColumnChooserControl.ColumnDisplayOrder = Infragistics.Win.UltraWinGrid.ColumnDisplayOrder.SameAsGrid
        columnChooserControl1.SyncLookWithSourceGrid = False
        columnChooserControl1.DisplayLayout.Appearance.BackColor = Color.LightYellow
    End Sub

    ''' <summary>
    ''' Loads the report-level flags for ReportID from med_report_base into the form's properties.
    ''' ReportID is placed directly into the SQL text, so it must be numeric. When no row matches,
    ''' the properties keep the values they already had. When several rows match, the last row read
    ''' wins.
    ''' </summary>
    Private Sub LoadBaseProperties()
        Try
            Dim strSql As String = ""
            Using Cn
                Cn = New SqlClient.SqlConnection()
                Cn.ConnectionString = ConStr : Cn.Open() : rCmd = New SqlClient.SqlCommand : rCmd.CommandType = CommandType.Text : rCmd.Connection = Cn
                strSql = "Select mrb_id"
                strSql = strSql & ",mrb_lookin"
                ' The isnull defaults make each property read get 0 or an empty string instead of
                ' DBNull. mrb_lookin has no default, so a null there makes the CBool conversion
                ' fail and the error goes to the message box.
                strSql = strSql & ",isnull(Mrb_Hide_Sno,0) Mrb_Hide_Sno"
                strSql = strSql & ",isnull(mrb_date_filter,'') mrb_date_filter"
                strSql = strSql & ",isnull(Mrb_time_filter,0) Mrb_time_filter"
                strSql = strSql & ",isnull(Mrb_Report_FullScreenRpt,0) Mrb_Report_FullScreenRpt"
                strSql = strSql & ",isnull(mrb_date_Replace,0) mrb_date_Replace"
                strSql = strSql & ",isnull(Mrb_gridline,0) Mrb_gridline"
                strSql = strSql & ",isnull(Mrb_gridlinefix,0) Mrb_gridlinefix"
                strSql = strSql & ",isnull(mrb_name,'') mrb_name"
                strSql = strSql & ",isnull(mrf_category_id,0) mrf_category_id"
                strSql = strSql & ",isnull(mrb_date_ason,0) mrb_date_ason"
                strSql = strSql & ",isnull(Mrb_numeric_enable,0) Mrb_numeric_enable"
                strSql = strSql & ",isnull(mrb_Asc_desc,0) mrb_Asc_desc"
                strSql = strSql & ",isnull(mrb_Prnt_GrdWdth,0) mrb_Prnt_GrdWdth"
                strSql = strSql & ",Case mrb_form_color when null then null when '' then null else mrb_form_color end mrb_form_color"
                strSql = strSql & ",mrb_gridfore_color mrb_gridfore_color"
                strSql = strSql & ",mrb_gridback_color mrb_gridback_color"
                strSql = strSql & ",mrb_gridFixfore_color mrb_gridFixfore_color"
                strSql = strSql & ",mrb_gridFixback_color mrb_gridFixback_color"
                strSql = strSql & ",mrb_gridselfore_color mrb_gridselfore_color"
                strSql = strSql & ",mrb_gridselback_color mrb_gridselback_color"
                strSql = strSql & ",mrb_alternate1_color mrb_alternate1_color"
                strSql = strSql & ",mrb_alternate2_color mrb_alternate2_color"
                strSql = strSql & ",Mrb_GridColor Mrb_GridColor"
                strSql = strSql & ",Mrb_GrpHead_Color Mrb_GrpHead_Color"
                strSql = strSql & ",Mrb_GrpTotal_Color Mrb_GrpTotal_Color"
                strSql = strSql & ",Mrb_GrpHeadSelBack_Color Mrb_GrpHeadSelBack_Color"
                strSql = strSql & ",Mrb_GrpTotalSelBack_Color Mrb_GrpTotalSelBack_Color"
                rCmd.CommandText = strSql & " from med_report_base where mrb_id = " & ReportID & ""
                rDr = rCmd.ExecuteReader
                If rDr.HasRows Then
                    While rDr.Read
                        LookIn = CBool(rDr("mrb_lookin"))
                        HideSlno = rDr("Mrb_Hide_Sno")
                        DateFilter = rDr("mrb_date_filter")
                        TimeFilter = rDr("Mrb_time_filter")
                        FullScreen = rDr("Mrb_Report_FullScreenRpt")
                        DateReplac = rDr("mrb_date_Replace")
                        GridLine = rDr("Mrb_gridline")
                        FixGridLine = rDr("Mrb_gridlinefix")
                        ReportName = rDr("mrb_name")
                        CategoryFieldFlag = rDr("mrf_category_id")
                        DateAsOn = rDr("mrb_date_ason")
                        NumericEnabled = rDr("Mrb_numeric_enable")
                        IsAscendingOrder = rDr("mrb_Asc_desc")
                        PrintGridWidth = rDr("mrb_Prnt_GrdWdth")
                    End While
                End If
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Any cell click starts drill-down. SetLink only changes how link columns look; it does not
    ''' limit which cells respond to a click.
    ''' </summary>
    Private Sub grdReport_ClickCell(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.ClickCellEventArgs) Handles grdReport.ClickCell
        DrillDownQry()
    End Sub

    Private Sub grdReport_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles grdReport.DragDrop
    End Sub

    ''' <summary>
    ''' Applies the saved field settings for ReportID to each grid column. It returns at once when
    ''' m_RunInitializeLayout is True. A fresh calc manager is attached on each run so that the
    ''' contribution-percentage formulas added below can be evaluated. Existing column filters are
    ''' cleared first so that only the saved filters are applied again.
    ''' </summary>
    Private Sub grdReport_InitializeLayout(ByVal sender As System.Object, ByVal e As InitializeLayoutEventArgs) Handles grdReport.InitializeLayout
        Try
            If m_RunInitializeLayout = True Then Exit Sub
            Dim strFieldQry As String = ""
            Dim objCol As UltraGridColumn, Count As Long, strFilterCriteria As String = ""
            Dim cfcCols As ColumnFiltersCollection = grdReport.DisplayLayout.Bands(0).ColumnFilters
            Dim calcManager As New Infragistics.Win.UltraWinCalcManager.UltraCalcManager
            grdReport.DisplayLayout.Grid.CalcManager = calcManager
            cfcCols.ClearAllFilters()
            FormNewLoading = True
            m_DenomExists = False
            Using Con1 As New SqlClient.SqlConnection(ConStr)
                Con1.Open()
                strFieldQry = ""
                strFieldQry = "SELECT upper(mrf_column) mrf_column"
                ' The title gets a unit suffix taken from mrf_num_deno. For example, a title of
                ' "Sales" with mrf_num_deno of 1000 becomes "SALES in Ths". Grid column keys are
                ' matched against this finished title, not against mrf_column.
                strFieldQry = strFieldQry & ",case when mrf_title_default is null then upper(mrf_title) when mrf_title_default = '' then upper(mrf_title) else upper(mrf_title_default) end + Case mrf_num_deno when 10 then ' in Ts' when 100 then ' in Hs' when 1000 then ' in Ths' when 10000 then ' in TTs' when 100000 then ' in Ls' when 10000000 then ' in Cr' else '' end mrf_title"
                strFieldQry = strFieldQry & ",isnull(mrf_Hide,0) mrf_Hide"
                strFieldQry = strFieldQry & ",Case mrf_num_deno When  null then 1 when 0 then 1 else mrf_num_deno end mrf_num_deno"
                strFieldQry = strFieldQry & ",mrf_type"
                strFieldQry = strFieldQry & ",mrf_total"
                strFieldQry = strFieldQry & ",mrf_group"
                strFieldQry = strFieldQry & ",isnull(mrf_numeric_Field,0) mrf_numeric_Field"
                strFieldQry = strFieldQry & ",mrf_count"
                strFieldQry = strFieldQry & ",isnull(mrf_link,'') mrf_link"
                strFieldQry = strFieldQry & ",isnull(mrf_orderby,0) mrf_orderby"
                strFieldQry = strFieldQry & ",mrf_width"
                strFieldQry = strFieldQry & ",isnull(mrf_average,0) mrf_average"
                strFieldQry = strFieldQry & ",isnull(Mrf_Date_Format,'') Mrf_Date_Format"
                strFieldQry = strFieldQry & ",isnull(mrf_grouptotalall,0) mrf_grouptotalall"
                strFieldQry = strFieldQry & ",mrf_title Orig_mrf_title"
                strFieldQry = strFieldQry & ",isnull(mrf_cont_perc,0) mrf_cont_perc"
                strFieldQry = strFieldQry & ",isnull(mrf_grptot_not,0) mrf_grptot_not"
                strFieldQry = strFieldQry & ",isnull(mrf_position,1) mrf_position"
                ' Only fields that are selected, not removed and not marked as filters are loaded,
                ' in mrf_position order. ReportID is placed directly into the SQL text.
                da = New SqlClient.SqlDataAdapter(strFieldQry & " from med_report_field where mrf_report_id = " & ReportID & " and isnull(mrf_selected_field,0) = 1 and isnull(mrf_Column_removed,0) = 0 and isnull(mrf_filter,0) = 0 Order by mrf_position", Con1)
                ds = New DataSet
                Count = da.Fill(ds)
                dv = ds.Tables(0).DefaultView()
                ' The shared appearance defaults are set before the column loop. Per-column
                ' settings made in the loop, such as enabling row filtering or changing the
                ' summary area, then override these defaults.
                Call HeaderAppearances()
                Call Cell_Row_Appearances()
                ShowSerialNo(Not m_HideSlno)
                Call SummaryAppearances()
                Call GroupByAppearances()
                dv.RowStateFilter = DataViewRowState.OriginalRows
                strFilterCriteria = ""
                Dim enumeratorColumn As Infragistics.Win.UltraWinGrid.ColumnEnumerator = e.Layout.Bands(0).Columns.GetEnumerator
                While enumeratorColumn.MoveNext
                    objCol = enumeratorColumn.Current
                    With objCol
                        ' Columns added by this handler for contribution percentages have keys
                        ' ending in "_Cont %". They skip all field matching and go straight to the
                        ' end of the loop body.
                        If objCol.Key Like "*_Cont %*" Then GoTo Appr
                        .CellActivation = Activation.NoEdit
                        dv.RowStateFilter = DataViewRowState.OriginalRows
                        ' Single quotes in the key are doubled so the DataView filter expression
                        ' stays valid. When no settings row matches a column, that column keeps
                        ' the grid defaults and stays read-only.
                        dv.RowFilter = "mrf_title = '" & Replace(.Key, "'", "''") & "'"
                        If dv.Count > 0 Then
                            dv.Sort = "mrf_column"
                            strFilterCriteria = ""
                            ' A saved filter is expected as an operator number and a value
                            ' separated by "@$^*". For example, "5@$^*ab%c" gives Sp(0) = "5",
                            ' which is cast to the comparison operator, and Sp(1) = "ab%c", which
                            ' becomes the value "abc" after the percent signs are removed. Date
                            ' columns never get a saved filter, and text without the separator
                            ' makes Sp(1) fail.
                            strFilterCriteria = GetFieldFilterData(Replace(dv(0)("mrf_column").ToString, "'", "''"))
                            If strFilterCriteria <> "" And dv(0)("mrf_type").ToString <> "D" Then
                                grdReport.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                                grdReport.DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.HeaderIcons
                                grdReport.DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.HideFilteredOutRows
                                strFilterCriteria = Replace(strFilterCriteria, "'", "")
                                Sp = Split(strFilterCriteria, "@$^*")
                                grdReport.Rows.ColumnFilters(.Key).FilterConditions.Add(CInt(Sp(0)), Replace(Sp(1), "%", ""))
                            End If
                            .Header.Tag = dv(0)("mrf_column").ToString
                            .Tag = dv(0)("Orig_mrf_title").ToString
                            ' The visible position comes from mrf_position, which matches the
                            ' order the settings rows were loaded in.
                            .Header.VisiblePosition = dv(0)("mrf_position").ToString
                            If dv.RowStateFilter = DataViewRowState.None Then Exit Sub
                            With grdReport.DisplayLayout.Bands(0)
                                If dv(0)("mrf_type").ToString = "D" Then
                                    objCol.Format = "dd/MM/yyyy"
                                    If dv(0)("Mrf_Date_Format").ToString <> "" Then
                                        objCol.Format = dv(0)("Mrf_Date_Format").ToString
                                    End If
                                ElseIf dv(0)("mrf_type").ToString = "N" Then
                                    objCol.CellAppearance.TextHAlign = HAlign.Right
                                    If Convert.ToDecimal(dv(0)("mrf_numeric_Field")) <> 0 Then objCol.Format = DecimalPlaces(Convert.ToInt32(Convert.ToDecimal(dv(0)("mrf_numeric_Field"))))
                                End If
                                ' Text flags are converted to Boolean, so "1" or "True" counts as
                                ' set and "0" or "False" does not. A null value becomes an empty
                                ' string, which fails the conversion and ends the whole loop in
                                ' the Catch.
                                If dv(0)("mrf_total").ToString Then
                                    ' Summary keys include the column index, such as "Summary_3",
                                    ' "Avg_3" and "Cnt_3", so each column gets its own keys. Each
                                    ' display format reuses the column's own format.
                                    .Summaries.Add("Summary_" & objCol.Index, Infragistics.Win.UltraWinGrid.SummaryType.Sum, .Columns(objCol.Key), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn)
                                    .Summaries.Item("Summary_" & objCol.Index).DisplayFormat = "{0:" & objCol.Format & "}"
                                    If dv(0)("mrf_grouptotalall") Then
                                        ' With mrf_grouptotalall set, the sum is shown both in the
                                        ' group-by footers and at the bottom of the grid, instead
                                        ' of only in the group footers set by SummaryAppearances.
                                        .Summaries("Summary_" & objCol.Index).SummaryDisplayArea = SummaryDisplayAreas.GroupByRowsFooter Or SummaryDisplayAreas.Bottom
                                    End If
                                End If
                                If dv(0)("mrf_average").ToString Then
                                    .Summaries.Add("Avg_" & objCol.Index, Infragistics.Win.UltraWinGrid.SummaryType.Average, .Columns(objCol.Key), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn)
                                    .Summaries.Item("Avg_" & objCol.Index).DisplayFormat = "Avg : {0:" & objCol.Format & "}"
                                End If
                                If dv(0)("mrf_count").ToString Then
                                    .Summaries.Add("Cnt_" & objCol.Index, Infragistics.Win.UltraWinGrid.SummaryType.Count, .Columns(objCol.Key), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn)
                                    .Summaries.Item("Cnt_" & objCol.Index).DisplayFormat = "Cnt : {0:" & objCol.Format & "}"
                                End If
                                ' The second argument of SortedColumns.Add is the descending flag,
                                ' so a positive mrf_Orderby sorts this column in descending order.
                                If CLng(dv(0)("mrf_Orderby")) > 0 Then Me.grdReport.DisplayLayout.Bands(0).SortedColumns.Add(objCol, True)


                                If dv(0)("mrf_Group").ToString Then
                                    ' Adds the column ascending, and the third argument makes it a
                                    ' group-by column. mrf_grptot_not = 1 then moves all summaries
                                    ' to the bottom of the grid, overriding the group-footer
                                    ' default.
                                    .SortedColumns.Add(objCol, False, True)
                                    If dv(0)("mrf_grptot_not") = 1 Then grdReport.DisplayLayout.Override.SummaryDisplayArea = SummaryDisplayAreas.Bottom
                                Else
                                    ' Runs for each column that is not grouped, so the menu ends
                                    ' up checked whenever at least one matched column is not
                                    ' grouped.
                                    mnuGroupby.Checked = True
                                End If
                            End With
                            If dv(0)("mrf_link").ToString <> "" Then
                                Call SetLink(objCol, dv(0)("mrf_link").ToString)
                            End If

                            If dv(0)("mrf_Hide").ToString Then objCol.Hidden = True

                            ' The stored width is scaled by 7, so 20 becomes 140. A negative value
                            ' leaves the grid's default width.
                            If CLng(dv(0)("mrf_width")) >= 0 Then objCol.Width = CLng(dv(0)("mrf_width")) * 7

                            If dv(0)("mrf_cont_perc") = 1 Then
                                ' Adds a read-only Double column whose formula gives each row's
                                ' share of the column total. For example, a value of 25 out of a
                                ' total of 200 shows 12.5. This column uses the source column's
                                ' format and cannot be chosen, grouped or summarised.
                                iCol = grdReport.DisplayLayout.Bands(0).Columns.Add(objCol.Key & "_Cont %")
                                iCol.ExcludeFromColumnChooser = ExcludeFromColumnChooser.True
                                iCol.AllowGroupBy = DefaultableBoolean.False
                                iCol.AllowRowSummaries = AllowRowSummaries.False
                                iCol.CellActivation = Activation.NoEdit
                                iCol.DataType = GetType(Double)
                                iCol.Formula = "([" & objCol.Key & "]/SUM([" & objCol.Key & "(*)]))*100"
                                iCol.Format = objCol.Format
                            End If
                        End If
Appr:
                    End With
                End While
                ' FormNewLoading is cleared only when the loop finishes normally. An error or the
                ' early Exit Sub leaves it True.
                If m_FullScreen Then fn_EnableFullScreen(m_FullScreen)
                Me.FormNewLoading = False
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Styles a column as a link with blue underlined text and a hand cursor. An empty tag leaves
    ''' the column unchanged.
    ''' </summary>
    Private Sub SetLink(ByVal mCol As UltraGridColumn, ByVal mTag As String)
        Try
            With mCol
                If mTag = "" Then Exit Sub
                .CellAppearance.ForeColor = Color.Blue
                .CellAppearance.FontData.Underline = Infragistics.Win.DefaultableBoolean.True
                .CellAppearance.Cursor = Cursors.Hand
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the default cell and row appearance. Filtering is off by default, and InitializeLayout
    ''' turns it on, with filtered-out rows hidden, only for reports that have a saved filter.
    ''' </summary>
    Private Sub Cell_Row_Appearances()
        With grdReport.DisplayLayout.Override
            .GroupByRowInitialExpansionState = GroupByRowInitialExpansionState.Expanded
            .CellAppearance.BorderAlpha = Alpha.UseAlphaLevel
            .CellAppearance.BorderColor = Color.White
            .CellAppearance.BorderColor2 = Color.White
            .RowAppearance.BorderColor = Color.White
            .RowAppearance.BorderColor2 = Color.White

            .ActiveRowAppearance.BackColor = Color.LightGreen
            .ActiveCellAppearance.BackColor = Color.LightPink

            .AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False
            ' In this default mode a filter only changes how matching cells look; it does not hide
            ' rows.
            .RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.AppearancesOnly
            .FilteredInCellAppearance.BackColor = Color.Lavender
            .FilteredInCellAppearance.ForeColor = Color.Blue
        End With
    End Sub

    ''' <summary>
    ''' Sets bold, centred headers drawn in the Vista style.
    ''' </summary>
    Private Sub HeaderAppearances()
        With grdReport.DisplayLayout.Override
            .HeaderAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
            .HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Center
            .HeaderAppearance.TextVAlign = Infragistics.Win.VAlign.Middle
            .HeaderStyle = Infragistics.Win.HeaderStyle.WindowsVista
        End With
    End Sub

    ''' <summary>
    ''' Removes the spacing around group-by rows and gives them white borders, matching the cell and
    ''' row borders.
    ''' </summary>
    Private Sub GroupByAppearances()
        With grdReport.DisplayLayout.Override
            .GroupByRowSpacingAfter = 0
            .GroupByRowSpacingBefore = 0
            .GroupByRowAppearance.BorderColor = Color.White
            .GroupByRowAppearance.BorderColor2 = Color.White
        End With
    End Sub

    ''' <summary>
    ''' Sets the default summary look. Summaries appear in the group-by row footers unless a column
    ''' setting in InitializeLayout changes this. Users cannot add their own row summaries.
    ''' </summary>
    Private Sub SummaryAppearances()
        With grdReport.DisplayLayout.Override
            .AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.False
            .SummaryFooterAppearance.BackColor = Color.LightBlue
            .SummaryValueAppearance.BackColor = Color.LightBlue
            .SummaryValueAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
            .SummaryValueAppearance.TextHAlign = HAlign.Right
            .GroupBySummaryValueAppearance.BackColor = Color.Maroon
            .GroupBySummaryValueAppearance.TextHAlign = HAlign.Right
            .SummaryFooterCaptionVisible = DefaultableBoolean.True
            .SummaryDisplayArea = SummaryDisplayAreas.GroupByRowsFooter
            .GroupByColumnHeaderAppearance.StyleLibraryName = CStr(4)
        End With
    End Sub

End Class
