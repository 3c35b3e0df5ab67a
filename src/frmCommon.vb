Imports System.Data.SqlClient
Public Class frmCommon
    Enum PropertyType
        ColumnRemove = 1
        PrintHide = 2
        Formatter = 3
        SetAverage = 4
        ShowDenomination = 5
        ShowTotal = 6
        ShowGroupTotal = 7
        ChangeFieldsCaption = 8
        HideGroupTotal = 9
        LovCustomizer = 10
        ContributionPercentage = 11
    End Enum
    Private ColChooserScreen As PropertyType
    Private iRow As Infragistics.Win.UltraWinGrid.UltraGridRow
    Private iCol As Infragistics.Win.UltraWinGrid.UltraGridColumn
    ''' <summary>
    ''' Set through MyParent and read by every step that updates the report grid after Apply.
    ''' Because the property takes Object, assigning anything that is not a frmSample fails the
    ''' implicit cast here.
    ''' </summary>
    Private my_Parent As ReportViewer.frmSample, my_RptId As Long
    ''' <summary>
    ''' Picks which of the eleven screens the form builds when it loads, so it must be set before
    ''' the form is shown. The value 0 is not an enum member and means no screen is chosen:
    ''' ShowColumnChooserScreen exits at once, and the form resets to 0 after Apply or when no rows
    ''' are found.
    ''' </summary>
    Public Property MyColChooserScreen() As PropertyType
        Get
            Return ColChooserScreen
        End Get
        Set(ByVal Value As PropertyType)
            ColChooserScreen = Value
        End Set
    End Property
    Public Property MyParent() As Object
        Get
            Return my_Parent
        End Get
        Set(ByVal Value As Object)
            my_Parent = Value
        End Set
    End Property
    ''' <summary>
    ''' The report id used in every SELECT. The value is converted with CLng, so "42" is stored as
    ''' 42, while text that is not numeric throws at assignment time.
    ''' </summary>
    Public Property Com_ReportId() As Object
        Get
            Return my_RptId
        End Get
        Set(ByVal value As Object)
            my_RptId = CLng(value)
        End Set
    End Property
    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal; "Qty's" becomes
    ''' "Qty''s". Every mrf_title and text value written by Apply passes through here.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function
    ''' <summary>
    ''' Runs from Load. It chooses the window title and the med_report_field query for the current
    ''' screen, then binds the rows to grdRemove. Each query returns the hidden key columns
    ''' mrf_title, mrf_report_id and mrf_column, plus the visible columns whose names
    ''' InitializeLayout and Apply switch on.
    ''' </summary>
    Private Sub ShowColumnChooserScreen()
        Try
            Dim sqlQry As String = ""
            ' With no screen chosen there is nothing to query, and the form opens empty.
            If ColChooserScreen = 0 Then Exit Sub
            With Me
                grdRemove.Top = 3
                Select Case ColChooserScreen
                    Case PropertyType.ColumnRemove
                        .Text = "Remove Fields"
                        sqlQry = "Select mrf_title, mrf_report_id,mrf_column,isnull(mrf_column_removed,0) Remove ,mrf_title_default Fields from med_report_field where mrf_report_id = " & Val(my_RptId) & ""
                    Case PropertyType.PrintHide
                        .Text = "Printing Fields"
                        sqlQry = "Select mrf_title,mrf_report_id,mrf_column,isnull(mrf_print_hide,0) Hide ,mrf_title_default Fields from med_report_field where mrf_report_id = " & Val(my_RptId) & ""
                    Case PropertyType.Formatter
                        .Text = "Formatter Options"
                        sqlQry = "Select mrf_title,mrf_report_id,mrf_column,mrf_type,mrf_title_default Fields,isnull(mrf_numeric_field,'2')mrf_numeric_field,isnull(mrf_date_format,'') mrf_date_format,'' Formats from med_report_field where mrf_report_id = " & Val(my_RptId) & " and isnull(mrf_hide,0) = 0 and isnull(mrf_filter,0) = 0  and mrf_type in ('N','D')"
                    Case PropertyType.SetAverage
                        .Text = "Average Columns"
                        sqlQry = "Select mrf_title,mrf_report_id,mrf_column,isnull(mrf_average,0) 'Need Avg',mrf_title_default Fields from med_report_field where mrf_report_id = " & Val(my_RptId) & " and isnull(mrf_hide,0) = 0 and isnull(mrf_filter,0) = 0 and mrf_type in ('N')"
                    Case PropertyType.ShowDenomination
                        .Text = "Denominations"
                        ' The CASE turns the stored divisor back into the label the Denoms
                        ' dropdown uses; 0 and 1 both show as ONEs. A value outside the listed
                        ' ones yields NULL, so the cell is blank.
                        sqlQry = "Select mrf_title,mrf_report_id,mrf_column,mrf_title_default Fields,Case isnull(mrf_num_deno,1) when 0 then 'ONEs' when 1 then 'ONEs' when 10 then 'TENs' when 1000 then 'THOUSANDs' when 10000 then 'TEN THOUSANDs' when 100000 then 'LAKHs' when 10000000 then 'CROREs' end Denoms from med_report_field where mrf_report_id = " & Val(my_RptId) & " and isnull(mrf_hide,0) = 0 and isnull(mrf_filter,0) = 0  and mrf_type in ('N')"
                    Case PropertyType.ShowTotal
                        .Text = "Show Total"
                        sqlQry = "Select mrf_title,mrf_report_id,mrf_column,isnull(mrf_total,0) Total,mrf_title_default Fields from med_report_field where mrf_report_id = " & Val(my_RptId) & " and isnull(mrf_hide,0) = 0 and isnull(mrf_filter,0) = 0  and mrf_type in ('N')"
                    Case PropertyType.ShowGroupTotal
                        .Text = "Show Group Total"
                        sqlQry = "Select mrf_title,mrf_report_id,mrf_column,isnull(mrf_grouptotalall,0) 'Group Total',mrf_title_default Fields from med_report_field where mrf_report_id = " & Val(my_RptId) & " and isnull(mrf_hide,0) = 0 and isnull(mrf_filter,0) = 0  and mrf_type in ('N')"
                    Case PropertyType.ChangeFieldsCaption
                        .Text = "Change Fields Caption"
                        ' Change Caption starts from the current caption, falling back to
                        ' mrf_title when no caption is stored.
                        sqlQry = "Select mrf_title,mrf_report_id,mrf_column,mrf_title_default Fields,isnull(mrf_title_default,mrf_title) 'Change Caption' from med_report_field where mrf_report_id = " & Val(my_RptId) & " and isnull(mrf_hide,0) = 0 and isnull(mrf_filter,0) = 0"
                    Case PropertyType.HideGroupTotal
                        .Text = "Hide Group Total"
                        sqlQry = "Select mrf_title,mrf_report_id,mrf_column,isnull(mrf_grptot_not,0) Hide ,mrf_title_default Fields from med_report_field where mrf_report_id = " & Val(my_RptId) & " and isnull(mrf_hide,0) = 0 and isnull(mrf_filter,0) = 0  and isnull(mrf_group,0) = 1"
                    Case PropertyType.LovCustomizer
                        .Text = "LOV Customizers"
                        sqlQry = "Select mrf_title,mrf_report_id,mrf_column,isnull(mrf_load_currentlov,1) 'Load Lov',mrf_title_default Fields from med_report_field where mrf_report_id = " & Val(my_RptId) & " and isnull(mrf_hide,0) = 0 and isnull(mrf_fldNames,'') <>'' and isnull(mrf_tabName,'') <> '' and isnull(mrf_KeyField,'') <>'' "
                    Case PropertyType.ContributionPercentage
                        .Text = "Contribution Percentage"
                        sqlQry = "Select mrf_title,mrf_report_id,mrf_column,isnull(mrf_cont_perc,0) 'Contribution',mrf_title_default Fields from med_report_field where mrf_report_id = " & Val(my_RptId) & " and isnull(mrf_hide,0) = 0 and isnull(mrf_filter,0) = 0  and mrf_type in ('N') "
                End Select
            End With
            ' Fields carries the denomination suffix, as the report grid's column keys do.
            If ColChooserScreen <> PropertyType.ShowDenomination And ColChooserScreen <> PropertyType.ChangeFieldsCaption Then sqlQry = Replace(sqlQry, "mrf_title_default Fields", "mrf_title_default + Case mrf_num_deno when 10 then ' in Ts' when 100 then ' in Hs' when 1000 then ' in Ths' when 10000 then ' in TTs' when 100000 then ' in Ls' when 10000000 then ' in Cr' else '' end Fields")
            ' An enum value that matches no Case leaves the query empty, so nothing is loaded.
            If sqlQry = "" Then Exit Sub
            ' The Using block disposes the connection when the block ends. Fill opens and closes
            ' the connection by itself, so Open is never called.
            Using Cn
                Cn = New SqlConnection
                Cn.ConnectionString = ConStr
                rDa = New SqlDataAdapter(sqlQry, Cn)
                rDs = New DataSet
                rDa.Fill(rDs)
                If rDs.Tables(0).Rows.Count > 0 Then
                    grdRemove.DataSource = rDs
                    ' Starts the user on the first row, in the one editable column the screen has:
                    ' Formats first, then Denoms, then Change Caption, and otherwise the first
                    ' cell of the row.
                    grdRemove.ActiveRow = grdRemove.GetRow(Infragistics.Win.UltraWinGrid.ChildRow.First)
                    If grdRemove.DisplayLayout.Bands(0).Columns.Exists("Formats") Then
                        grdRemove.ActiveCell = grdRemove.ActiveRow.Cells.Item("Formats")
                    ElseIf grdRemove.DisplayLayout.Bands(0).Columns.Exists("Denoms") Then
                        grdRemove.ActiveCell = grdRemove.ActiveRow.Cells.Item("Denoms")
                    ElseIf grdRemove.DisplayLayout.Bands(0).Columns.Exists("Change Caption") Then
                        grdRemove.ActiveCell = grdRemove.ActiveRow.Cells.Item("Change Caption")
                    Else
                        grdRemove.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.FirstCellInRow)
                    End If
                Else
                    ' An empty result is reported with the screen title, for example "No fields to
                    ' Show Total". Resetting the screen to 0 stops later handlers from acting on
                    ' an empty grid.
                    MsgBox("No fields to " & Me.Text, MsgBoxStyle.Information)
                    Me.ColChooserScreen = 0
                End If
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            rDa = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Builds the dropdown lists lazily, the first time a Formats or Denoms cell is about to be
    ''' activated. The Exists checks ensure each named value list is created only once per grid
    ''' layout.
    ''' </summary>
    Private Sub grdRemove_BeforeCellActivate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs) Handles grdRemove.BeforeCellActivate
        Try
            If e.Cell.Column.Key = "Formats" Then
                ' Date fields get a fixed list of .NET date patterns, with data values 0 to 5.
                ' Apply and FieldFormats read the cell through Text, which is the pattern that is
                ' shown.
                If e.Cell.Row.Cells("mrf_type").Text = "D" Then
                    With grdRemove.DisplayLayout.ValueLists
                        If Not grdRemove.DisplayLayout.ValueLists.Exists("dateformatlists") Then
                            With .Add("dateformatlists").ValueListItems
                                .Insert(0, 0, "dd/MM/yyyy")
                                .Insert(1, 1, "MMMM(yy)")
                                .Insert(2, 2, "MMM(yy)")
                                .Insert(3, 3, "MM/yy")
                                .Insert(4, 4, "dd/MM/yy")
                                .Insert(5, 5, "yyyy(-MM - dd)")
                            End With
                        End If
                        e.Cell.ValueList = grdRemove.DisplayLayout.ValueLists("dateformatlists")
                        grdRemove.DisplayLayout.Bands(0).Columns("Formats").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                    End With
                Else
                    ' For a numeric field, Formats holds a number of decimal places, capped at 10.
                    grdRemove.DisplayLayout.Bands(0).Columns("Formats").MaxValue = 10
                End If
            ElseIf e.Cell.Column.Key = "Denoms" Then
                With grdRemove.DisplayLayout.ValueLists
                    If Not grdRemove.DisplayLayout.ValueLists.Exists("denomslist") Then
                        ' The data values are the divisors that are saved to mrf_num_deno; the
                        ' display text matches the labels from the SELECT CASE.
                        With .Add("denomslist").ValueListItems
                            .Insert(0, 1, "ONEs")
                            .Insert(1, 10, "TENs")
                            .Insert(2, 1000, "THOUSANDs")
                            .Insert(3, 10000, "TEN THOUSANDs")
                            .Insert(4, 100000, "LAKHs")
                            .Insert(5, 10000000, "CROREs")
                        End With
                    End If
                    e.Cell.ValueList = grdRemove.DisplayLayout.ValueLists("denomslist")
                    grdRemove.DisplayLayout.Bands(0).Columns("Denoms").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                End With
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Fires as a cell leaves edit mode, including the commit that grdRemove_KeyDown forces. It
    ''' normalises the edited value before Apply reads it.
    ''' </summary>
    Private Sub grdRemove_BeforeExitEditMode(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeExitEditModeEventArgs) Handles grdRemove.BeforeExitEditMode
        Try
            With grdRemove.ActiveCell.Row
                If ColChooserScreen = PropertyType.Formatter Then
                    If .Cells("mrf_type").Text = "N" Then
                        ' Val keeps the leading number and turns empty text into 0, so "3abc" is
                        ' stored as 3 and "" as 0.
                        .Cells("Formats").Value = Convert.ToDecimal(Val(.Cells("Formats").Text))
                    End If
                ElseIf ColChooserScreen = PropertyType.ShowDenomination Then
                    ' Records the chosen divisor in the cell Tag. Apply and SetDenoms treat a row
                    ' whose Tag is still Nothing as unchanged and skip it. Example: picking LAKHs
                    ' sets Tag to 100000.
                    Select Case .Cells("Denoms").Text
                        Case "ONEs"
                            .Cells("Denoms").Tag = 1
                        Case "TENs"
                            .Cells("Denoms").Tag = 10
                        Case "THOUSANDs"
                            .Cells("Denoms").Tag = 1000
                        Case "TEN THOUSANDs"
                            .Cells("Denoms").Tag = 10000
                        Case "LAKHs"
                            .Cells("Denoms").Tag = 100000
                        Case "CROREs"
                            .Cells("Denoms").Tag = 10000000
                    End Select
                ElseIf ColChooserScreen = PropertyType.ChangeFieldsCaption Then
                    ' A blank caption is put back to the Fields text, so Apply never receives an
                    ' empty caption from an edited cell.
                    If .Cells("Change Caption").Text = "" Then .Cells("Change Caption").Value = .Cells("Fields").Text
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Hides cell borders and marks the active cell in pink, so the one editable cell stands out.
    ''' </summary>
    Private Sub Cell_Row_Appearances()
        With grdRemove.DisplayLayout.Override
            .CellAppearance.BorderAlpha = Infragistics.Win.Alpha.Transparent
            .CellAppearance.BorderColor = Color.White
            .CellAppearance.BorderColor2 = Color.White
            .RowAppearance.BorderColor = Color.White
            .RowAppearance.BorderColor2 = Color.White
            .ActiveCellAppearance.BackColor = Color.LightPink
        End With
    End Sub
    Private Sub HeaderAppearances()
        With grdRemove.DisplayLayout.Override
            .HeaderAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
            .HeaderAppearance.ForeColor = Color.Black
            .HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Center
            .HeaderAppearance.TextVAlign = Infragistics.Win.VAlign.Middle
            .HeaderStyle = Infragistics.Win.HeaderStyle.WindowsVista
            .RowSelectors = Infragistics.Win.DefaultableBoolean.False
            grdRemove.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
        End With
    End Sub
    ''' <summary>
    ''' Styles the grid and shows only the columns the user works with. Every column not listed
    ''' (mrf_title, mrf_report_id, mrf_column, mrf_type, mrf_numeric_field, mrf_date_format) is
    ''' hidden but stays bound, because Apply and the grid-update methods read them.
    ''' </summary>
    Private Sub grdRemove_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles grdRemove.InitializeLayout
        Try
            HeaderAppearances()
            Cell_Row_Appearances()
            ' This local shadows the class field of the same name; it is used only for this loop.
            Dim iCol As Infragistics.Win.UltraWinGrid.UltraGridColumn
            For Each iCol In e.Layout.Bands(0).Columns
                With iCol
                    Select Case iCol.Key
                        Case "Fields"
                            .Width = 150
                            ' Fields is a read-only label; its text is also the key used to find
                            ' the matching column in the report grid.
                            .CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled
                        ' These are the 0/1 flag columns from the queries. The header checkbox
                        ' lets the user toggle every row at once.
                        Case "Remove", "Hide", "Need Avg", "Total", "Group Total", "Load Lov", "Contribution"
                            .Width = 100
                            .Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
                            .Header.CheckBoxAlignment = Infragistics.Win.UltraWinGrid.HeaderCheckBoxAlignment.Right
                            .Header.CheckBoxVisibility = Infragistics.Win.UltraWinGrid.HeaderCheckBoxVisibility.Always
                            .CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
                        Case "Formats", "Denoms"
                            .Width = 95
                        Case "Change Caption"
                            .Width = 120
                            .Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Edit
                            .MaxLength = 100
                        Case Else
                            .Hidden = True
                    End Select
                End With
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the grid back to med_report_field, one UPDATE per row keyed on report id and
    ''' mrf_title. It then applies the same settings to the parent's open report grid, so the change
    ''' shows without a reload, and closes the form.
    ''' </summary>
    Private Sub cmdRemoveApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveApply.Click
        Try
            Dim IsChk As Integer = 0
            Dim sqlQry As String = ""
            ' Only Remove Fields and Printing Fields count checked rows. On the other screens
            ' IsChk stays 0, so the guard below fires only when the grid has no rows at all.
            If ColChooserScreen = PropertyType.ColumnRemove Or ColChooserScreen = PropertyType.PrintHide Then
                For Each iRow In grdRemove.DisplayLayout.Rows
                    If ColChooserScreen = PropertyType.ColumnRemove Then
                        ' Remove is compared with 1 and Hide with True, and both comparisons rely
                        ' on VB converting the cell text implicitly.
                        If iRow.Cells("Remove").Text = 1 Then IsChk = IsChk + 1
                    ElseIf ColChooserScreen = PropertyType.PrintHide Then
                        If iRow.Cells("Hide").Text = True Then IsChk = IsChk + 1
                    End If
                Next
            End If
            ' Example: 5 fields with all 5 checked is refused, while 4 of 5 checked goes ahead.
            ' Rows are saved only when at least one field would remain.
            If grdRemove.DisplayLayout.Rows.Count = IsChk Then
                MsgBox("Not allowed to remove all fields")
                grdRemove.Focus()
            Else
                Me.Cursor = Cursors.WaitCursor
                For Each iRow In grdRemove.DisplayLayout.Rows
                    Select Case ColChooserScreen
                        Case PropertyType.ColumnRemove
                            sqlQry = "Update med_report_field set mrf_column_removed = " & iRow.Cells("Remove").Text & " where mrf_report_id = " & iRow.Cells("mrf_report_id").Text & " and mrf_title =  " & "'" & SqlText(iRow.Cells("mrf_title").Text) & "'"
                        Case PropertyType.PrintHide
                            sqlQry = "Update med_report_field set mrf_print_hide = " & IIf(iRow.Cells("Hide").Text = True, 1, 0) & " where mrf_report_id = " & iRow.Cells("mrf_report_id").Text & " and mrf_title =  " & "'" & SqlText(iRow.Cells("mrf_title").Text) & "'"
                        Case PropertyType.Formatter
                            If iRow.Cells("mrf_type").Text = "N" Then
                                ' Invariant culture keeps the decimal point in the SQL, so 2.5 is
                                ' written as 2.5 even where the locale uses a comma.
                                sqlQry = "Update med_report_field set mrf_numeric_field = " & Val(iRow.Cells("Formats").Text).ToString(System.Globalization.CultureInfo.InvariantCulture) & " where mrf_report_id = " & iRow.Cells("mrf_report_id").Text & " and mrf_title =  " & "'" & SqlText(iRow.Cells("mrf_title").Text) & "'"
                            ElseIf iRow.Cells("mrf_type").Text = "D" Then
                                sqlQry = "Update med_report_field set mrf_date_format = '" & SqlText(iRow.Cells("Formats").Text) & "' where mrf_report_id = " & iRow.Cells("mrf_report_id").Text & " and mrf_title =  " & "'" & SqlText(iRow.Cells("mrf_title").Text) & "'"
                            End If
                        Case PropertyType.SetAverage
                            sqlQry = "Update med_report_field set mrf_average = " & iRow.Cells("Need Avg").Text & " where mrf_report_id = " & iRow.Cells("mrf_report_id").Text & " and mrf_title =  " & "'" & SqlText(iRow.Cells("mrf_title").Text) & "'"
                        Case PropertyType.ShowDenomination
                            ' Rows whose dropdown was never changed in this session have no Tag
                            ' and are not written, so their stored divisor stays as it was.
                            If iRow.Cells("Denoms").Tag Is Nothing Then Continue For
                            sqlQry = "Update med_report_field set mrf_num_deno = " & Val(iRow.Cells("Denoms").Tag) & " where mrf_report_id = " & iRow.Cells("mrf_report_id").Text & " and mrf_title =  " & "'" & SqlText(iRow.Cells("mrf_title").Text) & "'"
                        Case PropertyType.ShowTotal
                            sqlQry = "Update med_report_field set mrf_total = " & IIf(iRow.Cells("Total").Text = True, 1, 0) & " where mrf_report_id = " & iRow.Cells("mrf_report_id").Text & " and mrf_title =  " & "'" & SqlText(iRow.Cells("mrf_title").Text) & "'"
                        Case PropertyType.ShowGroupTotal
                            sqlQry = "Update med_report_field set mrf_grouptotalall = " & IIf(iRow.Cells("Group Total").Text = True, 1, 0) & " where mrf_report_id = " & iRow.Cells("mrf_report_id").Text & " and mrf_title =  " & "'" & SqlText(iRow.Cells("mrf_title").Text) & "'"
                        Case PropertyType.ChangeFieldsCaption
                            ' The duplicate check covers the whole grid and runs before the first
                            ' row's UPDATE. A duplicate therefore leaves the table untouched, and
                            ' the form stays open for correction.
                            If IsExists_DuplicateCaptions() = False Then
                                ' An empty caption falls back to mrf_title rather than saving an
                                ' empty string.
                                sqlQry = "Update med_report_field set mrf_title_default = '" & SqlText(IIf(iRow.Cells("Change Caption").Text = "", iRow.Cells("mrf_title").Text, iRow.Cells("Change Caption").Text)) & "' where mrf_report_id = " & iRow.Cells("mrf_report_id").Text & " and mrf_title =  " & "'" & SqlText(iRow.Cells("mrf_title").Text) & "'"
                            Else
                                MsgBox("Duplicate Caption Exists")
                                grdRemove.Focus()
                                Exit Sub
                            End If
                        Case PropertyType.HideGroupTotal
                            sqlQry = "Update med_report_field set mrf_grptot_not = " & IIf(iRow.Cells("Hide").Text = True, 1, 0) & " where mrf_report_id = " & iRow.Cells("mrf_report_id").Text & " and mrf_title =  " & "'" & SqlText(iRow.Cells("mrf_title").Text) & "'"
                        Case PropertyType.LovCustomizer
                            sqlQry = "Update med_report_field set mrf_load_currentlov = " & IIf(iRow.Cells("Load Lov").Text = True, 1, 0) & " where mrf_report_id = " & iRow.Cells("mrf_report_id").Text & " and mrf_title =  " & "'" & SqlText(iRow.Cells("mrf_title").Text) & "'"
                        Case PropertyType.ContributionPercentage
                            sqlQry = "Update med_report_field set mrf_cont_perc = " & IIf(iRow.Cells("Contribution").Text = True, 1, 0) & " where mrf_report_id = " & iRow.Cells("mrf_report_id").Text & " and mrf_title =  " & "'" & SqlText(iRow.Cells("mrf_title").Text) & "'"
                    End Select
                    ' Every screen shares one ExecuteQry call per row, so each Case must leave
                    ' sqlQry holding a complete statement.
                    ExecuteQry(sqlQry)
                Next
                ' Removed columns change the report's column set, so the parent reloads the report
                ' instead of adjusting the grid in place. Printing Fields has no step here: its
                ' flag is only saved.
                If ColChooserScreen = PropertyType.ColumnRemove Then my_Parent.LoadReport(my_RptId)
                If ColChooserScreen = PropertyType.Formatter Then FieldFormats()
                If ColChooserScreen = PropertyType.SetAverage Then SetAverage()
                If ColChooserScreen = PropertyType.ShowDenomination Then SetDenoms()
                If ColChooserScreen = PropertyType.ShowTotal Then SetTotal()
                If ColChooserScreen = PropertyType.ShowGroupTotal Then SetGroupTotal()
                If ColChooserScreen = PropertyType.ChangeFieldsCaption Then ChangeCaptions()
                If ColChooserScreen = PropertyType.HideGroupTotal Then HideGroupTotal()
                ' LOV settings affect the parent's filters, which are reloaded.
                If ColChooserScreen = PropertyType.LovCustomizer Then my_Parent.LoadFilters(0)
                If ColChooserScreen = PropertyType.ContributionPercentage Then AddContribution()
                Me.Cursor = Cursors.Default
                ' Clearing the screen before closing means a reused instance will not rebuild
                ' until a new screen is chosen.
                Me.ColChooserScreen = 0
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' On the Formatter screen the SELECT returns Formats as an empty string. This fills it from
    ''' the stored setting for each row as it binds: mrf_numeric_field for numbers (defaulting to
    ''' '2' through the query's isnull) and mrf_date_format for dates.
    ''' </summary>
    Private Sub grdRemove_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles grdRemove.InitializeRow
        Try
            If ColChooserScreen = PropertyType.Formatter Then
                With e.Row
                    If .Cells("Formats").Text = "" Then
                        If .Cells("mrf_type").Text = "N" Then
                            .Cells("Formats").Value = .Cells("mrf_numeric_field").Text
                        Else
                            .Cells("Formats").Value = .Cells("mrf_date_format").Text
                        End If
                    End If
                End With
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Applies the Formats column to the parent's report grid. Report columns are found by the
    ''' upper-cased Fields text, and rows without a matching column are skipped.
    ''' </summary>
    Public Sub FieldFormats()
        Try
            Dim iBand As Infragistics.Win.UltraWinGrid.UltraGridBand
            iBand = my_Parent.grdReport.DisplayLayout.Bands(0)
            For Each iRow In grdRemove.DisplayLayout.Rows
                If Not iBand.Columns.Exists(UCase(iRow.Cells("Fields").Text)) Then Continue For
                If iBand.Columns.Exists(iBand.Columns(UCase(iRow.Cells("Fields").Text)).ToString) And iRow.Cells("mrf_type").Text = "N" Then
                    ' For numbers, the digit count is passed to the parent's DecimalPlaces, and
                    ' its result becomes the column's Format.
                    iBand.Columns(UCase(iRow.Cells("Fields").Text)).Format = my_Parent.DecimalPlaces(iRow.Cells("Formats").Text)
                ElseIf iBand.Columns.Exists(iBand.Columns(UCase(iRow.Cells("Fields").Text)).ToString) And iRow.Cells("mrf_type").Text = "D" And iRow.Cells("Formats").Text <> "" Then
                    ' For dates, the chosen pattern, such as "MM/yy", is used directly as the
                    ' column Format. An empty pattern leaves the column's format as it was.
                    iBand.Columns(UCase(iRow.Cells("Fields").Text)).Format = iRow.Cells("Formats").Text
                End If
            Next
            iBand = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Compares every Change Caption with every other row's caption, excluding a row compared with
    ''' itself. Any exact text match makes the result True. If an exception is caught, the function
    ''' ends without a Return and so yields False.
    ''' </summary>
    Private Function IsExists_DuplicateCaptions() As Boolean
        Try
            Dim i, j As Integer
            Dim Retval As Boolean = False
            With grdRemove.DisplayLayout
                For i = 0 To .Rows.Count - 1
                    For j = 0 To .Rows.Count - 1
                        If (.Rows(i).Cells("Change Caption").Text = .Rows(j).Cells("Change Caption").Text) And (i <> j) Then
                            Retval = True
                            Exit For
                        End If
                    Next
                Next
            End With
            Return Retval
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the edited captions onto the headers of the parent grid, in upper case. Rows with a
    ''' blank caption, or with no matching column, are left as they are.
    ''' </summary>
    Public Sub ChangeCaptions()
        Try
            Dim iLayout As Infragistics.Win.UltraWinGrid.UltraGridLayout
            iLayout = my_Parent.grdReport.DisplayLayout
            For Each iRow In grdRemove.DisplayLayout.Rows
                If Not iLayout.Bands(0).Columns.Exists(UCase(iRow.Cells("Fields").Text)) Then Continue For
                If iLayout.Bands(0).Columns.Exists(iLayout.Bands(0).Columns(UCase(iRow.Cells("Fields").Text)).ToString) And iRow.Cells("Change Caption").Text <> "" Then
                    iLayout.Bands(0).Columns(UCase(iRow.Cells("Fields").Text)).Header.Caption = UCase(iRow.Cells("Change Caption").Text)
                End If
            Next
            iLayout = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Each checked field gets an unbound Double column named "&lt;FIELD&gt;_Cont %", excluded from
    ''' the column chooser. The column holds that row's share of the column total as a percentage.
    ''' </summary>
    Public Sub AddContribution()
        Try
            Dim iBand As Infragistics.Win.UltraWinGrid.UltraGridBand
            iBand = my_Parent.grdReport.DisplayLayout.Bands(0)
            ' The contribution column is removed first, whatever the checkbox shows. This way
            ' unchecking a field drops its column, and re-applying never meets a key that already
            ' exists.
            For Each iRow In grdRemove.DisplayLayout.Rows
                If iBand.Columns.Exists(UCase(iRow.Cells("Fields").Text) & "_Cont %") Then
                    iBand.Columns.Remove(UCase(iRow.Cells("Fields").Text) & "_Cont %")
                End If
                If CBool(iRow.Cells("Contribution").Text) = True And iBand.Columns.Exists(UCase(iRow.Cells("Fields").Text)) Then
                    iCol = iBand.Columns.Add(UCase(iRow.Cells("Fields").Text) & "_Cont %")
                    iCol.DataType = GetType(Double)
                    iCol.ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
                    ' Example: for column AMOUNT the formula is "([AMOUNT]/SUM([AMOUNT(*)]))*100".
                    ' A row holding 25 out of a column total of 200 shows 12.5.
                    iCol.Formula = "([" & iBand.Columns(UCase(iRow.Cells("Fields").Text)).Key & "]/SUM([" & iBand.Columns(UCase(iRow.Cells("Fields").Text)).Key & "(*)]))*100"
                End If
            Next
            iBand = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The setting is layout-wide: the first grouped field with Hide checked keeps totals out of
    ''' the group footers, and the rows after it are not looked at.
    ''' </summary>
    Public Sub HideGroupTotal()
        Try
            For Each iRow In grdRemove.DisplayLayout.Rows
                ' The grouped field is looked up among the band's sorted columns, which is where
                ' group-by columns are kept.
                If my_Parent.grdReport.DisplayLayout.Bands(0).SortedColumns.Exists(UCase(iRow.Cells("Fields").Text)) And CBool(iRow.Cells("Hide").Text) = True Then
                    my_Parent.grdReport.DisplayLayout.Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.Bottom
                    Exit For
                Else
                    ' Every row that does not match resets both display areas. So if no grouped
                    ' field is checked, the last row leaves totals at the bottom and in the group
                    ' footers.
                    my_Parent.grdReport.DisplayLayout.Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.Bottom Or Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.GroupByRowsFooter
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' This works on the "Summary_&lt;column index&gt;" entries that SetTotal creates. Fields without
    ''' a column or such an entry are passed over.
    ''' </summary>
    Private Sub SetGroupTotal()
        Try
            For Each iRow In grdRemove.DisplayLayout.Rows
                ' The summary key is built from the column index, so a column at index 4 looks for
                ' "Summary_4".
                If Not my_Parent.grdReport.DisplayLayout.Bands(0).Columns.Exists(UCase(iRow.Cells("Fields").Text)) OrElse Not my_Parent.grdReport.DisplayLayout.Bands(0).Summaries.Exists("Summary_" & my_Parent.grdReport.DisplayLayout.Bands(0).Columns(UCase(iRow.Cells("Fields").Text)).Index) Then Continue For
                If my_Parent.grdReport.DisplayLayout.Bands(0).Columns.Exists(my_Parent.grdReport.DisplayLayout.Bands(0).Columns(UCase(iRow.Cells("Fields").Text)).ToString) And CBool(iRow.Cells("Group Total").Text) = True Then
                    ' Checked fields show their sum both at the bottom and in each group footer.
                    my_Parent.grdReport.DisplayLayout.Bands(0).Summaries("Summary_" & my_Parent.grdReport.DisplayLayout.Bands(0).Columns(UCase(iRow.Cells("Fields").Text)).Index).SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.Bottom Or Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.GroupByRowsFooter
                Else
                    ' Unchecked fields keep only the group footer, so the grand total at the
                    ' bottom is dropped.
                    my_Parent.grdReport.DisplayLayout.Bands(0).Summaries("Summary_" & my_Parent.grdReport.DisplayLayout.Bands(0).Columns(UCase(iRow.Cells("Fields").Text)).Index).SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.GroupByRowsFooter
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds or removes a Sum summary for each field in the parent grid, keyed "Summary_" plus the
    ''' column index. SetGroupTotal later finds the summaries by that key.
    ''' </summary>
    Private Sub SetTotal()
        Try
            Dim iBand As Infragistics.Win.UltraWinGrid.UltraGridBand
            iBand = my_Parent.grdReport.DisplayLayout.Bands(0)
            For Each iRow In grdRemove.DisplayLayout.Rows
                If Not iBand.Columns.Exists(UCase(iRow.Cells("Fields").Text)) Then Continue For
                If iBand.Columns.Exists(iBand.Columns(UCase(iRow.Cells("Fields").Text)).ToString) And CBool(iRow.Cells("Total").Text) = True Then
                    ' The old summary is removed before adding, because Add with a key that
                    ' already exists would clash. This makes repeated applies replace the summary
                    ' rather than stack it.
                    If iBand.Summaries.Exists("Summary_" & iBand.Columns(UCase(iRow.Cells("Fields").Text)).Index) Then
                        iBand.Summaries.RemoveAt(iBand.Summaries.IndexOf(iBand.Summaries("Summary_" & iBand.Columns(UCase(iRow.Cells("Fields").Text)).Index)))
                    End If
                    iBand.Summaries.Add("Summary_" & iBand.Columns(UCase(iRow.Cells("Fields").Text)).Index, Infragistics.Win.UltraWinGrid.SummaryType.Sum, iBand.Columns(iBand.Columns(UCase(iRow.Cells("Fields").Text)).Index), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn)
                    ' The sum reuses the column's own format, so a column with Format "N2" gets
                    ' the display format "{0:N2}".
                    iBand.Summaries("Summary_" & iBand.Columns(UCase(iRow.Cells("Fields").Text)).Index).DisplayFormat = "{0:" & iBand.Columns(UCase(iRow.Cells("Fields").Text)).Format & "}"
                ElseIf iBand.Summaries.Exists("Summary_" & iBand.Columns(UCase(iRow.Cells("Fields").Text)).Index) Then
                    iBand.Summaries.RemoveAt(iBand.Summaries.IndexOf(iBand.Summaries("Summary_" & iBand.Columns(UCase(iRow.Cells("Fields").Text)).Index)))
                End If
            Next
            iBand = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Works like SetTotal but with Average summaries keyed "Avg_" plus the column index, for
    ''' example "Avg_4". The display text takes the form "Avg : {0:N2}".
    ''' </summary>
    Private Sub SetAverage()
        Try
            Dim iBand As Infragistics.Win.UltraWinGrid.UltraGridBand
            iBand = my_Parent.grdReport.DisplayLayout.Bands(0)
            For Each iRow In grdRemove.DisplayLayout.Rows
                If Not iBand.Columns.Exists(UCase(iRow.Cells("Fields").Text)) Then Continue For
                ' Need Avg is compared with 1 through VB's implicit conversion of the cell text.
                If iBand.Columns.Exists(iBand.Columns(UCase(iRow.Cells("Fields").Text)).ToString) And iRow.Cells("Need Avg").Text = 1 Then
                    If iBand.Summaries.Exists("Avg_" & iBand.Columns(UCase(iRow.Cells("Fields").Text)).Index) Then
                        iBand.Summaries.RemoveAt(iBand.Summaries.IndexOf(iBand.Summaries("Avg_" & iBand.Columns(UCase(iRow.Cells("Fields").Text)).Index)))
                    End If
                    iBand.Summaries.Add("Avg_" & iBand.Columns(UCase(iRow.Cells("Fields").Text)).Index, Infragistics.Win.UltraWinGrid.SummaryType.Average, iBand.Columns(iBand.Columns(UCase(iRow.Cells("Fields").Text)).Index), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn)
                    iBand.Summaries("Avg_" & iBand.Columns(UCase(iRow.Cells("Fields").Text)).Index).DisplayFormat = "Avg : {0:" & iBand.Columns(UCase(iRow.Cells("Fields").Text)).Format & "}"
                ElseIf iBand.Summaries.Exists("Avg_" & iBand.Columns(UCase(iRow.Cells("Fields").Text)).Index) Then
                    iBand.Summaries.RemoveAt(iBand.Summaries.IndexOf(iBand.Summaries("Avg_" & iBand.Columns(UCase(iRow.Cells("Fields").Text)).Index)))
                End If
            Next
            iBand = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Scales each changed numeric column of the parent grid by its chosen divisor using a column
    ''' formula. Formulas are evaluated by a calc manager, so one is attached to the parent grid
    ''' first.
    ''' </summary>
    Private Sub SetDenoms()
        Try
            Dim iBand As Infragistics.Win.UltraWinGrid.UltraGridBand
            Dim uccCalcMgr As Infragistics.Win.UltraWinCalcManager.UltraCalcManager
            uccCalcMgr = New Infragistics.Win.UltraWinCalcManager.UltraCalcManager(Me.Container)
            my_Parent.grdReport.DisplayLayout.Grid.CalcManager = uccCalcMgr
            iBand = my_Parent.grdReport.DisplayLayout.Bands(0)
            For Each iRow In grdRemove.DisplayLayout.Rows
                ' A new calc manager is created and attached to the parent grid for each row; each
                ' one replaces the one attached before it.
                uccCalcMgr = New Infragistics.Win.UltraWinCalcManager.UltraCalcManager(Me.Container)
                my_Parent.grdReport.DisplayLayout.Grid.CalcManager = uccCalcMgr
                ' Rows are skipped when the field has no column in the report grid, or when its
                ' denomination was not changed in this session (no Tag).
                If Not iBand.Columns.Exists(UCase(iRow.Cells("Fields").Text)) Or iRow.Cells("Denoms").Tag Is Nothing Then Continue For
                If iBand.Columns.Exists(iBand.Columns(UCase(iRow.Cells("Fields").Text)).ToString) Then
                    ' Example: for AMOUNT set to THOUSANDs the formula is "[AMOUNT]/1000", so
                    ' 250000 displays as 250.
                    iBand.Columns(UCase(iRow.Cells("Fields").Text)).Formula = "[" & iBand.Columns(UCase(iRow.Cells("Fields").Text)).ToString & "]/" & Val(iRow.Cells("Denoms").Tag) & ""
                End If
            Next
            iBand = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub frmCommon_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' KeyPreview on the form lets it see the key before the grid does.
        If e.KeyValue = Keys.Escape Then Me.Close()
    End Sub
    ''' <summary>
    ''' Loading is the only place the grid is filled, so MyColChooserScreen, MyParent and
    ''' Com_ReportId must be set before the form is shown.
    ''' </summary>
    Private Sub frmCommon_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ShowColumnChooserScreen()
    End Sub
    ''' <summary>
    ''' Closes without saving anything; edits made in the grid are discarded.
    ''' </summary>
    Private Sub cmdRemoveCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveCancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Turns Enter, Up and Down into commit-and-move. Entering edit mode, moving, then leaving edit
    ''' mode makes BeforeExitEditMode run on the cell, so Tags and numeric conversions are in place
    ''' before Apply.
    ''' </summary>
    Private Sub grdRemove_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdRemove.KeyDown
        Select Case e.KeyValue
            Case Keys.Enter
                ' Enter on the last row, or with no active row, moves focus to Ok instead of wrapping
                ' to the top.
                If grdRemove.ActiveRow Is Nothing OrElse grdRemove.ActiveRow.Index = grdRemove.Rows.Count - 1 Then
                    cmdRemoveApply.Focus()
                Else
                    grdRemove.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.EnterEditMode, False, False)
                    grdRemove.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.BelowRow, False, False)
                    ' Marking the key handled keeps the grid from also acting on Enter after the
                    ' move made here.
                    e.Handled = True
                    grdRemove.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode, False, False)
                End If
            ' Up uses the same commit-and-move sequence as Enter.
            Case Keys.Up
                grdRemove.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.EnterEditMode, False, False)
                grdRemove.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.AboveRow, False, False)
                e.Handled = True
                grdRemove.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode, False, False)
            ' Down uses the same sequence, but moves to the row below, with no special case for
            ' the last row.
            Case Keys.Down
                grdRemove.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.EnterEditMode, False, False)
                grdRemove.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.BelowRow, False, False)
                e.Handled = True
                grdRemove.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode, False, False)
        End Select
    End Sub
End Class
